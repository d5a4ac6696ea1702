' Keeps named connection setups in the local machine registry, one subkey per setup under
' SOFTWARE\TCPSerial\Configuracoes. Saving first ensures the parent keys exist through AddApp and
' AddKeyCfg. It then copies the serial settings, TCP mode, network target, protocol options and
' four message-format groups into a strcConfig record that AddNewConfig receives. Loading reads
' those values back into the controls and the format objects, then rebuilds the message previews.
' The configuration combo is rebuilt from the subkey names after each save or delete. Registry
' errors show a message box tagged with a position number, except while the list is loaded, where
' they are swallowed silently.
Option Strict Off
Option Explicit On

Imports System.Runtime.Serialization.Formatters.Soap.SoapFormatter
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports PowerTCP
Imports System.Security.Cryptography.X509Certificates
Imports Dart.PowerTCP
Imports Dart.PowerTCP.Sockets
Imports Dart.PowerTCP.SslSockets

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets the window title from the product name and version. Only while mAtivado is set does it
    ''' add the mode, the selected configuration name and the port of mClient or mServer. A
    ''' CheckedIndex other than 0 or 1 matches no Case and leaves the previous title in place.
    ''' </summary>
    Private Sub ShowFormHeader()

        Dim VERSION As String = " - versão: " & Application.ProductVersion

        If (mAtivado) Then
            Select Case (Me.opModo.CheckedIndex)

                Case 0
                    Me.Text = Application.ProductName & VERSION & " (Modo Cliente - Configuração: " & cboConfigs.Text & " - Porta: " & mClient.Porta & ")"
                Case 1
                    Me.Text = Application.ProductName & VERSION & " (Modo Servidor - Configuração: " & cboConfigs.Text & " - Porta: " & mServer.Porta & ")"

            End Select
        Else
            Me.Text = Application.ProductName & VERSION
        End If
    End Sub

    ''' <summary>
    ''' Builds a strcConfig from the current control values and the four mFormatoMensagem objects,
    ''' then hands it to AddNewConfig. AddApp and AddKeyCfg run first and outside the Try, so their
    ''' errors show as positions 12 and 13 but do not stop the save.
    ''' </summary>
    Private Sub SaveConfig()

        Dim strcRegConfig As strcConfig

        Call AddApp()
        Call AddKeyCfg()

        ' Integer.Parse throws on an empty or non-numeric timeout. The message box then shows, and
        ' nothing is written, so the stored values stay as they were.
        Try
            ' With Option Strict Off, any conversion from a control value or Text string to the
            ' record's field type happens at run time, and a failed conversion lands in the same
            ' Catch as the timeout parse.
            strcRegConfig.Baud = Me.cboBaud1.Value
            strcRegConfig.DataBits = Me.cboData1.Value
            strcRegConfig.Flow = Me.cboFlow1.Value
            strcRegConfig.IPRemoto = Me.txtIpRemoto.Text
            strcRegConfig.Nome = Me.cboConfigs.Value
            strcRegConfig.Parity = Me.cboParity1.Value
            strcRegConfig.Porta = Me.cboPorta1.Value
            strcRegConfig.PortaRemota = Me.txtPortaRemota.Text
            strcRegConfig.StopBits = Me.cboStop1.Value
            strcRegConfig.WaitBeforeTx = Me.txtWait.Text
            strcRegConfig.TcpMode = Me.opModo.CheckedIndex
            strcRegConfig.TcpVias = Me.optVias.CheckedIndex
            strcRegConfig.EnviarACK = Me.chkAck.Checked
            strcRegConfig.LocalHost = Me.chkLocalHost.Checked
            strcRegConfig.modoProtocolo = Me.cboProtocolo.SelectedIndex
            strcRegConfig.Receiver = Me.upReceiver.Text
            strcRegConfig.LineCard = Me.upLineCard.Text
            strcRegConfig.TimeOutFalha = Integer.Parse(Me.txtTimeOutFalha.Text)
            strcRegConfig.MaxMag = Me.MaxMsg.Value
            ' Each of the four format groups is the same twelve-field copy: the enable flag comes
            ' from its checkbox, and the other eleven fields come from the matching
            ' mFormatoMensagem object that LoadConfig fills from the registry.
            strcRegConfig.FormatoMsgFalha.Habilitado = chkMsgFalha.Checked
            strcRegConfig.FormatoMsgFalha.EventCode = mFormatoMensagemFalha.EventCode
            strcRegConfig.FormatoMsgFalha.EventQualifier = mFormatoMensagemFalha.EventQualifier
            strcRegConfig.FormatoMsgFalha.Group = mFormatoMensagemFalha.Group
            strcRegConfig.FormatoMsgFalha.IsContactID = mFormatoMensagemFalha.IsContactID
            strcRegConfig.FormatoMsgFalha.MessageType = mFormatoMensagemFalha.MessageType
            strcRegConfig.FormatoMsgFalha.Origem = mFormatoMensagemFalha.Origem
            strcRegConfig.FormatoMsgFalha.Texto = mFormatoMensagemFalha.Texto
            strcRegConfig.FormatoMsgFalha.Inicio = mFormatoMensagemFalha.Inicio
            strcRegConfig.FormatoMsgFalha.Fim = mFormatoMensagemFalha.Fim
            strcRegConfig.FormatoMsgFalha.Zone = mFormatoMensagemFalha.Zone
            strcRegConfig.FormatoMsgFalha.ACCT = mFormatoMensagemFalha.ACCT

            strcRegConfig.FormatoMsgRetorno.Habilitado = chkMsgOk.Checked
            strcRegConfig.FormatoMsgRetorno.EventCode = mFormatoMensagemRetorno.EventCode
            strcRegConfig.FormatoMsgRetorno.EventQualifier = mFormatoMensagemRetorno.EventQualifier
            strcRegConfig.FormatoMsgRetorno.Group = mFormatoMensagemRetorno.Group
            strcRegConfig.FormatoMsgRetorno.IsContactID = mFormatoMensagemRetorno.IsContactID
            strcRegConfig.FormatoMsgRetorno.MessageType = mFormatoMensagemRetorno.MessageType
            strcRegConfig.FormatoMsgRetorno.Origem = mFormatoMensagemRetorno.Origem
            strcRegConfig.FormatoMsgRetorno.Texto = mFormatoMensagemRetorno.Texto
            strcRegConfig.FormatoMsgRetorno.Inicio = mFormatoMensagemRetorno.Inicio
            strcRegConfig.FormatoMsgRetorno.Fim = mFormatoMensagemRetorno.Fim
            strcRegConfig.FormatoMsgRetorno.Zone = mFormatoMensagemRetorno.Zone
            strcRegConfig.FormatoMsgRetorno.ACCT = mFormatoMensagemRetorno.ACCT


            strcRegConfig.FormatoMsgFalta.Habilitado = ChkMsgFaltaLinha.Checked
            strcRegConfig.FormatoMsgFalta.EventCode = mFormatoMensagemFalta.EventCode
            strcRegConfig.FormatoMsgFalta.EventQualifier = mFormatoMensagemFalta.EventQualifier
            strcRegConfig.FormatoMsgFalta.Group = mFormatoMensagemFalta.Group
            strcRegConfig.FormatoMsgFalta.IsContactID = mFormatoMensagemFalta.IsContactID
            strcRegConfig.FormatoMsgFalta.MessageType = mFormatoMensagemFalta.MessageType
            strcRegConfig.FormatoMsgFalta.Origem = mFormatoMensagemFalta.Origem
            strcRegConfig.FormatoMsgFalta.Texto = mFormatoMensagemFalta.Texto
            strcRegConfig.FormatoMsgFalta.Inicio = mFormatoMensagemFalta.Inicio
            strcRegConfig.FormatoMsgFalta.Fim = mFormatoMensagemFalta.Fim
            strcRegConfig.FormatoMsgFalta.Zone = mFormatoMensagemFalta.Zone
            strcRegConfig.FormatoMsgFalta.ACCT = mFormatoMensagemFalta.ACCT

            strcRegConfig.FormatoMsgRetLinha.Habilitado = ChkMsgRetLinha.Checked
            strcRegConfig.FormatoMsgRetLinha.EventCode = mFormatoMensagemRetLinha.EventCode
            strcRegConfig.FormatoMsgRetLinha.EventQualifier = mFormatoMensagemRetLinha.EventQualifier
            strcRegConfig.FormatoMsgRetLinha.Group = mFormatoMensagemRetLinha.Group
            strcRegConfig.FormatoMsgRetLinha.IsContactID = mFormatoMensagemRetLinha.IsContactID
            strcRegConfig.FormatoMsgRetLinha.MessageType = mFormatoMensagemRetLinha.MessageType
            strcRegConfig.FormatoMsgRetLinha.Origem = mFormatoMensagemRetLinha.Origem
            strcRegConfig.FormatoMsgRetLinha.Texto = mFormatoMensagemRetLinha.Texto
            strcRegConfig.FormatoMsgRetLinha.Inicio = mFormatoMensagemRetLinha.Inicio
            strcRegConfig.FormatoMsgRetLinha.Fim = mFormatoMensagemRetLinha.Fim
            strcRegConfig.FormatoMsgRetLinha.Zone = mFormatoMensagemRetLinha.Zone
            strcRegConfig.FormatoMsgRetLinha.ACCT = mFormatoMensagemRetLinha.ACCT
        Catch ex As Exception
            MsgBox("Erro Posição 10" & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
            Exit Sub
        End Try
        ' Reached only when every field copied without error, because the Catch leaves with Exit
        ' Sub; a half-filled record is never passed on.
        Call AddNewConfig(strcRegConfig)

    End Sub

    ''' <summary>
    ''' DeleteSubKey throws if the name does not exist or if the key has subkeys of its own. Any
    ''' exception from opening or deleting is reported as position 18, and the key is closed.
    ''' </summary>
    Private Sub EliminarCfg(ByVal Nome As String)
        ' Stays Nothing when OpenSubKey throws, so the Finally test skips Close.
        Dim objRegKey As RegistryKey

        Try
            ' Opened writable because removing a child key needs write access on its parent.
            objRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\TCPSerial\Configuracoes", True)

            objRegKey.DeleteSubKey(Nome)
        Catch ex As Exception
            MsgBox("Erro Posição 18" & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
        Finally
            If Not objRegKey Is Nothing Then objRegKey.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the selected name before asking, so the save uses the name shown when the button was
    ''' pressed. The blank-name check runs only after the user answers Yes.
    ''' </summary>
    Private Sub btnSalvar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalvar.Click
        Dim Resp As MsgBoxResult
        Dim CFGJaExistente As String

        CFGJaExistente = cboConfigs.Value

        Resp = MsgBox("ATENÇÃO! Deseja realmente modificar os valores previamente armazenados no registro?", MsgBoxStyle.YesNo, "Modificar Configuração")

        If Resp = MsgBoxResult.Yes Then

            If CFGJaExistente <> "" Then
                SaveConfig()

                ' Passing the saved name back makes the rebuilt combo reselect it rather than jump
                ' to the first entry.
                LoadListConfig(CFGJaExistente)
            Else
                MsgBox("Nome da configuração não pode estar em branco.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Atenção")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Here the blank check runs before the confirmation, the reverse of the order in
    ''' btnSalvar_Click.
    ''' </summary>
    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click
        If cboConfigs.Value <> "" Then
            Select Case MsgBox("Deseja realmente eliminar a configuração atual?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Atenção")
                Case MsgBoxResult.Yes
                    Call EliminarCfg(cboConfigs.Value)
                    ' Reloaded with no name, so the first remaining configuration is selected;
                    ' when none remain the list stays empty with nothing selected. The reload runs
                    ' even when EliminarCfg reported an error.
                    Call LoadListConfig()
            End Select
        Else
            MsgBox("Nome da configuração não pode estar em branco.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Atenção")
        End If

    End Sub

    ''' <summary>
    ''' Refills cboConfigs with one entry per subkey of Configuracoes, passing each name as both
    ''' arguments of Items.Add, then selects Atual or, when Atual is empty, the first entry.
    ''' </summary>
    Private Sub LoadListConfig(Optional ByVal Atual As String = "")
        Dim i As Integer

        Dim objRegKey As RegistryKey
        Dim objRegValueNames() As String

        Try
            ' Cleared before the registry is touched, so after any failure the list is empty
            ' rather than stale.
            cboConfigs.Items.Clear()

            objRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\TCPSerial\Configuracoes", False)

            ' If the Configuracoes key does not exist, OpenSubKey returned Nothing and this call
            ' throws; the empty Catch swallows it, so no message appears and the combo stays
            ' empty.
            objRegValueNames = objRegKey.GetSubKeyNames()

            ' With no subkeys the selection is left untouched.
            If Not objRegValueNames Is Nothing AndAlso objRegValueNames.Length > 0 Then
                For i = 0 To objRegValueNames.GetUpperBound(0)
                    cboConfigs.Items.Add(objRegValueNames(i), objRegValueNames(i))
                Next
                If Atual = "" Then
                    cboConfigs.SelectedIndex = 0
                Else
                    cboConfigs.Value = Atual
                End If
            End If
            objRegKey.Close()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Fills the controls and the four format objects from the subkey named by cboConfigs.Value,
    ''' then rebuilds the previews. If that subkey does not exist, OpenSubKey returns Nothing and
    ''' the first GetValue throws, so nothing changes and position 11 is shown.
    ''' </summary>
    Private Sub LoadConfig()
        Dim KeyName As String
        Dim ID1, ID2 As String

        KeyName = cboConfigs.Value

        Dim objRegKey As RegistryKey
        Try
            objRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\TCPSerial\Configuracoes\" & KeyName, False)

            ' These reads have no default. A value missing from the key comes back as Nothing,
            ' which Option Strict Off converts at run time, for example to 0 for CheckedIndex or
            ' False for Checked.
            cboPorta1.Value = objRegKey.GetValue(KEY_PORTA)
            cboBaud1.Value = objRegKey.GetValue(KEY_BAUD)
            cboData1.Value = objRegKey.GetValue(KEY_DATABITS)
            cboFlow1.Value = objRegKey.GetValue(KEY_FLOW)
            txtIpRemoto.Value = objRegKey.GetValue(KEY_IPRemoto)
            cboParity1.Value = objRegKey.GetValue(KEY_PARITY)
            txtPortaRemota.Value = objRegKey.GetValue(KEY_PortaRemota)
            cboStop1.Value = objRegKey.GetValue(KEY_STOPBITS)
            txtWait.Value = objRegKey.GetValue(KEY_WaitBeforeTx)
            opModo.CheckedIndex = objRegKey.GetValue(KEY_TCP_MODE)
            optVias.CheckedIndex = objRegKey.GetValue(KEY_TCP_VIAS)
            chkAck.Checked = objRegKey.GetValue(KEY_ACK)
            chkLocalHost.Checked = objRegKey.GetValue(KEY_LOCAL)
            cboProtocolo.SelectedIndex = objRegKey.GetValue(KEY_PROTOCOLO)
            Me.upReceiver.Text = objRegKey.GetValue(KEY_RECEIVER)
            Me.upLineCard.Text = objRegKey.GetValue(KEY_LINECARD)
            Me.txtTimeOutFalha.Text = objRegKey.GetValue(KEY_TIMEOUTFALHA)
            Me.MaxMsg.Text = objRegKey.GetValue(KEY_MAXMSG)


            ' The format values take defaults, so a configuration stored without them still loads.
            ' The four groups share the same defaults except for event code and qualifier, which
            ' are 354/E, 354/R, 351/E and 351/R in the order read.
            chkMsgFalha.Checked = objRegKey.GetValue(KEY_FMF_HAB, False)
            mFormatoMensagemFalha.EventCode = objRegKey.GetValue(KEY_FMF_EVENTCODE, "354")
            mFormatoMensagemFalha.EventQualifier = objRegKey.GetValue(KEY_FMF_EVENTQUALIFIER, "E")
            mFormatoMensagemFalha.Group = objRegKey.GetValue(KEY_FMF_GROUP, "00")
            mFormatoMensagemFalha.IsContactID = objRegKey.GetValue(KEY_FMF_ISCONTACTID, True)
            mFormatoMensagemFalha.MessageType = objRegKey.GetValue(KEY_FMF_MSGTYPE, "18")
            mFormatoMensagemFalha.Origem = objRegKey.GetValue(KEY_FMF_ORIGEM, "C")
            mFormatoMensagemFalha.Texto = objRegKey.GetValue(KEY_FMF_TEXTO, "")
            mFormatoMensagemFalha.Inicio = objRegKey.GetValue(KEY_FMF_INICIO, "")
            mFormatoMensagemFalha.Fim = objRegKey.GetValue(KEY_FMF_FIM, "")
            mFormatoMensagemFalha.Zone = objRegKey.GetValue(KEY_FMF_ZONE, "000")
            mFormatoMensagemFalha.ACCT = objRegKey.GetValue(KEY_FMF_ACCT, "99990")

            chkMsgOk.Checked = objRegKey.GetValue(KEY_FMR_HAB, False)
            mFormatoMensagemRetorno.EventCode = objRegKey.GetValue(KEY_FMR_EVENTCODE, "354")
            mFormatoMensagemRetorno.EventQualifier = objRegKey.GetValue(KEY_FMR_EVENTQUALIFIER, "R")
            mFormatoMensagemRetorno.Group = objRegKey.GetValue(KEY_FMR_GROUP, "00")
            mFormatoMensagemRetorno.IsContactID = objRegKey.GetValue(KEY_FMR_ISCONTACTID, True)
            mFormatoMensagemRetorno.MessageType = objRegKey.GetValue(KEY_FMR_MSGTYPE, "18")
            mFormatoMensagemRetorno.Origem = objRegKey.GetValue(KEY_FMR_ORIGEM, "C")
            mFormatoMensagemRetorno.Texto = objRegKey.GetValue(KEY_FMR_TEXTO, "")
            mFormatoMensagemRetorno.Inicio = objRegKey.GetValue(KEY_FMR_INICIO, "")
            mFormatoMensagemRetorno.Fim = objRegKey.GetValue(KEY_FMR_FIM, "")
            mFormatoMensagemRetorno.Zone = objRegKey.GetValue(KEY_FMR_ZONE, "000")
            mFormatoMensagemRetorno.ACCT = objRegKey.GetValue(KEY_FMR_ACCT, "99990")


            ChkMsgFaltaLinha.Checked = objRegKey.GetValue(KEY_FMFALTA_HAB, False)
            mFormatoMensagemFalta.EventCode = objRegKey.GetValue(KEY_FMFALTA_EVENTCODE, "351")
            mFormatoMensagemFalta.EventQualifier = objRegKey.GetValue(KEY_FMFALTA_EVENTQUALIFIER, "E")
            mFormatoMensagemFalta.Group = objRegKey.GetValue(KEY_FMFALTA_GROUP, "00")
            mFormatoMensagemFalta.IsContactID = objRegKey.GetValue(KEY_FMFALTA_ISCONTACTID, True)
            mFormatoMensagemFalta.MessageType = objRegKey.GetValue(KEY_FMFALTA_MSGTYPE, "18")
            mFormatoMensagemFalta.Origem = objRegKey.GetValue(KEY_FMFALTA_ORIGEM, "C")
            mFormatoMensagemFalta.Texto = objRegKey.GetValue(KEY_FMFALTA_TEXTO, "")
            mFormatoMensagemFalta.Inicio = objRegKey.GetValue(KEY_FMFALTA_INICIO, "")
            mFormatoMensagemFalta.Fim = objRegKey.GetValue(KEY_FMFALTA_FIM, "")
            mFormatoMensagemFalta.Zone = objRegKey.GetValue(KEY_FMFALTA_ZONE, "000")
            mFormatoMensagemFalta.ACCT = objRegKey.GetValue(KEY_FMFALTA_ACCT, "99990")

            ChkMsgRetLinha.Checked = objRegKey.GetValue(KEY_FMRETLINHA_HAB, False)
            mFormatoMensagemRetLinha.EventCode = objRegKey.GetValue(KEY_FMRETLINHA_EVENTCODE, "351")
            mFormatoMensagemRetLinha.EventQualifier = objRegKey.GetValue(KEY_FMRETLINHA_EVENTQUALIFIER, "R")
            mFormatoMensagemRetLinha.Group = objRegKey.GetValue(KEY_FMRETLINHA_GROUP, "00")
            mFormatoMensagemRetLinha.IsContactID = objRegKey.GetValue(KEY_FMRETLINHA_ISCONTACTID, True)
            mFormatoMensagemRetLinha.MessageType = objRegKey.GetValue(KEY_FMRETLINHA_MSGTYPE, "18")
            mFormatoMensagemRetLinha.Origem = objRegKey.GetValue(KEY_FMRETLINHA_ORIGEM, "C")
            mFormatoMensagemRetLinha.Texto = objRegKey.GetValue(KEY_FMRETLINHA_TEXTO, "")
            mFormatoMensagemRetLinha.Inicio = objRegKey.GetValue(KEY_FMRETLINHA_INICIO, "")
            mFormatoMensagemRetLinha.Fim = objRegKey.GetValue(KEY_FMRETLINHA_FIM, "")
            mFormatoMensagemRetLinha.Zone = objRegKey.GetValue(KEY_FMRETLINHA_ZONE, "000")
            mFormatoMensagemRetLinha.ACCT = objRegKey.GetValue(KEY_FMRETLINHA_ACCT, "99990")


            ' The fifth character of ACCT chooses the preview ID. For 12341 it is 1, so ID1
            ' becomes 1234; for the default 99990 it is 0, so ID1 is the literal ACCT. An ACCT
            ' shorter than five characters, or with a non-numeric fifth character, throws here
            ' after every field is already loaded, so only the previews keep their old text.
            If CDbl(mFormatoMensagemFalha.ACCT.Substring(4, 1)) = 1 Then
                ID1 = mFormatoMensagemFalha.ACCT.Substring(0, 4)
            Else
                ID1 = "ACCT"
            End If


            ' Same rule for the return format, giving ID2.
            If CDbl(mFormatoMensagemRetorno.ACCT.Substring(4, 1)) = 1 Then
                ID2 = mFormatoMensagemRetorno.ACCT.Substring(0, 4)
            Else
                ID2 = "ACCT"
            End If

            ShowMsgFalhaRetorno(ID1, ID2)

        Catch ex As Exception
            MsgBox("Erro Posição 11" & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
        Finally
            If Not objRegKey Is Nothing Then objRegKey.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the four preview texts with MontaMsgFalha, MontaMsgRetorno, MontaMsgFalta and
    ''' MontaMsgRetlinha. Only the first two take the IDs chosen in LoadConfig; the other two always
    ''' get the literal ACCT.
    ''' </summary>
    Private Sub ShowMsgFalhaRetorno(ByVal ID1 As String, ByVal ID2 As String)
        Dim MsgFalha, MsgRetorno, MsgFalta, MsgRetorno2 As String

        MsgFalha = MontaMsgFalha(ID1)
        MsgRetorno = MontaMsgRetorno(ID2)

        MsgFalta = MontaMsgFalta("ACCT")
        MsgRetorno2 = MontaMsgRetlinha("ACCT")


        ' A one-line label draws nothing of a line that starts with a line feed: it shows the line
        ' without its line ends.
        Me.lblMsgFalha.Text = MsgFalha.Trim(ControlChars.Lf, ControlChars.Cr)
        Me.lblMsgOk.Text = MsgRetorno.Trim(ControlChars.Lf, ControlChars.Cr)

        ' Trim strips CR and LF from both ends in any mix, so a text made of CR, LF, X, CR, LF
        ' shows as X. Line breaks inside the text are kept.
        Me.LblMsgFalta.Text = MsgFalta.Trim(ControlChars.Lf, ControlChars.Cr)
        Me.LblMsgRetorno.Text = MsgRetorno2.Trim(ControlChars.Lf, ControlChars.Cr)
    End Sub




    ''' <summary>
    ''' Makes sure the APPNAME key exists under HKLM\SOFTWARE. CreateSubKey only opens the key when
    ''' it is already there, so repeated calls before each save leave the registry as it was. The
    ''' returned key is closed at once because only its existence matters. Opening SOFTWARE for
    ''' writing needs rights on the local machine hive, and a refusal shows as position 12.
    ''' </summary>
    Public Sub AddApp()
        Try
            Dim ObjRegKey As RegistryKey

            objRegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
            objRegKey.CreateSubKey(APPNAME).Close()
            objRegKey.Close()
        Catch ex As Exception
            MsgBox("Erro Posição 12" & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Creates the SEC_CFG key under SOFTWARE\TCPSerial in the same way. If SOFTWARE\TCPSerial is
    ''' absent, OpenSubKey returns Nothing and the CreateSubKey call throws, which is reported as
    ''' position 13.
    ''' </summary>
    Public Sub AddKeyCfg()
        Try
            Dim Key As RegistryKey

            Key = Registry.LocalMachine.OpenSubKey("SOFTWARE\TCPSerial", True)
            Key.CreateSubKey(SEC_CFG).Close()
            Key.Close()
        Catch ex As Exception
            MsgBox("Erro Posição 13" & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Creates the subkey for one configuration name, or only opens it when it already exists, so a
    ''' duplicate name raises no error. Failures show as position 14.
    ''' </summary>
    Private Sub CriaCfg(ByVal Nome As String)
        Try
            Dim Key As RegistryKey

            Key = Registry.LocalMachine.OpenSubKey("SOFTWARE\TCPSerial\Configuracoes", True)
            Key.CreateSubKey(Nome).Close()
            Key.Close()

        Catch ex As Exception
            MsgBox("Erro Posição 14" & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
        End Try
    End Sub


End Class

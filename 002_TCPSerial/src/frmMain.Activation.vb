' Handles starting and stopping the bridge between a serial port and a TCP connection. It also
' saves a named configuration to the registry, locks the settings controls while running, sends
' typed text and edits the four message formats. DoAtivar drives a start. It flips mAtivado, opens
' the serial port through AbreSerial, and only then opens the TCP side through AbreSocket. On
' failure it rolls back with DesfazAtivar, and setStatus and ShowStatusBar repaint from the final
' state. opModo index 0 uses the client object mClient and index 1 the listener mServer, and every
' socket routine branches on that same index.
Imports System.ComponentModel
Imports System.Web

Imports Solrimex.Communications

Imports Dart.PowerTCP.Sockets
Imports Dart.PowerTCP.SslSockets

Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinEditors

Imports Microsoft.Win32

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' CriaCfg runs first with the configuration name. The key named by cfg.Nome under
    ''' SOFTWARE\TCPSerial\Configuracoes in LocalMachine is then opened writable and every field of
    ''' cfg is written to it. Any exception, including a refused write to LocalMachine, ends in a
    ''' message box and does not reach the caller.
    ''' </summary>
    Private Function AddNewConfig(ByVal cfg As modMain.strcConfig) As Boolean

        CriaCfg(cfg.Nome)

        Try
            Dim Reg As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\TCPSerial\Configuracoes\" & cfg.Nome, True)

            Reg.SetValue(KEY_PORTA, cfg.Porta)
            Reg.SetValue(KEY_BAUD, cfg.Baud)
            Reg.SetValue(KEY_DATABITS, cfg.DataBits)
            Reg.SetValue(KEY_FLOW, cfg.Flow)
            Reg.SetValue(KEY_PARITY, cfg.Parity)
            Reg.SetValue(KEY_STOPBITS, cfg.StopBits)

            Reg.SetValue(KEY_WaitBeforeTx, cfg.WaitBeforeTx)
            Reg.SetValue(KEY_IPRemoto, cfg.IPRemoto)
            Reg.SetValue(KEY_PortaRemota, cfg.PortaRemota)
            Reg.SetValue(KEY_TCP_MODE, cfg.TcpMode)
            Reg.SetValue(KEY_TCP_VIAS, cfg.TcpVias)
            Reg.SetValue(KEY_ACK, cfg.EnviarACK)
            Reg.SetValue(KEY_LOCAL, cfg.LocalHost)

            Reg.SetValue(KEY_PROTOCOLO, cfg.modoProtocolo)
            Reg.SetValue(KEY_RECEIVER, cfg.Receiver)
            Reg.SetValue(KEY_LINECARD, cfg.LineCard)
            Reg.SetValue(KEY_TIMEOUTFALHA, cfg.TimeOutFalha)
            Reg.SetValue(KEY_MAXMSG, cfg.MaxMag)

            ' Parse Msg Falha
            Reg.SetValue(KEY_FMF_HAB, cfg.FormatoMsgFalha.Habilitado)
            Reg.SetValue(KEY_FMF_EVENTCODE, cfg.FormatoMsgFalha.EventCode)
            Reg.SetValue(KEY_FMF_EVENTQUALIFIER, cfg.FormatoMsgFalha.EventQualifier)
            Reg.SetValue(KEY_FMF_GROUP, cfg.FormatoMsgFalha.Group)
            Reg.SetValue(KEY_FMF_HAB, cfg.FormatoMsgFalha.Habilitado)
            Reg.SetValue(KEY_FMF_ISCONTACTID, cfg.FormatoMsgFalha.IsContactID)
            Reg.SetValue(KEY_FMF_MSGTYPE, cfg.FormatoMsgFalha.MessageType)
            Reg.SetValue(KEY_FMF_ORIGEM, cfg.FormatoMsgFalha.Origem)
            Reg.SetValue(KEY_FMF_TEXTO, cfg.FormatoMsgFalha.Texto)
            Reg.SetValue(KEY_FMF_INICIO, cfg.FormatoMsgFalha.Inicio)
            Reg.SetValue(KEY_FMF_FIM, cfg.FormatoMsgFalha.Fim)
            Reg.SetValue(KEY_FMF_ZONE, cfg.FormatoMsgFalha.Zone)
            Reg.SetValue(KEY_FMF_ACCT, cfg.FormatoMsgFalha.ACCT)

            ' Parse Msg Retorno
            Reg.SetValue(KEY_FMR_HAB, cfg.FormatoMsgRetorno.Habilitado)
            Reg.SetValue(KEY_FMR_EVENTCODE, cfg.FormatoMsgRetorno.EventCode)
            Reg.SetValue(KEY_FMR_EVENTQUALIFIER, cfg.FormatoMsgRetorno.EventQualifier)
            Reg.SetValue(KEY_FMR_GROUP, cfg.FormatoMsgRetorno.Group)
            Reg.SetValue(KEY_FMR_HAB, cfg.FormatoMsgRetorno.Habilitado)
            Reg.SetValue(KEY_FMR_ISCONTACTID, cfg.FormatoMsgRetorno.IsContactID)
            Reg.SetValue(KEY_FMR_MSGTYPE, cfg.FormatoMsgRetorno.MessageType)
            Reg.SetValue(KEY_FMR_ORIGEM, cfg.FormatoMsgRetorno.Origem)
            Reg.SetValue(KEY_FMR_TEXTO, cfg.FormatoMsgRetorno.Texto)
            Reg.SetValue(KEY_FMR_INICIO, cfg.FormatoMsgRetorno.Inicio)
            Reg.SetValue(KEY_FMR_FIM, cfg.FormatoMsgRetorno.Fim)
            Reg.SetValue(KEY_FMR_ZONE, cfg.FormatoMsgRetorno.Zone)
            Reg.SetValue(KEY_FMR_ACCT, cfg.FormatoMsgRetorno.ACCT)

            ' Falta de Linha
            Reg.SetValue(KEY_FMFALTA_HAB, cfg.FormatoMsgFalta.Habilitado)
            Reg.SetValue(KEY_FMFALTA_EVENTCODE, cfg.FormatoMsgFalta.EventCode)
            Reg.SetValue(KEY_FMFALTA_EVENTQUALIFIER, cfg.FormatoMsgFalta.EventQualifier)
            Reg.SetValue(KEY_FMFALTA_GROUP, cfg.FormatoMsgFalta.Group)
            Reg.SetValue(KEY_FMFALTA_HAB, cfg.FormatoMsgFalta.Habilitado)
            Reg.SetValue(KEY_FMFALTA_ISCONTACTID, cfg.FormatoMsgFalta.IsContactID)
            Reg.SetValue(KEY_FMFALTA_MSGTYPE, cfg.FormatoMsgFalta.MessageType)
            Reg.SetValue(KEY_FMFALTA_ORIGEM, cfg.FormatoMsgFalta.Origem)
            Reg.SetValue(KEY_FMFALTA_TEXTO, cfg.FormatoMsgFalta.Texto)
            Reg.SetValue(KEY_FMFALTA_INICIO, cfg.FormatoMsgFalta.Inicio)
            Reg.SetValue(KEY_FMFALTA_FIM, cfg.FormatoMsgFalta.Fim)
            Reg.SetValue(KEY_FMFALTA_ZONE, cfg.FormatoMsgFalta.Zone)
            Reg.SetValue(KEY_FMFALTA_ACCT, cfg.FormatoMsgFalta.ACCT)

            ' Retorno de Linha
            Reg.SetValue(KEY_FMRETLINHA_HAB, cfg.FormatoMsgRetLinha.Habilitado)
            Reg.SetValue(KEY_FMRETLINHA_EVENTCODE, cfg.FormatoMsgRetLinha.EventCode)
            Reg.SetValue(KEY_FMRETLINHA_EVENTQUALIFIER, cfg.FormatoMsgRetLinha.EventQualifier)
            Reg.SetValue(KEY_FMRETLINHA_GROUP, cfg.FormatoMsgRetLinha.Group)
            Reg.SetValue(KEY_FMRETLINHA_HAB, cfg.FormatoMsgRetLinha.Habilitado)
            Reg.SetValue(KEY_FMRETLINHA_ISCONTACTID, cfg.FormatoMsgRetLinha.IsContactID)
            Reg.SetValue(KEY_FMRETLINHA_MSGTYPE, cfg.FormatoMsgRetLinha.MessageType)
            Reg.SetValue(KEY_FMRETLINHA_ORIGEM, cfg.FormatoMsgRetLinha.Origem)
            Reg.SetValue(KEY_FMRETLINHA_TEXTO, cfg.FormatoMsgRetLinha.Texto)
            Reg.SetValue(KEY_FMRETLINHA_INICIO, cfg.FormatoMsgRetLinha.Inicio)
            Reg.SetValue(KEY_FMRETLINHA_FIM, cfg.FormatoMsgRetLinha.Fim)
            Reg.SetValue(KEY_FMRETLINHA_ZONE, cfg.FormatoMsgRetLinha.Zone)
            Reg.SetValue(KEY_FMRETLINHA_ACCT, cfg.FormatoMsgRetLinha.ACCT)

            Reg.Close()
        Catch ex As Exception
            MsgBox("Erro Posição 15" & vbNewLine & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Function

    Private Sub btnAtivar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAtivar.Click
        DoAtivar()

    End Sub

    ''' <summary>
    ''' Toggles the bridge on or off, depending on the current value of mAtivado.
    ''' </summary>
    Private Sub DoAtivar()
        Try
            Dim retErro As Boolean = False

            ' The flag is flipped first, so every branch below reads the requested new state.
            mAtivado = Not mAtivado

            ' Starting clears the connection, message and disconnected lists and starts the timers
            ' before the serial port is opened. AbreSerial returns True when the port could not be
            ' opened.
            If mAtivado Then
                InitLog()

                lstConexoes.Items.Clear()
                lstMsg.Items.Clear()
                lstDesconectados.Items.Clear()
                InicializaTimers()

                btnAtivar.Text = "Desativar"
                btnAtivar.ForeColor = Color.IndianRed
                retErro = Me.AbreSerial()
            Else
                UltraStatusBar1.Panels("StatusTCP").Text = "TCP: Parado"
                ' Garante que as portas foram fechadas
                FinalizaTimers()
                btnAtivar.Text = "Ativar"
                btnAtivar.ForeColor = Color.DarkGreen
                mSerial.Close()

                ' Deactivating clears the error list and resets the Erros status panel to the OK text
                ' and first image.
                erros.Clear()
                UltraStatusBar1.Panels("Erros").Appearance.ForeColor = Color.Black
                UltraStatusBar1.Panels("Erros").Appearance.Image = ImageList1.Images(0)
                UltraStatusBar1.Panels("Erros").Text = "Status:OK"

            End If

            ' A serial failure rolls back immediately, so the socket is never opened without an
            ' open serial port.
            If retErro Then
                DesfazAtivar()
            Else
                If mAtivado Then
                    ' AbreSocket also returns True on failure. DesfazAtivar then closes the serial
                    ' port that was just opened and clears mAtivado.
                    retErro = AbreSocket()
                    If retErro Then DesfazAtivar()
                Else
                    ' opModo is disabled by setStatus while the bridge runs, so CheckedIndex here
                    ' selects the same client or server that AbreSocket started.
                    FechaSocket()
                    lstConexoes.Items.Clear()
                End If
            End If

            ' setStatus and ShowStatusBar run after any rollback, so a failed start re-enables the
            ' settings and shows "Serial: Erro" when the port failed.
            setStatus()
            ShowStatusBar()
            ' mAtivado is read again because a rollback above may have cleared it. The transmit
            ' thread starts only when both serial and socket came up.
            If mAtivado Then
                StartThreadTxSerial()
                Select Case opModo.CheckedIndex
                    Case 0
                    Case 1
                        ShowConexoes()
                        UltraStatusBar1.Panels("Conexoes").Visible = True
                End Select
            Else
                StopThreadTxSerial()
                UltraStatusBar1.Panels("Conexoes").Visible = False
            End If
            ShowFormHeader()

        Catch ex As Exception
            MsgBox("Erro Posição 16" & vbNewLine & ex.Message, MsgBoxStyle.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Puts the form back in the stopped state after a failed start. It leaves the socket alone
    ''' because it is called either before AbreSocket runs or after AbreSocket failed before
    ''' starting anything. Status bar and control states are refreshed afterward by DoAtivar.
    ''' </summary>
    Private Sub DesfazAtivar()
        mAtivado = False
        FinalizaTimers()
        mSerial.Close()
        btnAtivar.Text = "Ativar"
        btnAtivar.ForeColor = Color.DarkGreen
    End Sub

    ''' <summary>
    ''' While the bridge is active, every setting that AbreSerial or AbreSocket read is locked, as
    ''' are the configuration selector and the format editors. Each format label stays disabled
    ''' unless its checkbox is checked.
    ''' </summary>
    Private Sub setStatus()
        btnSalvar.Enabled = Not mAtivado
        btnEliminar.Enabled = Not mAtivado
        cboConfigs.Enabled = Not mAtivado
        cboPorta1.Enabled = Not mAtivado
        cboBaud1.Enabled = Not mAtivado
        cboParity1.Enabled = Not mAtivado
        cboData1.Enabled = Not mAtivado
        cboStop1.Enabled = Not mAtivado
        cboFlow1.Enabled = Not mAtivado
        txtWait.Enabled = Not mAtivado

        opModo.Enabled = Not mAtivado
        optVias.Enabled = Not mAtivado
        txtIpRemoto.Enabled = Not mAtivado
        txtPortaRemota.Enabled = Not mAtivado
        chkAck.Enabled = Not mAtivado
        chkLocalHost.Enabled = Not mAtivado

        cboProtocolo.Enabled = Not mAtivado

        upReceiver.Enabled = Not mAtivado
        upLineCard.Enabled = Not mAtivado

        txtTimeOutFalha.Enabled = Not mAtivado
        MaxMsg.Enabled = Not mAtivado

        chkMsgFalha.Enabled = Not mAtivado
        chkMsgOk.Enabled = Not mAtivado
        ChkMsgRetLinha.Enabled = Not mAtivado
        ChkMsgFaltaLinha.Enabled = Not mAtivado

        lblMsgFalha.Enabled = Not mAtivado And chkMsgFalha.Checked
        lblMsgOk.Enabled = Not mAtivado And chkMsgOk.Checked
        LblMsgRetorno.Enabled = Not mAtivado And ChkMsgRetLinha.Checked
        LblMsgFalta.Enabled = Not mAtivado And ChkMsgFaltaLinha.Checked
        btnMsgFalha.Enabled = Not mAtivado
        btnMsgOk.Enabled = Not mAtivado
        BtnMsgRetorno.Enabled = Not mAtivado
        BtnMsgFalta.Enabled = Not mAtivado

        ' When stopping, SetStatusControles runs after the blanket enable. It disables again
        ' whatever the chosen protocol does not use, including the format buttons of unchecked
        ' formats.
        If Not mAtivado Then
            SetStatusControles()
        End If
    End Sub

    Private Sub cboConfigs_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboConfigs.SelectionChanged
        ' SetControls lays the form out for the mode before LoadConfig fills the controls for the
        ' newly selected configuration.
        SetControls()
        LoadConfig()
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ShowFormHeader()

        btnAtivar.ForeColor = Color.DarkGreen

        LoadListConfig("")
    End Sub

    ''' <summary>
    ''' Returns True only when the port text is not an integer. Integer.TryParse accepts zero and
    ''' negatives; those are rejected by the Validating handler of txtPortaRemota when the box loses
    ''' focus. For example, "8000" passes as 8000 and "80a" fails.
    ''' </summary>
    Private Function AbreSocket() As Boolean

        Dim retErro As Boolean = False
        Dim IPRemoto As String = txtIpRemoto.Text
        ' A port that is not a number is reported and fails the start, so DoAtivar rolls the
        ' activation back.
        Dim PortaRemota As Integer
        If Not Integer.TryParse(txtPortaRemota.Text, PortaRemota) Then
            ShowValorInvalido()
            Return True
        End If

        Select Case opModo.CheckedIndex
            Case 0
                ' Conecta com o servidor
                mClient.PermitirReconexao()
                mClient.Start(IPRemoto, PortaRemota)

            Case 1
                ' Habilita Listener a portas

                If chkLocalHost.Checked Then
                    mServer.Start(PortaRemota)
                Else
                    mServer.Start(IPRemoto, PortaRemota)
                End If

        End Select

        Return retErro
    End Function

    ''' <summary>
    ''' Closes whichever side the current mode started. The client has reconnection switched off
    ''' before Close.
    ''' </summary>
    Private Sub FechaSocket()
        Select Case opModo.CheckedIndex
            Case 0
                mClient.ProibirReconexao()
                mClient.Close()

            Case 1
                mServer.Close(-1)

        End Select

    End Sub

    ''' <summary>
    ''' Builds SerialOptions from the serial combo boxes and reopens mSerial with them. It returns
    ''' True on failure and keeps that result in mOpenPortErro for ShowStatusBar.
    ''' </summary>
    Public Function AbreSerial() As Boolean
        mOpenPortErro = False

        Dim opcoes As New Solrimex.Communications.SerialOptions

        opcoes.BaudRate = CInt(cboBaud1.Value)

        ' A parity text outside the five cases listed leaves the Parity value that the new
        ' SerialOptions starts with.
        Select Case cboParity1.Value
            Case "None"
                opcoes.Parity = Solrimex.Communications.Parity.None
            Case "Even"
                opcoes.Parity = Solrimex.Communications.Parity.Even
            Case "Odd"
                opcoes.Parity = Solrimex.Communications.Parity.Odd
            Case "Mark"
                opcoes.Parity = Solrimex.Communications.Parity.Mark
            Case "Space"
                opcoes.Parity = Solrimex.Communications.Parity.Space
        End Select

        opcoes.PortName = CStr(cboPorta1.Value)
        opcoes.DataBits = CInt(cboData1.Value)

        ' Stop bits are matched as the texts "1", "1.5" and "2". Any other text leaves the
        ' StopBits value the new SerialOptions starts with.
        Select Case cboStop1.Value
            Case "1"
                opcoes.StopBits = Solrimex.Communications.CommStopBits.One
            Case "1.5"
                opcoes.StopBits = Solrimex.Communications.CommStopBits.OnePointFive
            Case "2"
                opcoes.StopBits = Solrimex.Communications.CommStopBits.Two
        End Select

        ' All four flow-control flags are cleared first, so at most one is set below. Any other
        ' combo text, such as a no-flow entry, leaves all of them off, and DSR/DTR and RS485 are
        ' never turned on here.
        opcoes.FlowControlXonXoff = False
        opcoes.FlowControlCtsRts = False
        opcoes.FlowControlDsrDtr = False
        opcoes.FlowControlRs485 = False

        Select Case cboFlow1.Value
            Case "Xon/Xoff"
                opcoes.FlowControlXonXoff = True
            Case "RTS/CTS"
                opcoes.FlowControlCtsRts = True
        End Select

        ' A port left open is closed so the new options apply to a fresh Open.
        If mSerial.IsOpen Then mSerial.Close()

        ' Any exception from applying the options or from Open is caught and only recorded as the
        ' error flag, so no message is shown here.
        Try
            mSerial.Options = opcoes
            mSerial.WaitMethod = Solrimex.Communications.WaitMethod.Event
            mSerial.ReadTimeOut = 0
            mSerial.Open()
        Catch ex As Exception
            mOpenPortErro = True
        End Try

        Return mOpenPortErro
    End Function

    ''' <summary>
    ''' Shows one of three serial states. An open port shows its name, for example "Serial: COM1
    ''' Aberta". A closed port shows "Serial: Erro" if the last AbreSerial failed, and "Serial:
    ''' Fechada" otherwise.
    ''' </summary>
    Private Sub ShowStatusBar()
        If mSerial.IsOpen Then
            UltraStatusBar1.Panels("StatusCOM").Text = "Serial: " & mSerial.Options.PortName & " Aberta"
        Else
            If mOpenPortErro Then
                UltraStatusBar1.Panels("StatusCOM").Text = "Serial: Erro"
            Else
                UltraStatusBar1.Panels("StatusCOM").Text = "Serial: Fechada"
            End If
        End If
    End Sub

    Private Sub chkLocalHost_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLocalHost.CheckedChanged
        txtIpRemoto.Enabled = Not chkLocalHost.Checked
    End Sub

    ''' <summary>
    ''' All four closes share one Try. The first call that throws skips the calls after it, and the
    ''' exception is discarded.
    ''' </summary>
    Private Sub frmMain_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Try
            mSerial.Close()
            mSerial.Dispose()
            mServer.Close(-1)
            mClient.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        Try
            Dim key As Long

            ' In client mode the text goes to mClient. In server mode it goes to every connection
            ' when chkBroadcast is checked, or to the one selected connection otherwise. With
            ' nothing selected, reading SelectedItem.Key throws and the message box "Erro Posição
            ' 17" is shown.
            Select Case opModo.CheckedIndex
                Case 0
                    mClient.Send(txtSend.Text)
                Case 1
                    If chkBroadcast.Checked Then
                        mServer.Send(txtSend.Text)
                    Else
                        ' Without broadcast the text goes only to the connection selected in
                        ' lstConexoes, addressed by its Key, whichever kind of item the mode lists.
                        key = lstConexoes.SelectedItem.Key
                        mServer.Send(txtSend.Text, key)
                    End If
            End Select

        Catch ex As Exception
            MsgBox("Erro Posição 17" & vbNewLine & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Private Sub cboProtocolo_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboProtocolo.ValueChanged
        SetStatusControles()
    End Sub


    ''' <summary>
    ''' The alive, ACK, receiver, line-card, timeout and message-format controls are usable only for
    ''' protocol index 1 or 2, and each format button only while its checkbox is checked.
    ''' </summary>
    Private Sub SetStatusControles()
        chkAlive.Enabled = cboProtocolo.SelectedIndex = 1 Or cboProtocolo.SelectedIndex = 2
        chkAck.Enabled = cboProtocolo.SelectedIndex = 1 Or cboProtocolo.SelectedIndex = 2
        upReceiver.Enabled = cboProtocolo.SelectedIndex = 1 Or cboProtocolo.SelectedIndex = 2
        upLineCard.Enabled = cboProtocolo.SelectedIndex = 1 Or cboProtocolo.SelectedIndex = 2
        txtTimeOutFalha.Enabled = cboProtocolo.SelectedIndex = 1 Or cboProtocolo.SelectedIndex = 2
        chkMsgFalha.Enabled = cboProtocolo.SelectedIndex = 1 Or cboProtocolo.SelectedIndex = 2
        chkMsgOk.Enabled = cboProtocolo.SelectedIndex = 1 Or cboProtocolo.SelectedIndex = 2
        ChkMsgFaltaLinha.Enabled = cboProtocolo.SelectedIndex = 1 Or cboProtocolo.SelectedIndex = 2
        ChkMsgRetLinha.Enabled = cboProtocolo.SelectedIndex = 1 Or cboProtocolo.SelectedIndex = 2
        btnMsgFalha.Enabled = (cboProtocolo.SelectedIndex = 1 Or cboProtocolo.SelectedIndex = 2) And chkMsgFalha.Checked
        btnMsgOk.Enabled = (cboProtocolo.SelectedIndex = 1 Or cboProtocolo.SelectedIndex = 2) And chkMsgOk.Checked
        BtnMsgFalta.Enabled = (cboProtocolo.SelectedIndex = 1 Or cboProtocolo.SelectedIndex = 2) And ChkMsgFaltaLinha.Checked
        BtnMsgRetorno.Enabled = (cboProtocolo.SelectedIndex = 1 Or cboProtocolo.SelectedIndex = 2) And ChkMsgRetLinha.Checked
        ' The IP box is set again from chkLocalHost because setStatus enables it unconditionally
        ' when the bridge stops.
        txtIpRemoto.Enabled = Not chkLocalHost.Checked
    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        lstMsg.Items.Clear()
    End Sub

    Private Sub opModo_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opModo.ValueChanged
        SetControls()
    End Sub

    ''' <summary>
    ''' Server mode (index 1) shows the protocol tab, the broadcast option and the disconnected
    ''' list. It also shrinks lstConexoes to 93 to make room. Client mode labels the same list "Log"
    ''' and gives it height 225. Any exception while doing this is ignored.
    ''' </summary>
    Private Sub SetControls()
        Try
            UltraTabControl1.Tabs("Protocolo").Visible = (opModo.CheckedIndex = 1)
            chkBroadcast.Visible = (opModo.CheckedIndex = 1)

            lblDesconectados.Visible = (opModo.CheckedIndex = 1)
            lstDesconectados.Visible = (opModo.CheckedIndex = 1)

            If opModo.CheckedIndex = 1 Then

                lblConectados.Text = "Conectados:"
                lstConexoes.Height = 93

                lblQtdConectados.Visible = True
                lblQtdDesconectados.Visible = True
            Else
                lblConectados.Text = "Log"
                lstConexoes.Height = 225

                lblQtdConectados.Visible = False
                lblQtdDesconectados.Visible = False
            End If

        Catch ex As Exception
        End Try

    End Sub

    Private Sub Label13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label13.Click

    End Sub

    Private Sub MaxMsg_ValidationError(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.ValidationErrorEventArgs) Handles MaxMsg.ValidationError
        ' The editor beeps and puts back its last valid value, so MaxMsg never keeps an invalid
        ' entry.
        e.Beep = True
        MaxMsg.Value = e.LastValidValue
    End Sub

    ''' <summary>
    ''' Integer.Parse throws on non-numeric text and on values outside the Integer range; both are
    ''' treated like a port of zero or less. Setting e.Cancel keeps the focus in the box until a
    ''' valid value is typed. For example, "0" and "abc" are both rejected.
    ''' </summary>
    Private Sub txtPortaRemota_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPortaRemota.Validating
        Try
            Dim port As Integer = Integer.Parse(txtPortaRemota.Text)
            If port <= 0 Then
                ShowValorInvalido()
                e.Cancel = True
            End If
        Catch ex As Exception
            ShowValorInvalido()
            e.Cancel = True
        End Try

    End Sub

    ''' <summary>
    ''' These only report the error. Unlike MaxMsg_ValidationError, the handlers for upReceiver and
    ''' upLineCard do not restore a previous value.
    ''' </summary>
    Private Sub upReceiver_ValidationError(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.ValidationErrorEventArgs) Handles upReceiver.ValidationError
        ShowValorInvalido()
    End Sub

    Private Sub upLineCard_ValidationError(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.ValidationErrorEventArgs) Handles upLineCard.ValidationError
        ShowValorInvalido()
    End Sub

    Private Sub chkMsgFalha_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMsgFalha.CheckedChanged
        ' The label and button follow the checkbox. Unlike SetStatusControles, this does not check
        ' the protocol index.
        lblMsgFalha.Enabled = chkMsgFalha.Checked
        btnMsgFalha.Enabled = chkMsgFalha.Checked
    End Sub

    Private Sub chkMsgOk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMsgOk.CheckedChanged
        lblMsgOk.Enabled = chkMsgOk.Checked
        btnMsgOk.Enabled = chkMsgOk.Checked
    End Sub

    Private Sub btnMsgFalha_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMsgFalha.Click
        GetNewMsgFormat(enTipoMsg.Falha)
    End Sub

    ''' <summary>
    ''' mFormatoMensagem is the buffer shared with the dialog. The stored format for the chosen type
    ''' is assigned into it, frmMsg is shown, and on OK the buffer is assigned back. Cancel leaves
    ''' the stored format unchanged. The falta and retorno de linha variants hide chkACCTFixo.
    ''' </summary>
    Private Sub GetNewMsgFormat(ByVal tipo As enTipoMsg)
        Dim dlgMsg As New frmMsg

        Try
            Select Case tipo
                Case enTipoMsg.Falha

                    dlgMsg.Text = "Mensagem de Falha de Comunicação"
                    mFormatoMensagem = mFormatoMensagemFalha
                    If dlgMsg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        mFormatoMensagemFalha = mFormatoMensagem
                    End If

                Case enTipoMsg.Retorno

                    dlgMsg.Text = "Mensagem de Retorno de Comunicação"
                    mFormatoMensagem = mFormatoMensagemRetorno
                    If dlgMsg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        mFormatoMensagemRetorno = mFormatoMensagem
                    End If

                Case enTipoMsg.Falta

                    dlgMsg.chkACCTFixo.Visible = False
                    dlgMsg.Text = "Mensagem de Falta de Linha"
                    mFormatoMensagem = mFormatoMensagemFalta
                    If dlgMsg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        mFormatoMensagemFalta = mFormatoMensagem
                    End If

                Case enTipoMsg.Retlinha

                    dlgMsg.chkACCTFixo.Visible = False
                    dlgMsg.Text = "Mensagem de Retorno de Linha"
                    mFormatoMensagem = mFormatoMensagemRetLinha
                    If dlgMsg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        mFormatoMensagemRetLinha = mFormatoMensagem
                    End If

            End Select

            Dim acctFalh As String
            Dim acctRet As String

            ' For the falha and retorno formats, when the fifth character of ACCT is 1, its first
            ' four characters are shown. Otherwise the text "ACCT" is shown. An ACCT shorter than
            ' five characters makes Substring throw; the empty Catch swallows it and
            ' ShowMsgFalhaRetorno is skipped.
            If mFormatoMensagemFalha.ACCT.Substring(4, 1) = 1 Then
                acctFalh = mFormatoMensagemFalha.ACCT.Substring(0, 4)
            Else
                acctFalh = "ACCT"
            End If
            If mFormatoMensagemRetorno.ACCT.Substring(4, 1) = 1 Then
                acctRet = mFormatoMensagemRetorno.ACCT.Substring(0, 4)
            Else
                acctRet = "ACCT"
            End If

            ShowMsgFalhaRetorno(acctFalh, acctRet)


        Catch ex As Exception

        Finally
            ' The dialog is disposed in Finally, so it is released even when the ACCT handling
            ' throws.
            dlgMsg.Dispose()
        End Try
    End Sub

    Private Sub UltraButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer = 0

        ' The test is at the bottom with i <= 2000, so ACK is appended for i = 0 through 2000,
        ' 2001 times in all.
        Do
            txtSend.Text &= ACK

            i += 1
        Loop While i <= 2000
    End Sub

    Private Sub btnMsgOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMsgOk.Click
        ' The OK-message button edits the retorno format, the counterpart of the falha format
        ' edited by btnMsgFalha.
        GetNewMsgFormat(enTipoMsg.Retorno)
    End Sub
End Class

''' <summary>
''' What the tests of the running gateway share: activating it in a mode, reading its lists and
''' status bar, and the device messages they send.
''' </summary>
Public MustInherit Class GatewayTests

    Protected f As frmMain

    ''' <summary>
    ''' Each test starts from the message formats of a new configuration, whatever the saved one
    ''' loaded at the start holds.
    ''' </summary>
    <SetUp>
    Public Sub Prepare()
        f = Gateway.Form
        ' A change to the form from any thread but its own fails the run.
        Control.CheckForIllegalCrossThreadCalls = True
        Receiver.Flush(True)
        mFormatoMensagemFalha = Formato("E", "354")
        mFormatoMensagemRetorno = Formato("R", "354")
        mFormatoMensagemFalta = Formato("E", "351")
        mFormatoMensagemRetLinha = Formato("R", "351")
    End Sub

    Private Shared Function Formato(ByVal qualifier As String, ByVal code As String) As strcMsgFormato
        Return New strcMsgFormato With {.ACCT = "99990", .MessageType = "18", .EventQualifier = qualifier, .EventCode = code,
                                        .Group = "00", .Origem = "C", .Zone = "000", .IsContactID = True}
    End Function

    <TearDown>
    Public Sub Deactivate()
        If OnUi(Function() f.btnAtivar.Text) = "Desativar" Then OnUi(Sub() f.btnAtivar.PerformClick())
    End Sub

    Protected Sub Activate(ByVal mode As Integer, ByVal protocol As Integer, ByVal port As Integer)
        OnUi(Sub()
                 f.opModo.CheckedIndex = mode
                 f.cboProtocolo.SelectedIndex = protocol
                 f.txtIpRemoto.Text = "127.0.0.1"
                 f.txtPortaRemota.Text = port.ToString()
                 f.chkLocalHost.Checked = False
                 f.txtWait.Text = "0"
                 f.btnAtivar.PerformClick()
             End Sub)
        Assert.AreEqual("Desativar", OnUi(Function() f.btnAtivar.Text))
    End Sub

    Protected Function Status(ByVal key As String) As String
        Return f.UltraStatusBar1.Panels(key).Text
    End Function

    Protected Function Items(ByVal list As ListBox) As String()
        Return OnUi(Function() list.Items.Cast(Of Object)().Select(Function(i) i.ToString()).ToArray())
    End Function

    Protected Const ALARME As String = "1234181130010015" & vbCr
    Protected Const VIVO_LINHA_OK As String = "1234009AAAAAAAAA" & vbCr
    Protected Const VIVO_SEM_LINHA As String = "1234009AAAAAAAAB" & vbCr

    Protected Function ProtocolServer(ByVal timeout As String) As Integer
        Dim port As Integer
        Using free As Peer = Peer.Listen()
            port = free.Port
        End Using
        OnUi(Sub()
                 f.chkLocalHost.Checked = True
                 f.upReceiver.Value = 2
                 f.upLineCard.Value = 5
                 f.chkAck.Checked = True
                 f.chkAlive.Checked = True
                 f.chkMsgFalha.Checked = True
                 f.chkMsgOk.Checked = True
                 f.ChkMsgFaltaLinha.Checked = True
                 f.ChkMsgRetLinha.Checked = True
                 f.txtTimeOutFalha.Text = timeout
             End Sub)
        Activate(1, 1, port)
        Return port
    End Function

End Class

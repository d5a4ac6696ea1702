''' <summary>
''' The gateway bridging its serial port (COM1, with the receiver on COM2) and TCP peers on
''' 127.0.0.1, in each mode it offers, activated and deactivated with its button.
''' </summary>
<TestFixture, Order(2)>
Public Class BridgeTests
    Inherits GatewayTests

    ''' <summary>
    ''' The helpers OnUi, Activate, Status and Items run on the form's thread. The tests use them to
    ''' drive the shared form f and read its controls and status panels.
    ''' </summary>
    <Test>
    Public Sub TransparentClientBridgesAndReconnects()
        ' A port that is not a number, as a loaded configuration can hold, fails the start: the
        ' gateway stays off, with its serial port closed and its settings open to change.
        OnUi(Sub()
                 f.opModo.CheckedIndex = 0
                 f.txtPortaRemota.Text = "abc"
             End Sub)
        ' MessagesDuring returns the captions of the message boxes shown while the action runs.
        ' Here it returns exactly one "Aviso".
        Assert.AreEqual({"Aviso"}, MessagesDuring(Sub() f.btnAtivar.PerformClick()))
        Assert.AreEqual("Ativar", OnUi(Function() f.btnAtivar.Text))
        Assert.IsFalse(mSerial.IsOpen)
        Assert.IsTrue(OnUi(Function() f.btnSalvar.Enabled))

        ' The listener stands in for the remote server. In mode 0 the gateway connects to its
        ' port.
        Using server As Peer = Peer.Listen()
            Activate(0, 0, server.Port)
            Assert.IsTrue(server.Accept())
            WaitFor(Function() Status("StatusTCP") = "TCP: Conectado")
            StringAssert.StartsWith("Serial: COM1 Aberta", Status("StatusCOM"))

            ' The counters are read before any traffic, so each assertion checks a rise of one
            ' whatever earlier tests counted.
            Dim tcp As Long = nMsgRXTcp, com As Long = nMsgRXCOM
            server.Send("1234 hello")
            Assert.AreEqual("1234 hello", ReceiverGets())
            Assert.AreEqual("RX TCP: " & (tcp + 1), Status("MsgTcp"))
            Receiver.Write("from serial")
            Assert.AreEqual("from serial", server.Receive())
            WaitFor(Function() Status("MsgCom") = "RX COM: " & (com + 1))

            ' When the server side closes, the first connection row ends in " - Desconectado". The
            ' gateway then connects again, so the same listener accepts a second time.
            server.Close()
            WaitFor(Function() Items(f.lstConexoes)(0).EndsWith(" - Desconectado"))
            Assert.IsTrue(server.Accept())
            WaitFor(Function() Status("StatusTCP") = "TCP: Conectado")

            ' Deactivating drops the TCP link, so Receive returns Nothing, and it closes the
            ' serial port.
            OnUi(Sub() f.btnAtivar.PerformClick())
            Assert.IsNull(server.Receive())
            Assert.IsFalse(mSerial.IsOpen)
        End Using
    End Sub

    <Test>
    Public Sub TransparentServerListsEachClientAndPassesText()
        ' Opening and disposing a listener yields a free local port for the gateway's own server
        ' to take.
        Using server As Peer = Peer.Listen()
            Dim port As Integer = server.Port
            server.Dispose()
            ' The box is checked before Activate, while the settings can still change.
            OnUi(Sub() f.chkLocalHost.Checked = True)
            Activate(1, 0, port)
            Using one As Peer = Peer.Connect(port), two As Peer = Peer.Connect(port)
                ' Each accepted client gets its own row in lstConexoes, labelled with its IP.
                WaitFor(Function() Items(f.lstConexoes).Length = 2)
                StringAssert.Contains("IP:127.0.0.1", Items(f.lstConexoes)(0))
                one.Send("from one")
                Assert.AreEqual("from one", ReceiverGets())
                ' Text from the serial side goes to every connected client.
                Receiver.Write("to all")
                Assert.AreEqual("to all", one.Receive())
                Assert.AreEqual("to all", two.Receive())
                one.Close()
                WaitFor(Function() Items(f.lstConexoes).Length = 1)
                ' Deactivating with a client still connected closes it and shows no error box.
                Captions.Clear()
                OnUi(Sub() f.btnAtivar.PerformClick())
                Assert.IsNull(two.Receive())
                ' The one-second pause lets any late error box appear in Captions before the test
                ' asserts that there is none.
                Thread.Sleep(1000)
                Assert.IsEmpty(Captions)
            End Using
        End Using
    End Sub

    <Test>
    Public Sub ProtocolServerTurnsDeviceMessagesIntoContactID()
        ' The argument is the failure timeout typed into the form. ProtocolServer returns the port
        ' the device connects to.
        Dim port As Integer = ProtocolServer("180")
        Using device As Peer = Peer.Connect(port)
            device.Send(VIVO_SEM_LINHA)
            Assert.AreEqual(ACK, device.Receive())
            ' A first contact that reports no line produces two Contact ID lines, each framed by
            ' LF and CR: R354 (communication back) and E351 (line missing). Errors then shows one
            ' error.
            Assert.AreEqual(vbLf & "25 1234 18 R354 00 C000 " & vbCr & vbLf & "25 1234 18 E351 00 C000 " & vbCr, ReceiverGets())
            WaitFor(Function() Items(f.lstConexoes).Length = 1 AndAlso Items(f.lstConexoes)(0).StartsWith("ID:1234"))
            Assert.AreEqual("  1  Erro!", Status("Erros"))

            device.Send(VIVO_LINHA_OK)
            Assert.AreEqual(ACK, device.Receive())
            ' When the line returns, only R351 is sent and the error count clears to OK.
            Assert.AreEqual(vbLf & "25 1234 18 R351 00 C000 " & vbCr, ReceiverGets())
            Assert.AreEqual("Status: OK!", Status("Erros"))
            ' A repeated keep-alive still gets ACK and shows in lstMsg as an entry ending in
            ' "AA>".
            device.Send(VIVO_LINHA_OK)
            Assert.AreEqual(ACK, device.Receive())
            StringAssert.EndsWith("AA>", Items(f.lstMsg)(0))

            device.Send(ALARME)
            Assert.AreEqual(ACK, device.Receive())
            ' The alarm becomes an E130 line with group 01 and zone C001 under the same account.
            Assert.AreEqual(vbLf & "25 1234 18 E130 01 C001 " & vbCr, ReceiverGets())

            OnUi(Sub() f.chkAlive.Checked = False)
            ' Unchecking chkAlive removes the keep-alive entries from lstMsg.
            Assert.IsFalse(Items(f.lstMsg).Any(Function(m) m.EndsWith("AA>")))
        End Using
    End Sub

    <Test>
    Public Sub ASilentDeviceFailsAndReturns()
        ' The timeout is typed without leaving its box, so its 45 s minimum is not checked and the
        ' device fails within seconds.
        Dim port As Integer = ProtocolServer("2")
        Using device As Peer = Peer.Connect(port)
            device.Send(VIVO_LINHA_OK)
            Assert.AreEqual(ACK, device.Receive())
            ReceiverGets()
            ' With a 2-second timeout, the 6-second wait ends with the gateway dropping the link.
            ' It sends E354 and moves the device to lstDesconectados with one failure.
            Assert.IsNull(device.Receive(6000))
            Assert.AreEqual(vbLf & "25 1234 18 E354 00 C000 " & vbCr, ReceiverGets())
            WaitFor(Function() Items(f.lstDesconectados).Length = 1)
            StringAssert.Contains("Falhas:1", Items(f.lstDesconectados)(0))
            Assert.AreEqual("  1  Erro!", Status("Erros"))
        End Using
        Using device As Peer = Peer.Connect(port)
            device.Send(VIVO_LINHA_OK)
            Assert.AreEqual(ACK, device.Receive())
            ' Reconnecting sends R354 and takes the device off the disconnected list. Its failure
            ' count carries over into its new row.
            Assert.AreEqual(vbLf & "25 1234 18 R354 00 C000 " & vbCr, ReceiverGets())
            WaitFor(Function() Items(f.lstDesconectados).Length = 0)
            StringAssert.Contains("Falhas:1", Items(f.lstConexoes)(0))
            Assert.AreEqual("Status: OK!", Status("Erros"))
        End Using
    End Sub

    <Test>
    Public Sub ProtocolClientAcknowledgesTheServer()
        Using server As Peer = Peer.Listen()
            ' chkAck is set before Activate. In client mode with protocol 1, the gateway answers
            ' the server with ACK and passes the message on unchanged.
            OnUi(Sub() f.chkAck.Checked = True)
            Activate(0, 1, server.Port)
            Assert.IsTrue(server.Accept())
            server.Send(ALARME)
            Assert.AreEqual(ACK, server.Receive())
            Assert.AreEqual(ALARME, ReceiverGets())
        End Using
    End Sub

    <Test>
    Public Sub SendTabSendsToServerOrConnections()
        Using server As Peer = Peer.Listen()
            Activate(0, 0, server.Port)
            Assert.IsTrue(server.Accept())
            WaitFor(Function() Status("StatusTCP") = "TCP: Conectado")
            OnUi(Sub()
                     ' UltraTabPageControl4 is the "Enviar" tab. In client mode btnSend sends to
                     ' the server.
                     f.UltraTabControl1.SelectedTab = f.UltraTabPageControl4
                     f.txtSend.Text = "typed"
                     f.btnSend.PerformClick()
                 End Sub)
            Assert.AreEqual("typed", server.Receive())
        End Using
        ' The gateway is deactivated before it is restarted as a protocol server. txtSend keeps
        ' "typed" for the clicks below.
        Deactivate()
        Dim port As Integer = ProtocolServer("180")
        Using one As Peer = Peer.Connect(port), two As Peer = Peer.Connect(port)
            WaitFor(Function() Items(f.lstConexoes).Length = 2)
            OnUi(Sub()
                     ' With broadcast off, only the selected connection, index 1, receives the
                     ' text.
                     f.chkBroadcast.Checked = False
                     f.lstConexoes.SelectedIndex = 1
                     f.btnSend.PerformClick()
                 End Sub)
            Assert.AreEqual("typed", two.Receive())
            OnUi(Sub()
                     f.chkBroadcast.Checked = True
                     f.btnSend.PerformClick()
                 End Sub)
            Assert.AreEqual("typed", one.Receive())
            Assert.AreEqual("typed", two.Receive())
        End Using
    End Sub

    <Test>
    Public Sub ForceTabSendsEachMessage()
        Using server As Peer = Peer.Listen()
            Activate(0, 0, server.Port)
            OnUi(Sub()
                     f.UltraTabControl1.SelectedTab = f.UltraTabPageControl5
                     f.txtID.Text = "987"
                 End Sub)
            ' A three-digit ID leaves the force buttons disabled. Four digits enable them.
            Assert.IsFalse(OnUi(Function() f.btnFalhaComunicacao.Enabled))
            OnUi(Sub() f.txtID.Text = "9876")
            Dim codes = {"E354", "R354", "E351", "R351"}
            ' The buttons and codes are matched by index. Each click sends its code for account
            ' 9876.
            Dim buttons = {f.btnFalhaComunicacao, f.btnRetornoComunicacao, f.btnFaltaLinha, f.btnRetornoLinha}
            For i As Integer = 0 To 3
                Dim button = buttons(i)
                OnUi(Sub() button.PerformClick())
                StringAssert.Contains(" 9876 18 " & codes(i) & " 00 C000 ", ReceiverGets())
            Next
        End Using
    End Sub

    <Test>
    Public Sub MessageListIsLimitedAndCleared()
        Using server As Peer = Peer.Listen()
            ' The limit is set before activation. Twelve messages then leave only the ten newest,
            ' with the newest at index 0.
            OnUi(Sub() f.MaxMsg.Value = 10)
            Activate(0, 0, server.Port)
            Assert.IsTrue(server.Accept())
            For i As Integer = 1 To 12
                server.Send("m" & i)
                ' Waiting for each message at the receiver keeps the server's sends in step with
                ' the gateway.
                ReceiverGets()
            Next
            Assert.AreEqual(10, Items(f.lstMsg).Length)
            StringAssert.EndsWith("<m12>", Items(f.lstMsg)(0))
            OnUi(Sub() f.btnClear.PerformClick())
            Assert.IsEmpty(Items(f.lstMsg))
        End Using
    End Sub

    <Test>
    Public Sub LogsGetTheSessionAndMessagesAndOldOnesGo()
        Dim dir As String = IO.Path.Combine(Gateway.Folder, DFT_LOG_DIR)
        ' Log files are named after the configuration, here "Log", and the date. A 20-day-old file
        ' must go and a 2-day-old one must stay.
        Dim old As String = IO.Path.Combine(dir, "LOG_Log-" & Format(Now.AddDays(-20), "dd-MMM-yyyy") & ".txt")
        Dim recent As String = IO.Path.Combine(dir, "LOG_Log-" & Format(Now.AddDays(-2), "dd-MMM-yyyy") & ".txt")
        OnUi(Sub() f.cboConfigs.Text = "Log")
        Dim port As Integer = ProtocolServer("180")
        IO.File.WriteAllText(old, "")
        IO.File.WriteAllText(recent, "")
        ' mSalvaData is set to yesterday before the message arrives. After the message the old
        ' file is gone.
        mSalvaData = Now.Date.AddDays(-1)
        Using device As Peer = Peer.Connect(port)
            device.Send(ALARME)
            Assert.AreEqual(ACK, device.Receive())
        End Using
        Dim log As String = IO.File.ReadAllText(IO.Path.Combine(dir, "LOG_Log-" & Format(Now, "dd-MMM-yyyy") & ".txt"))
        StringAssert.Contains("PORTA SERIAL: COM1", log)
        ' The log records the serial port of the session and each message with its sender's IP.
        StringAssert.Contains("IP: 127.0.0.1 - 1234181130010015", log)
        Assert.IsFalse(IO.File.Exists(old))
        Assert.IsTrue(IO.File.Exists(recent))
    End Sub
End Class

''' <summary>
''' The rules the protocol jobs rest on: how device messages are split and read, the Contact ID
''' lines made of them, the fixed account, and the line state the heartbeats carry.
''' </summary>
<TestFixture, Order(3)>
Public Class RulesTests
    Inherits GatewayTests

    <Test>
    Public Sub DeMuxReadsEachFieldAndKnowsHeartbeats()
        ' Device messages are sixteen characters, split as four for ID, two for type, one for
        ' qualifier, three for code, two for group, three for zone and one for checksum:
        ' 4321|18|3|401|02|003|7.
        Dim alarm As strcMsgProtocolada = DeMuxMsg("4321183401020037")
        Assert.AreEqual({"4321", "18", "3", "401", "02", "003", "7"}, {alarm.ID, alarm.MessageType, alarm.EventQualifier, alarm.EventCode, alarm.GroupNumber, alarm.ZoneUser, alarm.CheckSum})
        Assert.IsFalse(alarm.IsAlive)
        Assert.IsTrue(DeMuxMsg("4321009AAAAAAAAB").IsAlive)
    End Sub

    <Test>
    Public Sub SplitsASegmentIntoContactIdLines()
        ' ProtocolServer turns on every message option and activates mode 1 with a 180 timeout, so
        ' the device connects as a client.
        Using device As Peer = Peer.Connect(ProtocolServer("180"))
            device.Send(VIVO_LINHA_OK)
            device.Receive()
            ' The first heartbeat makes the device known and its return message goes to the
            ' receiver; reading it here keeps it out of the later assertion.
            ReceiverGets()
            ' Two complete messages, the first ended by CR LF, then a fragment with no CR: only
            ' the complete two are acknowledged and forwarded.
            device.Send("1234183401010025" & vbCr & vbLf & "1234181130010015" & vbCr & "123418113001")
            Assert.AreEqual(ACK & ACK, device.Receive())
            ' Qualifier 3 becomes R and 1 becomes E; zone 002 is written U002 and 001 C001.
            Assert.AreEqual(vbLf & "25 1234 18 R401 01 U002 " & vbCr & vbLf & "25 1234 18 E130 01 C001 " & vbCr, ReceiverGets())
        End Using
    End Sub

    <Test>
    Public Sub AFixedAccountStandsForTheDevice()
        Dim saved As strcMsgFormato = mFormatoMensagemRetorno
        ' Prepare rebuilds the formats before each test, and Finally restores this one too.
        mFormatoMensagemRetorno.ACCT = "55551"
        Try
            Using device As Peer = Peer.Connect(ProtocolServer("180"))
                device.Send(VIVO_LINHA_OK)
                device.Receive()
                ' The return line and the list entry carry 5555, not the device's own 1234.
                Assert.AreEqual(vbLf & "25 5555 18 R354 00 C000 " & vbCr, ReceiverGets())
                WaitFor(Function() Items(f.lstConexoes)(0).StartsWith("ID:5555"))
            End Using
        Finally
            mFormatoMensagemRetorno = saved
        End Try
    End Sub

    <Test>
    Public Sub ALineFaultIsToldOnceAndItsReturnOnce()
        Using device As Peer = Peer.Connect(ProtocolServer("180"))
            ' Only a change of line state is forwarded, so the repeats add nothing to the three
            ' expected lines.
            For Each heartbeat As String In {VIVO_SEM_LINHA, VIVO_SEM_LINHA, VIVO_LINHA_OK, VIVO_LINHA_OK}
                device.Send(heartbeat)
                device.Receive()
            Next
            Assert.AreEqual(vbLf & "25 1234 18 R354 00 C000 " & vbCr & vbLf & "25 1234 18 E351 00 C000 " & vbCr & vbLf & "25 1234 18 R351 00 C000 " & vbCr, ReceiverGets())
        End Using
    End Sub

    <Test>
    Public Sub ADeviceThatConnectsAgainIsListedOnce()
        Dim port As Integer = ProtocolServer("180")
        Using before As Peer = Peer.Connect(port), again As Peer = Peer.Connect(port)
            before.Send(VIVO_LINHA_OK)
            before.Receive()
            Dim beforeKey As Long = OnUi(Function() CType(f.lstConexoes.Items.Cast(Of Object)().First(Function(i) i.ToString().StartsWith("ID:1234")), strcItemConexoes).Key)
            Captions.Clear()
            ' The old connection's alarm is still on its way when the new one takes its entry.
            OnUi(Sub()
                     again.Send(VIVO_LINHA_OK)
                     Thread.Sleep(300)
                     before.Send(ALARME)
                     Thread.Sleep(300)
                 End Sub)
            again.Receive()
            WaitFor(Function() Not Items(f.lstConexoes).Any(Function(i) i.StartsWith("ID:0000")))
            StringAssert.Contains("25 1234 18 E130 01 C001", ReceiverGets())
            Assert.IsFalse(OnUi(Function() mListaVivos.ContainsKey(beforeKey)))
            ' Taking the mutex proves no handler left it held.
            Assert.IsTrue(LockListaConectados.WaitOne(1000))
            LockListaConectados.ReleaseMutex()
            Assert.AreEqual(1, Items(f.lstConexoes).Count(Function(i) i.StartsWith("ID:1234")))
            ' The gateway closes the connection whose entry was taken, and shows no error box.
            Assert.IsNull(before.Receive())
            Assert.IsEmpty(Captions)
        End Using
    End Sub
End Class

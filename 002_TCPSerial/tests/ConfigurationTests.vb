''' <summary>
''' The jobs of the gateway's screen: its start, saved configurations, message formats and
''' field checks.
''' </summary>
<TestFixture, Order(1)>
Public Class ConfigurationTests

    ''' <summary>
    ''' Order(1) runs this test first, while the form still shows the state it started with.
    ''' </summary>
    <Test, Order(1)>
    Public Sub StartShowsTheMainWindowWithItsTabs()
        Dim f As frmMain = Gateway.Form
        Dim tabs As New List(Of String) From {"Serial", "TCP", "Protocolo", "Enviar", "Força msg"}
        ' In mode 0 the Protocolo tab is removed.
        If OnUi(Function() f.opModo.CheckedIndex) = 0 Then tabs.Remove("Protocolo")
        Assert.AreEqual(tabs, OnUi(Function() f.UltraTabControl1.TabPages.Cast(Of TabPage)().Select(Function(p) p.Text).ToList()))
        Assert.AreEqual("TCP: Parado", f.UltraStatusBar1.Panels("StatusTCP").Text)
        ' Saved configurations are the subkeys of this registry key. A missing key yields an empty
        ' list through ?. and If.
        Dim saved As String() = If(Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\TCPSerial\Configuracoes")?.GetSubKeyNames(), {})
        Assert.AreEqual(saved, OnUi(Function() f.cboConfigs.Items.Cast(Of Infragistics.Win.ValueListItem)().Select(Function(i) i.DisplayText).ToArray()))
    End Sub

    <Test>
    Public Sub SaveLoadAndDeleteAConfiguration()
        Dim f As frmMain = Gateway.Form
        OnUi(Sub()
                 f.cboConfigs.Value = "Teste"
                 f.cboBaud1.Value = 19200
                 f.opModo.CheckedIndex = 1
                 f.txtPortaRemota.Text = "12345"
                 f.cboProtocolo.SelectedIndex = 2
                 f.upReceiver.Value = 3
             End Sub)
        ' Saving first asks for confirmation under "Modificar Configuração".
        Assert.AreEqual({"Modificar Configuração"}, MessagesDuring(Sub() f.btnSalvar.PerformClick()))

        OnUi(Sub()
                 f.cboBaud1.Value = 9600
                 f.opModo.CheckedIndex = 0
                 f.txtPortaRemota.Text = "1"
                 f.cboProtocolo.SelectedIndex = 0
                 ' Clearing the selection first makes the next assignment of "Teste" a change, so
                 ' the saved values load back over the edits above.
                 f.cboConfigs.SelectedIndex = -1
                 f.cboConfigs.Value = "Teste"
             End Sub)
        Assert.AreEqual(19200, OnUi(Function() f.cboBaud1.Value))
        Assert.AreEqual(1, OnUi(Function() f.opModo.CheckedIndex))
        Assert.AreEqual("12345", OnUi(Function() f.txtPortaRemota.Text))
        Assert.AreEqual(2, OnUi(Function() f.cboProtocolo.SelectedIndex))
        Assert.AreEqual("3", OnUi(Function() f.upReceiver.Text))

        ' A failure timeout that is not a number stops the save before anything is written.
        OnUi(Sub()
                 f.cboBaud1.Value = 38400
                 f.txtTimeOutFalha.Text = ""
             End Sub)
        ' An empty timeout stops the save after the confirmation with a "TCPSerial" box. The
        ' registry keeps 19200, not 38400.
        Assert.AreEqual({"Modificar Configuração", "TCPSerial"}, MessagesDuring(Sub() f.btnSalvar.PerformClick()))
        Assert.AreEqual(19200, Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\TCPSerial\Configuracoes\Teste").GetValue("Baud"))
        ' The valid timeout is restored so that later saves in other tests are not refused.
        OnUi(Sub() f.txtTimeOutFalha.Text = "180")

        ' Deleting asks under "Atenção" and removes the configuration's registry key.
        Assert.AreEqual({"Atenção"}, MessagesDuring(Sub() f.btnEliminar.PerformClick()))
        Assert.IsNull(Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\TCPSerial\Configuracoes\Teste"))
        ' A name that is not saved is refused with a message, and the program goes on.
        Assert.AreEqual({"Atenção", "TCPSerial"}, MessagesDuring(Sub()
                                                                   f.cboConfigs.Value = "Teste"
                                                                   f.btnEliminar.PerformClick()
                                                               End Sub))
    End Sub

    <Test>
    Public Sub AnEmptyNameIsNotSaved()
        Dim f As frmMain = Gateway.Form
        OnUi(Sub() f.cboConfigs.Value = "")
        ' An empty name gets through the confirmation and is then refused under "Atenção".
        Assert.AreEqual({"Modificar Configuração", "Atenção"}, MessagesDuring(Sub() f.btnSalvar.PerformClick()))
    End Sub

    <Test>
    Public Sub EachFormatButtonEditsItsMessage()
        Dim f As frmMain = Gateway.Form
        ' buttons, labels and codes are matched by index: communication failure and return, then
        ' line missing and line returned.
        Dim buttons = {f.btnMsgFalha, f.btnMsgOk, f.BtnMsgFalta, f.BtnMsgRetorno}
        Dim labels = {f.lblMsgFalha, f.lblMsgOk, f.LblMsgFalta, f.LblMsgRetorno}
        Dim codes = {"E354", "R354", "E351", "R351"}
        OnUi(Sub()
                 f.opModo.CheckedIndex = 1
                 f.UltraTabControl1.SelectedTab = f.UltraTabPageControl3
                 f.cboProtocolo.SelectedIndex = 1
                 f.upReceiver.Value = 2
                 f.upLineCard.Value = 5
                 f.chkMsgFalha.Checked = True
                 f.chkMsgOk.Checked = True
                 f.ChkMsgFaltaLinha.Checked = True
                 f.ChkMsgRetLinha.Checked = True
             End Sub)
        ' The four formats are shared, so they are saved here and restored at the end for the
        ' other tests.
        Dim saved = {mFormatoMensagemFalha, mFormatoMensagemRetorno, mFormatoMensagemFalta, mFormatoMensagemRetLinha}
        For i As Integer = 0 To 3
            Dim button = buttons(i)
            Dim fixedShown As Boolean
            ' OnDialog runs when the gateway shows frmMsg. It lets the test fill the dialog and
            ' press OK.
            Gateway.OnDialog = Sub(d As Form)
                                   Dim dialog As frmMsg = CType(d, frmMsg)
                                   fixedShown = dialog.chkACCTFixo.Visible
                                   dialog.txtACCT.Text = "4321"
                                   dialog.chkACCTFixo.Checked = True
                                   dialog.txtEventCode.Text = "602"
                                   dialog.btnOK.PerformClick()
                               End Sub
            OnUi(Sub() button.PerformClick())
            ' ACCT Fixo is visible only for the two communication messages. The label for the line
            ' messages shows "ACCT" in place of the account. For i = 0 the label becomes "25 4321
            ' 18 E602 00 C000 ", keeping the E or R of the code.
            Assert.AreEqual(i < 2, fixedShown)
            Dim account As String = IIf(i < 2, "4321", "ACCT")
            Assert.AreEqual("25 " & account & " 18 " & codes(i).Substring(0, 1) & "602 00 C000 ", OnUi(Function() labels(i).Text))

            ' Cancel discards the new event code, so the label keeps 602.
            Gateway.OnDialog = Sub(d As Form)
                                   CType(d, frmMsg).txtEventCode.Text = "999"
                                   CType(d, frmMsg).btnCancelar.PerformClick()
                               End Sub
            OnUi(Sub() button.PerformClick())
            StringAssert.Contains("602", OnUi(Function() labels(i).Text))
        Next
        Gateway.OnDialog = Nothing
        mFormatoMensagemFalha = saved(0)
        mFormatoMensagemRetorno = saved(1)
        mFormatoMensagemFalta = saved(2)
        mFormatoMensagemRetLinha = saved(3)
    End Sub

    <Test>
    Public Sub FieldChecksRefuseBadValues()
        Dim f As frmMain = Gateway.Form
        ' ValidateChildren runs each field's Validating check. check returns the captions of the
        ' boxes it shows.
        Dim check = Function(change As Action) MessagesDuring(Sub()
                                                                   change()
                                                                   f.ValidateChildren()
                                                               End Sub)
        ' The failure timeout must be a number from 45 to 1000. 44, 1001 and empty each raise one
        ' "Aviso".
        Assert.AreEqual({"Aviso"}, check(Sub() f.txtTimeOutFalha.Text = "44"))
        Assert.AreEqual({"Aviso"}, check(Sub() f.txtTimeOutFalha.Text = "1001"))
        Assert.AreEqual({"Aviso"}, check(Sub() f.txtTimeOutFalha.Text = ""))
        Assert.AreEqual({"Aviso"}, check(Sub()
                                             ' 45 passes, so the only box comes from port 0.
                                             f.txtTimeOutFalha.Text = "45"
                                             f.txtPortaRemota.Text = "0"
                                         End Sub))
        Assert.AreEqual({"Aviso"}, check(Sub()
                                             f.txtPortaRemota.Text = "1000"
                                             f.upReceiver.Value = 4
                                             ' "x" in upReceiver is refused and its value stays 4.
                                             f.upReceiver.Text = "x"
                                         End Sub))
        Assert.AreEqual(4, OnUi(Function() f.upReceiver.Value))
        Assert.AreEqual({"Aviso"}, check(Sub() f.upLineCard.Text = "x"))
        ' No box at all means every field now passes, with 1000 accepted as the top of the range.
        Assert.IsEmpty(check(Sub() f.txtTimeOutFalha.Text = "1000"))
    End Sub

    <Test>
    Public Sub ProtocolAndModeChooseTheControlsShown()
        Dim f As frmMain = Gateway.Form
        OnUi(Sub()
                 f.opModo.CheckedIndex = 1
                 ' Transparente disables the protocol controls, and protocol index 2 enables them.
                 f.cboProtocolo.Value = "Transparente"
             End Sub)
        Assert.IsFalse(OnUi(Function() f.chkAck.Enabled Or f.upReceiver.Enabled Or f.btnMsgFalha.Enabled Or f.chkAlive.Enabled))
        OnUi(Sub() f.cboProtocolo.SelectedIndex = 2)
        Assert.IsTrue(OnUi(Function() f.chkAck.Enabled And f.upReceiver.Enabled And f.txtTimeOutFalha.Enabled And f.chkAlive.Enabled))
        Assert.IsTrue(OnUi(Function() f.UltraTabControl1.TabPages.Contains(f.UltraTabPageControl3) And f.lstDesconectados.Visible))
        ' Mode 0 removes the protocol tab and hides lstDesconectados, which mode 1 shows.
        OnUi(Sub() f.opModo.CheckedIndex = 0)
        Assert.IsFalse(OnUi(Function() f.UltraTabControl1.TabPages.Contains(f.UltraTabPageControl3) Or f.lstDesconectados.Visible))
    End Sub
End Class

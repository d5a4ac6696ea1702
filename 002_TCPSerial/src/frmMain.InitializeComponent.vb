Option Strict Off
Option Explicit On
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data.OleDb

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Código gerado pelo Windows Form Designer "
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Dim appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab5 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraStatusPanel1 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Dim UltraStatusPanel2 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Dim UltraStatusPanel3 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Dim UltraStatusPanel4 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Dim UltraStatusPanel5 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Dim UltraStatusPanel6 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Dim UltraStatusPanel7 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem4 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem5 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem6 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem7 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem8 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem9 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem10 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem11 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem12 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem13 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem14 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem15 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem16 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem17 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem18 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem19 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem20 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem21 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem22 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem23 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem24 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem25 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem26 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem27 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem28 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem29 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem30 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem31 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem32 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem33 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem34 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem35 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem36 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtWait = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.cboFlow1 = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.cboStop1 = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.Label4 = New System.Windows.Forms.Label
        Me.cboData1 = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.Label3 = New System.Windows.Forms.Label
        Me.cboParity1 = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.Label2 = New System.Windows.Forms.Label
        Me.cboBaud1 = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblPortaSerial1 = New System.Windows.Forms.Label
        Me.cboPorta1 = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtPortaRemota = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.chkLocalHost = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtIpRemoto = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.Label7 = New System.Windows.Forms.Label
        Me.optVias = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.opModo = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.UltraTabPageControl3 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.ChkMsgRetLinha = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.ChkMsgFaltaLinha = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.BtnMsgRetorno = New Infragistics.Win.Misc.UltraButton
        Me.LblMsgRetorno = New System.Windows.Forms.Label
        Me.BtnMsgFalta = New Infragistics.Win.Misc.UltraButton
        Me.LblMsgFalta = New System.Windows.Forms.Label
        Me.chkMsgOk = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkMsgFalha = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.btnMsgOk = New Infragistics.Win.Misc.UltraButton
        Me.lblMsgOk = New System.Windows.Forms.Label
        Me.btnMsgFalha = New Infragistics.Win.Misc.UltraButton
        Me.lblMsgFalha = New System.Windows.Forms.Label
        Me.upLineCard = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.upReceiver = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.Label14 = New System.Windows.Forms.Label
        Me.txtTimeOutFalha = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.cboProtocolo = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.chkAck = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.UltraTabPageControl4 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.Label15 = New System.Windows.Forms.Label
        Me.chkBroadcast = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.txtSend = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.btnSend = New Infragistics.Win.Misc.UltraButton
        Me.UltraTabPageControl5 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.btnRetornoLinha = New Infragistics.Win.Misc.UltraButton
        Me.btnFaltaLinha = New Infragistics.Win.Misc.UltraButton
        Me.Label17 = New System.Windows.Forms.Label
        Me.txtID = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.btnRetornoComunicacao = New Infragistics.Win.Misc.UltraButton
        Me.btnFalhaComunicacao = New Infragistics.Win.Misc.UltraButton
        Me.lstConexoes = New System.Windows.Forms.ListBox
        Me.lstDesconectados = New System.Windows.Forms.ListBox
        Me.UltraTabControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.lstMsg = New System.Windows.Forms.ListBox
        Me.btnAtivar = New Infragistics.Win.Misc.UltraButton
        Me.cboConfigs = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnEliminar = New Infragistics.Win.Misc.UltraButton
        Me.btnSalvar = New Infragistics.Win.Misc.UltraButton
        Me.UltraStatusBar1 = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar
        Me.btnClear = New Infragistics.Win.Misc.UltraButton
        Me.Label6 = New System.Windows.Forms.Label
        Me.MaxMsg = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.Label16 = New System.Windows.Forms.Label
        Me.lblConectados = New System.Windows.Forms.Label
        Me.lblDesconectados = New System.Windows.Forms.Label
        Me.lblQtdConectados = New System.Windows.Forms.Label
        Me.lblQtdDesconectados = New System.Windows.Forms.Label
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.chkAlive = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.UltraTabPageControl1.SuspendLayout()
        CType(Me.txtWait, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboFlow1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboStop1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboData1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboParity1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboBaud1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboPorta1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.txtPortaRemota, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIpRemoto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.optVias, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.opModo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl3.SuspendLayout()
        CType(Me.upLineCard, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.upReceiver, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTimeOutFalha, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboProtocolo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl4.SuspendLayout()
        CType(Me.txtSend, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl5.SuspendLayout()
        CType(Me.txtID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabControl1.SuspendLayout()
        CType(Me.cboConfigs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.MaxMsg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Controls.Add(Me.Label9)
        Me.UltraTabPageControl1.Controls.Add(Me.txtWait)
        Me.UltraTabPageControl1.Controls.Add(Me.Label8)
        Me.UltraTabPageControl1.Controls.Add(Me.Label5)
        Me.UltraTabPageControl1.Controls.Add(Me.cboFlow1)
        Me.UltraTabPageControl1.Controls.Add(Me.cboStop1)
        Me.UltraTabPageControl1.Controls.Add(Me.Label4)
        Me.UltraTabPageControl1.Controls.Add(Me.cboData1)
        Me.UltraTabPageControl1.Controls.Add(Me.Label3)
        Me.UltraTabPageControl1.Controls.Add(Me.cboParity1)
        Me.UltraTabPageControl1.Controls.Add(Me.Label2)
        Me.UltraTabPageControl1.Controls.Add(Me.cboBaud1)
        Me.UltraTabPageControl1.Controls.Add(Me.Label1)
        Me.UltraTabPageControl1.Controls.Add(Me.lblPortaSerial1)
        Me.UltraTabPageControl1.Controls.Add(Me.cboPorta1)
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(356, 166)
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(208, 128)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(22, 16)
        Me.Label9.TabIndex = 21
        Me.Label9.Text = "ms."
        '
        'txtWait
        '
        appearance2.TextHAlign = Infragistics.Win.HAlign.Center
        Me.txtWait.Appearance = appearance2
        Me.txtWait.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.txtWait.Location = New System.Drawing.Point(152, 126)
        Me.txtWait.Name = "txtWait"
        Me.txtWait.Size = New System.Drawing.Size(48, 21)
        Me.txtWait.TabIndex = 19
        Me.txtWait.Text = "0"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(16, 128)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(143, 16)
        Me.Label8.TabIndex = 20
        Me.Label8.Text = "Esperar antes de transmitir:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(176, 82)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(71, 16)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Flow Control:"
        '
        'cboFlow1
        '
        Me.cboFlow1.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.cboFlow1.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        ValueListItem1.DataValue = "None"
        ValueListItem1.DisplayText = "None"
        ValueListItem7.DataValue = "Xon/Xoff"
        ValueListItem7.DisplayText = "Xon/Xoff"
        ValueListItem17.DataValue = "RTS/CTS"
        ValueListItem17.DisplayText = "RTS/CTS"
        Me.cboFlow1.Items.Add(ValueListItem1)
        Me.cboFlow1.Items.Add(ValueListItem7)
        Me.cboFlow1.Items.Add(ValueListItem17)
        Me.cboFlow1.Location = New System.Drawing.Point(248, 80)
        Me.cboFlow1.Name = "cboFlow1"
        Me.cboFlow1.Size = New System.Drawing.Size(80, 21)
        Me.cboFlow1.TabIndex = 11
        '
        'cboStop1
        '
        Me.cboStop1.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.cboStop1.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        ValueListItem2.DataValue = "1"
        ValueListItem2.DisplayText = "1"
        ValueListItem8.DataValue = "1.5"
        ValueListItem8.DisplayText = "1.5"
        ValueListItem18.DataValue = "2"
        ValueListItem18.DisplayText = "2"
        Me.cboStop1.Items.Add(ValueListItem2)
        Me.cboStop1.Items.Add(ValueListItem8)
        Me.cboStop1.Items.Add(ValueListItem18)
        Me.cboStop1.Location = New System.Drawing.Point(248, 48)
        Me.cboStop1.Name = "cboStop1"
        Me.cboStop1.Size = New System.Drawing.Size(80, 21)
        Me.cboStop1.TabIndex = 10
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(192, 50)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 16)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Stop Bits:"
        '
        'cboData1
        '
        Me.cboData1.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.cboData1.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        ValueListItem13.DataValue = 5
        ValueListItem13.DisplayText = "5"
        ValueListItem14.DataValue = 6
        ValueListItem14.DisplayText = "6"
        ValueListItem15.DataValue = 7
        ValueListItem15.DisplayText = "7"
        ValueListItem16.DataValue = 8
        ValueListItem16.DisplayText = "8"
        Me.cboData1.Items.Add(ValueListItem13)
        Me.cboData1.Items.Add(ValueListItem14)
        Me.cboData1.Items.Add(ValueListItem15)
        Me.cboData1.Items.Add(ValueListItem16)
        Me.cboData1.Location = New System.Drawing.Point(248, 16)
        Me.cboData1.Name = "cboData1"
        Me.cboData1.Size = New System.Drawing.Size(80, 21)
        Me.cboData1.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(192, 18)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 16)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Data Bits:"
        '
        'cboParity1
        '
        Me.cboParity1.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.cboParity1.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        ValueListItem3.DataValue = "None"
        ValueListItem3.DisplayText = "None"
        ValueListItem9.DataValue = "Even"
        ValueListItem9.DisplayText = "Even"
        ValueListItem19.DataValue = "Odd"
        ValueListItem19.DisplayText = "Odd"
        ValueListItem23.DataValue = "Mark"
        ValueListItem23.DisplayText = "Mark"
        ValueListItem33.DataValue = "Space"
        ValueListItem33.DisplayText = "Space"
        Me.cboParity1.Items.Add(ValueListItem3)
        Me.cboParity1.Items.Add(ValueListItem9)
        Me.cboParity1.Items.Add(ValueListItem19)
        Me.cboParity1.Items.Add(ValueListItem23)
        Me.cboParity1.Items.Add(ValueListItem33)
        Me.cboParity1.Location = New System.Drawing.Point(80, 80)
        Me.cboParity1.Name = "cboParity1"
        Me.cboParity1.Size = New System.Drawing.Size(80, 21)
        Me.cboParity1.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(40, 82)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Parity:"
        '
        'cboBaud1
        '
        Me.cboBaud1.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.cboBaud1.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        ValueListItem4.DataValue = 110
        ValueListItem4.DisplayText = "110"
        ValueListItem6.DataValue = 300
        ValueListItem6.DisplayText = "300"
        ValueListItem10.DataValue = 600
        ValueListItem10.DisplayText = "600"
        ValueListItem11.DataValue = 1200
        ValueListItem11.DisplayText = "1200"
        ValueListItem12.DataValue = 2400
        ValueListItem12.DisplayText = "2400"
        ValueListItem20.DataValue = 4800
        ValueListItem20.DisplayText = "4800"
        ValueListItem21.DataValue = 9600
        ValueListItem21.DisplayText = "9600"
        ValueListItem22.DataValue = 14400
        ValueListItem22.DisplayText = "14400"
        ValueListItem24.DataValue = 19200
        ValueListItem24.DisplayText = "19200"
        ValueListItem25.DataValue = 28800
        ValueListItem25.DisplayText = "28800"
        ValueListItem26.DataValue = 38400
        ValueListItem26.DisplayText = "38400"
        ValueListItem27.DataValue = 57600
        ValueListItem27.DisplayText = "57600"
        ValueListItem28.DataValue = 115200
        ValueListItem28.DisplayText = "115200"
        Me.cboBaud1.Items.Add(ValueListItem4)
        Me.cboBaud1.Items.Add(ValueListItem6)
        Me.cboBaud1.Items.Add(ValueListItem10)
        Me.cboBaud1.Items.Add(ValueListItem11)
        Me.cboBaud1.Items.Add(ValueListItem12)
        Me.cboBaud1.Items.Add(ValueListItem20)
        Me.cboBaud1.Items.Add(ValueListItem21)
        Me.cboBaud1.Items.Add(ValueListItem22)
        Me.cboBaud1.Items.Add(ValueListItem24)
        Me.cboBaud1.Items.Add(ValueListItem25)
        Me.cboBaud1.Items.Add(ValueListItem26)
        Me.cboBaud1.Items.Add(ValueListItem27)
        Me.cboBaud1.Items.Add(ValueListItem28)
        Me.cboBaud1.Location = New System.Drawing.Point(80, 48)
        Me.cboBaud1.Name = "cboBaud1"
        Me.cboBaud1.Size = New System.Drawing.Size(80, 21)
        Me.cboBaud1.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(16, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 16)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Baud Rate:"
        '
        'lblPortaSerial1
        '
        Me.lblPortaSerial1.AutoSize = True
        Me.lblPortaSerial1.BackColor = System.Drawing.Color.Transparent
        Me.lblPortaSerial1.Location = New System.Drawing.Point(40, 18)
        Me.lblPortaSerial1.Name = "lblPortaSerial1"
        Me.lblPortaSerial1.Size = New System.Drawing.Size(34, 16)
        Me.lblPortaSerial1.TabIndex = 2
        Me.lblPortaSerial1.Text = "Porta:"
        '
        'cboPorta1
        '
        Me.cboPorta1.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.cboPorta1.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.cboPorta1.Location = New System.Drawing.Point(80, 16)
        Me.cboPorta1.MaxLength = 6
        Me.cboPorta1.Name = "cboPorta1"
        Me.cboPorta1.Size = New System.Drawing.Size(80, 21)
        Me.cboPorta1.TabIndex = 1
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Controls.Add(Me.GroupBox2)
        Me.UltraTabPageControl2.Controls.Add(Me.optVias)
        Me.UltraTabPageControl2.Controls.Add(Me.opModo)
        Me.UltraTabPageControl2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        Me.UltraTabPageControl2.Size = New System.Drawing.Size(356, 166)
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtPortaRemota)
        Me.GroupBox2.Controls.Add(Me.chkLocalHost)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.txtIpRemoto)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Location = New System.Drawing.Point(168, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(176, 80)
        Me.GroupBox2.TabIndex = 21
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Conexão"
        '
        'txtPortaRemota
        '
        appearance7.TextHAlign = Infragistics.Win.HAlign.Center
        Me.txtPortaRemota.Appearance = appearance7
        Me.txtPortaRemota.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.txtPortaRemota.Location = New System.Drawing.Point(48, 48)
        Me.txtPortaRemota.MaxLength = 5
        Me.txtPortaRemota.Name = "txtPortaRemota"
        Me.txtPortaRemota.Size = New System.Drawing.Size(64, 21)
        Me.txtPortaRemota.TabIndex = 20
        Me.txtPortaRemota.Text = "11000"
        '
        'chkLocalHost
        '
        Me.chkLocalHost.Location = New System.Drawing.Point(120, 48)
        Me.chkLocalHost.Name = "chkLocalHost"
        Me.chkLocalHost.Size = New System.Drawing.Size(48, 20)
        Me.chkLocalHost.TabIndex = 21
        Me.chkLocalHost.Text = "Local"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(24, 18)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(18, 16)
        Me.Label10.TabIndex = 20
        Me.Label10.Text = "IP:"
        '
        'txtIpRemoto
        '
        appearance9.TextHAlign = Infragistics.Win.HAlign.Center
        Me.txtIpRemoto.Appearance = appearance9
        Me.txtIpRemoto.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.txtIpRemoto.Location = New System.Drawing.Point(48, 16)
        Me.txtIpRemoto.MaxLength = 15
        Me.txtIpRemoto.Name = "txtIpRemoto"
        Me.txtIpRemoto.Size = New System.Drawing.Size(104, 21)
        Me.txtIpRemoto.TabIndex = 17
        Me.txtIpRemoto.Text = "127.0.0.1"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(8, 50)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(34, 16)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "Porta:"
        '
        'optVias
        '
        Me.optVias.CheckedIndex = 0
        Me.optVias.FlatMode = True
        Me.optVias.ItemAppearance = appearance8
        Me.optVias.ItemOrigin = New System.Drawing.Point(6, 4)
        ValueListItem29.DataValue = "2Vias"
        ValueListItem29.DisplayText = "Duas Vias"
        ValueListItem30.DataValue = "NoSerial"
        ValueListItem30.DisplayText = "Desabilitar Saida Serial"
        ValueListItem31.DataValue = "NoTCP"
        ValueListItem31.DisplayText = "Desabilitar Saida TCP"
        Me.optVias.Items.Add(ValueListItem29)
        Me.optVias.Items.Add(ValueListItem30)
        Me.optVias.Items.Add(ValueListItem31)
        Me.optVias.ItemSpacingHorizontal = 8
        Me.optVias.ItemSpacingVertical = 8
        Me.optVias.Location = New System.Drawing.Point(8, 80)
        Me.optVias.Name = "optVias"
        Me.optVias.Size = New System.Drawing.Size(152, 80)
        Me.optVias.TabIndex = 1
        Me.optVias.Text = "Duas Vias"
        Me.optVias.TextIndentation = 2
        '
        'opModo
        '
        Me.opModo.CheckedIndex = 0
        Me.opModo.FlatMode = True
        Me.opModo.ItemAppearance = appearance6
        Me.opModo.ItemOrigin = New System.Drawing.Point(6, 4)
        ValueListItem32.DataValue = "Client"
        ValueListItem32.DisplayText = "Atuar como Cliente"
        ValueListItem34.DataValue = "Server"
        ValueListItem34.DisplayText = "Atuar como Servidor"
        Me.opModo.Items.Add(ValueListItem32)
        Me.opModo.Items.Add(ValueListItem34)
        Me.opModo.ItemSpacingHorizontal = 8
        Me.opModo.ItemSpacingVertical = 8
        Me.opModo.Location = New System.Drawing.Point(8, 16)
        Me.opModo.Name = "opModo"
        Me.opModo.Size = New System.Drawing.Size(152, 56)
        Me.opModo.TabIndex = 0
        Me.opModo.Text = "Atuar como Cliente"
        Me.opModo.TextIndentation = 2
        '
        'UltraTabPageControl3
        '
        Me.UltraTabPageControl3.Controls.Add(Me.ChkMsgRetLinha)
        Me.UltraTabPageControl3.Controls.Add(Me.ChkMsgFaltaLinha)
        Me.UltraTabPageControl3.Controls.Add(Me.BtnMsgRetorno)
        Me.UltraTabPageControl3.Controls.Add(Me.LblMsgRetorno)
        Me.UltraTabPageControl3.Controls.Add(Me.BtnMsgFalta)
        Me.UltraTabPageControl3.Controls.Add(Me.LblMsgFalta)
        Me.UltraTabPageControl3.Controls.Add(Me.chkMsgOk)
        Me.UltraTabPageControl3.Controls.Add(Me.chkMsgFalha)
        Me.UltraTabPageControl3.Controls.Add(Me.btnMsgOk)
        Me.UltraTabPageControl3.Controls.Add(Me.lblMsgOk)
        Me.UltraTabPageControl3.Controls.Add(Me.btnMsgFalha)
        Me.UltraTabPageControl3.Controls.Add(Me.lblMsgFalha)
        Me.UltraTabPageControl3.Controls.Add(Me.upLineCard)
        Me.UltraTabPageControl3.Controls.Add(Me.upReceiver)
        Me.UltraTabPageControl3.Controls.Add(Me.Label14)
        Me.UltraTabPageControl3.Controls.Add(Me.txtTimeOutFalha)
        Me.UltraTabPageControl3.Controls.Add(Me.Label13)
        Me.UltraTabPageControl3.Controls.Add(Me.Label12)
        Me.UltraTabPageControl3.Controls.Add(Me.Label11)
        Me.UltraTabPageControl3.Controls.Add(Me.cboProtocolo)
        Me.UltraTabPageControl3.Controls.Add(Me.chkAck)
        Me.UltraTabPageControl3.Location = New System.Drawing.Point(2, 24)
        Me.UltraTabPageControl3.Name = "UltraTabPageControl3"
        Me.UltraTabPageControl3.Size = New System.Drawing.Size(356, 166)
        '
        'ChkMsgRetLinha
        '
        Me.ChkMsgRetLinha.Location = New System.Drawing.Point(96, 72)
        Me.ChkMsgRetLinha.Name = "ChkMsgRetLinha"
        Me.ChkMsgRetLinha.Size = New System.Drawing.Size(72, 24)
        Me.ChkMsgRetLinha.TabIndex = 49
        Me.ChkMsgRetLinha.Text = "Msg Ret. Linha"
        '
        'ChkMsgFaltaLinha
        '
        Me.ChkMsgFaltaLinha.Location = New System.Drawing.Point(96, 40)
        Me.ChkMsgFaltaLinha.Name = "ChkMsgFaltaLinha"
        Me.ChkMsgFaltaLinha.Size = New System.Drawing.Size(72, 24)
        Me.ChkMsgFaltaLinha.TabIndex = 48
        Me.ChkMsgFaltaLinha.Text = "Msg Falta Linha"
        '
        'BtnMsgRetorno
        '
        Me.BtnMsgRetorno.Enabled = False
        Me.BtnMsgRetorno.Location = New System.Drawing.Point(328, 72)
        Me.BtnMsgRetorno.Name = "BtnMsgRetorno"
        Me.BtnMsgRetorno.Size = New System.Drawing.Size(24, 24)
        Me.BtnMsgRetorno.TabIndex = 47
        Me.BtnMsgRetorno.Text = "..."
        '
        'LblMsgRetorno
        '
        Me.LblMsgRetorno.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblMsgRetorno.Enabled = False
        Me.LblMsgRetorno.Location = New System.Drawing.Point(176, 72)
        Me.LblMsgRetorno.Name = "LblMsgRetorno"
        Me.LblMsgRetorno.Size = New System.Drawing.Size(144, 24)
        Me.LblMsgRetorno.TabIndex = 46
        Me.LblMsgRetorno.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BtnMsgFalta
        '
        Me.BtnMsgFalta.Enabled = False
        Me.BtnMsgFalta.HotTracking = True
        Me.BtnMsgFalta.Location = New System.Drawing.Point(328, 40)
        Me.BtnMsgFalta.Name = "BtnMsgFalta"
        Me.BtnMsgFalta.Size = New System.Drawing.Size(24, 24)
        Me.BtnMsgFalta.TabIndex = 45
        Me.BtnMsgFalta.Text = "..."
        '
        'LblMsgFalta
        '
        Me.LblMsgFalta.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblMsgFalta.Enabled = False
        Me.LblMsgFalta.Location = New System.Drawing.Point(176, 40)
        Me.LblMsgFalta.Name = "LblMsgFalta"
        Me.LblMsgFalta.Size = New System.Drawing.Size(144, 24)
        Me.LblMsgFalta.TabIndex = 44
        Me.LblMsgFalta.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkMsgOk
        '
        Me.chkMsgOk.Location = New System.Drawing.Point(96, 136)
        Me.chkMsgOk.Name = "chkMsgOk"
        Me.chkMsgOk.Size = New System.Drawing.Size(72, 24)
        Me.chkMsgOk.TabIndex = 43
        Me.chkMsgOk.Text = "Msg Retorno"
        '
        'chkMsgFalha
        '
        Me.chkMsgFalha.Location = New System.Drawing.Point(96, 104)
        Me.chkMsgFalha.Name = "chkMsgFalha"
        Me.chkMsgFalha.Size = New System.Drawing.Size(72, 24)
        Me.chkMsgFalha.TabIndex = 42
        Me.chkMsgFalha.Text = "Msg Falha"
        '
        'btnMsgOk
        '
        Me.btnMsgOk.Enabled = False
        Me.btnMsgOk.Location = New System.Drawing.Point(328, 136)
        Me.btnMsgOk.Name = "btnMsgOk"
        Me.btnMsgOk.Size = New System.Drawing.Size(24, 24)
        Me.btnMsgOk.TabIndex = 41
        Me.btnMsgOk.Text = "..."
        '
        'lblMsgOk
        '
        Me.lblMsgOk.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMsgOk.Enabled = False
        Me.lblMsgOk.Location = New System.Drawing.Point(176, 136)
        Me.lblMsgOk.Name = "lblMsgOk"
        Me.lblMsgOk.Size = New System.Drawing.Size(144, 24)
        Me.lblMsgOk.TabIndex = 40
        Me.lblMsgOk.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnMsgFalha
        '
        Me.btnMsgFalha.Enabled = False
        Me.btnMsgFalha.HotTracking = True
        Me.btnMsgFalha.Location = New System.Drawing.Point(328, 104)
        Me.btnMsgFalha.Name = "btnMsgFalha"
        Me.btnMsgFalha.Size = New System.Drawing.Size(24, 24)
        Me.btnMsgFalha.TabIndex = 38
        Me.btnMsgFalha.Text = "..."
        '
        'lblMsgFalha
        '
        Me.lblMsgFalha.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMsgFalha.Enabled = False
        Me.lblMsgFalha.Location = New System.Drawing.Point(176, 104)
        Me.lblMsgFalha.Name = "lblMsgFalha"
        Me.lblMsgFalha.Size = New System.Drawing.Size(144, 24)
        Me.lblMsgFalha.TabIndex = 36
        Me.lblMsgFalha.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'upLineCard
        '
        appearance1.TextHAlign = Infragistics.Win.HAlign.Center
        Me.upLineCard.Appearance = appearance1
        Me.upLineCard.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.upLineCard.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.upLineCard.Location = New System.Drawing.Point(16, 136)
        Me.upLineCard.MaskClipMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
        Me.upLineCard.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiteralsWithPadding
        Me.upLineCard.MaskInput = "n"
        Me.upLineCard.MaxValue = 9
        Me.upLineCard.MinValue = 0
        Me.upLineCard.Name = "upLineCard"
        Me.upLineCard.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.upLineCard.ShowInkButton = Infragistics.Win.ShowInkButton.Never
        Me.upLineCard.Size = New System.Drawing.Size(64, 24)
        Me.upLineCard.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter
        Me.upLineCard.TabIndex = 35
        '
        'upReceiver
        '
        appearance3.TextHAlign = Infragistics.Win.HAlign.Center
        Me.upReceiver.Appearance = appearance3
        Me.upReceiver.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.upReceiver.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.upReceiver.Location = New System.Drawing.Point(16, 88)
        Me.upReceiver.MaskClipMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
        Me.upReceiver.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiteralsWithPadding
        Me.upReceiver.MaskInput = "n"
        Me.upReceiver.MaxValue = 9
        Me.upReceiver.MinValue = 0
        Me.upReceiver.Name = "upReceiver"
        Me.upReceiver.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.upReceiver.ShowInkButton = Infragistics.Win.ShowInkButton.Never
        Me.upReceiver.Size = New System.Drawing.Size(64, 24)
        Me.upReceiver.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter
        Me.upReceiver.TabIndex = 34
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Location = New System.Drawing.Point(328, 16)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(13, 16)
        Me.Label14.TabIndex = 32
        Me.Label14.Text = "s."
        '
        'txtTimeOutFalha
        '
        Me.txtTimeOutFalha.AcceptsReturn = True
        Me.txtTimeOutFalha.AcceptsTab = True
        appearance4.TextHAlign = Infragistics.Win.HAlign.Center
        Me.txtTimeOutFalha.Appearance = appearance4
        Me.txtTimeOutFalha.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.txtTimeOutFalha.Location = New System.Drawing.Point(296, 8)
        Me.txtTimeOutFalha.MaxLength = 4
        Me.txtTimeOutFalha.Name = "txtTimeOutFalha"
        Me.txtTimeOutFalha.Size = New System.Drawing.Size(32, 21)
        Me.txtTimeOutFalha.TabIndex = 31
        Me.txtTimeOutFalha.Text = "180"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Location = New System.Drawing.Point(152, 16)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(152, 16)
        Me.Label13.TabIndex = 30
        Me.Label13.Text = "Timeout Falha Comunicação:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(16, 120)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(66, 16)
        Me.Label12.TabIndex = 28
        Me.Label12.Text = "Line Card #:"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Location = New System.Drawing.Point(16, 72)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(61, 16)
        Me.Label11.TabIndex = 27
        Me.Label11.Text = "Receiver #:"
        '
        'cboProtocolo
        '
        Me.cboProtocolo.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.cboProtocolo.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        ValueListItem5.DataValue = "Transparente"
        ValueListItem5.DisplayText = "Interface Receiver"
        ValueListItem35.DataValue = "Protocolo"
        ValueListItem35.DisplayText = "Receiver Virtual"
        ValueListItem36.DataValue = "Protocolo"
        ValueListItem36.DisplayText = "Interface Painel"
        Me.cboProtocolo.Items.Add(ValueListItem5)
        Me.cboProtocolo.Items.Add(ValueListItem35)
        Me.cboProtocolo.Items.Add(ValueListItem36)
        Me.cboProtocolo.Location = New System.Drawing.Point(8, 8)
        Me.cboProtocolo.Name = "cboProtocolo"
        Me.cboProtocolo.Size = New System.Drawing.Size(136, 21)
        Me.cboProtocolo.TabIndex = 25
        '
        'chkAck
        '
        Me.chkAck.Location = New System.Drawing.Point(8, 32)
        Me.chkAck.Name = "chkAck"
        Me.chkAck.Size = New System.Drawing.Size(80, 20)
        Me.chkAck.TabIndex = 24
        Me.chkAck.Text = "Enviar ACK"
        '
        'UltraTabPageControl4
        '
        Me.UltraTabPageControl4.Controls.Add(Me.Label15)
        Me.UltraTabPageControl4.Controls.Add(Me.chkBroadcast)
        Me.UltraTabPageControl4.Controls.Add(Me.txtSend)
        Me.UltraTabPageControl4.Controls.Add(Me.btnSend)
        Me.UltraTabPageControl4.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl4.Name = "UltraTabPageControl4"
        Me.UltraTabPageControl4.Size = New System.Drawing.Size(356, 166)
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(8, 16)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(219, 16)
        Me.Label15.TabIndex = 14
        Me.Label15.Text = "Digite aqui a mensagem que será enviada:"
        '
        'chkBroadcast
        '
        Me.chkBroadcast.Location = New System.Drawing.Point(184, 72)
        Me.chkBroadcast.Name = "chkBroadcast"
        Me.chkBroadcast.Size = New System.Drawing.Size(80, 20)
        Me.chkBroadcast.TabIndex = 13
        Me.chkBroadcast.Text = "Broadcast"
        '
        'txtSend
        '
        Me.txtSend.Location = New System.Drawing.Point(8, 40)
        Me.txtSend.Name = "txtSend"
        Me.txtSend.Size = New System.Drawing.Size(336, 21)
        Me.txtSend.TabIndex = 12
        '
        'btnSend
        '
        Me.btnSend.Location = New System.Drawing.Point(272, 72)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(72, 24)
        Me.btnSend.TabIndex = 11
        Me.btnSend.Text = "Enviar"
        '
        'UltraTabPageControl5
        '
        Me.UltraTabPageControl5.Controls.Add(Me.btnRetornoLinha)
        Me.UltraTabPageControl5.Controls.Add(Me.btnFaltaLinha)
        Me.UltraTabPageControl5.Controls.Add(Me.Label17)
        Me.UltraTabPageControl5.Controls.Add(Me.txtID)
        Me.UltraTabPageControl5.Controls.Add(Me.btnRetornoComunicacao)
        Me.UltraTabPageControl5.Controls.Add(Me.btnFalhaComunicacao)
        Me.UltraTabPageControl5.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl5.Name = "UltraTabPageControl5"
        Me.UltraTabPageControl5.Size = New System.Drawing.Size(356, 166)
        '
        'btnRetornoLinha
        '
        Me.btnRetornoLinha.Enabled = False
        Me.btnRetornoLinha.Location = New System.Drawing.Point(16, 64)
        Me.btnRetornoLinha.Name = "btnRetornoLinha"
        Me.btnRetornoLinha.Size = New System.Drawing.Size(320, 24)
        Me.btnRetornoLinha.TabIndex = 33
        Me.btnRetornoLinha.Text = "Forçar envio de mensagem de Retorno de Linha Telefônica"
        '
        'btnFaltaLinha
        '
        Me.btnFaltaLinha.Enabled = False
        Me.btnFaltaLinha.Location = New System.Drawing.Point(16, 32)
        Me.btnFaltaLinha.Name = "btnFaltaLinha"
        Me.btnFaltaLinha.Size = New System.Drawing.Size(320, 24)
        Me.btnFaltaLinha.TabIndex = 32
        Me.btnFaltaLinha.Text = "Forçar envio de mensagem de Falta de Linha Telefônica"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.BackColor = System.Drawing.Color.Transparent
        Me.Label17.Location = New System.Drawing.Point(104, 16)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(71, 16)
        Me.Label17.TabIndex = 31
        Me.Label17.Text = "ID (4 dígitos):"
        '
        'txtID
        '
        Me.txtID.Location = New System.Drawing.Point(176, 8)
        Me.txtID.MaxLength = 4
        Me.txtID.Name = "txtID"
        Me.txtID.Size = New System.Drawing.Size(40, 21)
        Me.txtID.TabIndex = 13
        '
        'btnRetornoComunicacao
        '
        Me.btnRetornoComunicacao.Enabled = False
        Me.btnRetornoComunicacao.Location = New System.Drawing.Point(16, 128)
        Me.btnRetornoComunicacao.Name = "btnRetornoComunicacao"
        Me.btnRetornoComunicacao.Size = New System.Drawing.Size(320, 24)
        Me.btnRetornoComunicacao.TabIndex = 12
        Me.btnRetornoComunicacao.Text = "Forçar envio de mensagem de Retorno de Comunicação"
        '
        'btnFalhaComunicacao
        '
        Me.btnFalhaComunicacao.Enabled = False
        Me.btnFalhaComunicacao.Location = New System.Drawing.Point(16, 96)
        Me.btnFalhaComunicacao.Name = "btnFalhaComunicacao"
        Me.btnFalhaComunicacao.Size = New System.Drawing.Size(320, 24)
        Me.btnFalhaComunicacao.TabIndex = 11
        Me.btnFalhaComunicacao.Text = "Forçar envio de mensagem de Falha de Comunicação"
        '
        'lstConexoes
        '
        Me.lstConexoes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstConexoes.BackColor = System.Drawing.SystemColors.Control
        Me.lstConexoes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstConexoes.Location = New System.Drawing.Point(376, 24)
        Me.lstConexoes.Name = "lstConexoes"
        Me.lstConexoes.Size = New System.Drawing.Size(320, 93)
        Me.lstConexoes.TabIndex = 6
        '
        'lstDesconectados
        '
        Me.lstDesconectados.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstDesconectados.BackColor = System.Drawing.SystemColors.Control
        Me.lstDesconectados.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstDesconectados.Location = New System.Drawing.Point(376, 152)
        Me.lstDesconectados.Name = "lstDesconectados"
        Me.lstDesconectados.Size = New System.Drawing.Size(320, 93)
        Me.lstDesconectados.TabIndex = 7
        '
        'UltraTabControl1
        '
        Me.UltraTabControl1.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl1)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl2)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl3)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl4)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl5)
        Me.UltraTabControl1.Location = New System.Drawing.Point(8, 64)
        Me.UltraTabControl1.Name = "UltraTabControl1"
        Me.UltraTabControl1.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.UltraTabControl1.Size = New System.Drawing.Size(360, 192)
        Me.UltraTabControl1.TabIndex = 3
        UltraTab1.Key = "Serial"
        UltraTab1.TabPage = Me.UltraTabPageControl1
        UltraTab1.Text = "Serial"
        UltraTab2.TabPage = Me.UltraTabPageControl2
        UltraTab2.Text = "TCP"
        UltraTab3.Key = "Protocolo"
        UltraTab3.TabPage = Me.UltraTabPageControl3
        UltraTab3.Text = "Protocolo"
        UltraTab4.Key = "Send"
        UltraTab4.TabPage = Me.UltraTabPageControl4
        UltraTab4.Text = "Enviar"
        UltraTab5.Key = "Forcamsg"
        UltraTab5.TabPage = Me.UltraTabPageControl5
        UltraTab5.Text = "Força msg"
        Me.UltraTabControl1.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3, UltraTab4, UltraTab5})
        Me.UltraTabControl1.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.Standard
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(356, 166)
        '
        'lstMsg
        '
        Me.lstMsg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstMsg.Location = New System.Drawing.Point(8, 288)
        Me.lstMsg.Name = "lstMsg"
        Me.lstMsg.Size = New System.Drawing.Size(688, 93)
        Me.lstMsg.TabIndex = 4
        '
        'btnAtivar
        '
        Me.btnAtivar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAtivar.Location = New System.Drawing.Point(8, 16)
        Me.btnAtivar.Name = "btnAtivar"
        Me.btnAtivar.Size = New System.Drawing.Size(72, 40)
        Me.btnAtivar.TabIndex = 5
        Me.btnAtivar.Text = "Ativar"
        '
        'cboConfigs
        '
        Me.cboConfigs.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.cboConfigs.Location = New System.Drawing.Point(152, 22)
        Me.cboConfigs.Name = "cboConfigs"
        Me.cboConfigs.Size = New System.Drawing.Size(120, 21)
        Me.cboConfigs.TabIndex = 7
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnEliminar)
        Me.GroupBox1.Controls.Add(Me.btnSalvar)
        Me.GroupBox1.Controls.Add(Me.cboConfigs)
        Me.GroupBox1.Location = New System.Drawing.Point(88, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(280, 56)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Configurações"
        '
        'btnEliminar
        '
        Me.btnEliminar.Location = New System.Drawing.Point(80, 20)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(64, 24)
        Me.btnEliminar.TabIndex = 10
        Me.btnEliminar.Text = "Eliminar"
        '
        'btnSalvar
        '
        Me.btnSalvar.Location = New System.Drawing.Point(8, 20)
        Me.btnSalvar.Name = "btnSalvar"
        Me.btnSalvar.Size = New System.Drawing.Size(64, 24)
        Me.btnSalvar.TabIndex = 9
        Me.btnSalvar.Text = "Salvar"
        '
        'UltraStatusBar1
        '
        Me.UltraStatusBar1.Location = New System.Drawing.Point(0, 383)
        Me.UltraStatusBar1.Name = "UltraStatusBar1"
        appearance5.FontData.BoldAsString = "True"
        appearance5.ForeColor = System.Drawing.Color.Blue
        UltraStatusPanel1.Appearance = appearance5
        UltraStatusPanel1.Key = "StatusTCP"
        UltraStatusPanel1.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel1.Text = "TCP: Parado"
        UltraStatusPanel2.Key = "Conexoes"
        UltraStatusPanel2.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel2.Text = " Conexões TCP: ?"
        UltraStatusPanel2.Visible = False
        UltraStatusPanel3.Key = "StatusCOM"
        UltraStatusPanel3.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel3.Text = " Serial: ?"
        UltraStatusPanel4.Key = "MsgTcp"
        UltraStatusPanel4.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel4.Text = " RX TCP: 0"
        UltraStatusPanel5.Key = "MsgCom"
        UltraStatusPanel5.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel5.Text = " RX COM: 0"
        UltraStatusPanel6.Key = "Tempo"
        UltraStatusPanel6.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel6.Text = " Tempo: 00:00"
        appearance10.FontData.BoldAsString = "True"
        appearance10.Image = resources.GetObject("Appearance10.Image")
        UltraStatusPanel7.Appearance = appearance10
        UltraStatusPanel7.Key = "Erros"
        UltraStatusPanel7.Text = "Status: OK"
        Me.UltraStatusBar1.Panels.AddRange(New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel() {UltraStatusPanel1, UltraStatusPanel2, UltraStatusPanel3, UltraStatusPanel4, UltraStatusPanel5, UltraStatusPanel6, UltraStatusPanel7})
        Me.UltraStatusBar1.Size = New System.Drawing.Size(704, 23)
        Me.UltraStatusBar1.TabIndex = 10
        Me.UltraStatusBar1.Text = "UltraStatusBar1"
        '
        'btnClear
        '
        Me.btnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClear.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClear.Location = New System.Drawing.Point(576, 256)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(120, 32)
        Me.btnClear.TabIndex = 12
        Me.btnClear.Text = "Limpar Mensagens"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(8, 264)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(175, 19)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Mensagens Recebidas:"
        '
        'MaxMsg
        '
        appearance11.TextHAlign = Infragistics.Win.HAlign.Center
        Me.MaxMsg.Appearance = appearance11
        Me.MaxMsg.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.OfficeXP
        Me.MaxMsg.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaxMsg.Location = New System.Drawing.Point(392, 256)
        Me.MaxMsg.MaskClipMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
        Me.MaxMsg.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiteralsWithPadding
        Me.MaxMsg.MaskInput = "nnn"
        Me.MaxMsg.MaxValue = 999
        Me.MaxMsg.MinValue = 10
        Me.MaxMsg.Name = "MaxMsg"
        Me.MaxMsg.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.MaxMsg.ShowInkButton = Infragistics.Win.ShowInkButton.Never
        Me.MaxMsg.Size = New System.Drawing.Size(56, 24)
        Me.MaxMsg.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter
        Me.MaxMsg.TabIndex = 33
        Me.MaxMsg.Value = 100
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Location = New System.Drawing.Point(248, 266)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(133, 16)
        Me.Label16.TabIndex = 34
        Me.Label16.Text = "Qtd Mensagens Exibidas:"
        '
        'lblConectados
        '
        Me.lblConectados.AutoSize = True
        Me.lblConectados.Font = New System.Drawing.Font("MS Reference Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConectados.Location = New System.Drawing.Point(376, 0)
        Me.lblConectados.Name = "lblConectados"
        Me.lblConectados.Size = New System.Drawing.Size(77, 17)
        Me.lblConectados.TabIndex = 35
        Me.lblConectados.Text = "Conectados:"
        '
        'lblDesconectados
        '
        Me.lblDesconectados.AutoSize = True
        Me.lblDesconectados.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDesconectados.Location = New System.Drawing.Point(376, 128)
        Me.lblDesconectados.Name = "lblDesconectados"
        Me.lblDesconectados.Size = New System.Drawing.Size(88, 16)
        Me.lblDesconectados.TabIndex = 36
        Me.lblDesconectados.Text = "Desconectados:"
        '
        'lblQtdConectados
        '
        Me.lblQtdConectados.AutoSize = True
        Me.lblQtdConectados.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQtdConectados.Location = New System.Drawing.Point(496, 0)
        Me.lblQtdConectados.Name = "lblQtdConectados"
        Me.lblQtdConectados.Size = New System.Drawing.Size(11, 16)
        Me.lblQtdConectados.TabIndex = 37
        Me.lblQtdConectados.Text = "0"
        '
        'lblQtdDesconectados
        '
        Me.lblQtdDesconectados.AutoSize = True
        Me.lblQtdDesconectados.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQtdDesconectados.Location = New System.Drawing.Point(496, 128)
        Me.lblQtdDesconectados.Name = "lblQtdDesconectados"
        Me.lblQtdDesconectados.Size = New System.Drawing.Size(11, 16)
        Me.lblQtdDesconectados.TabIndex = 38
        Me.lblQtdDesconectados.Text = "0"
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'chkAlive
        '
        Me.chkAlive.Checked = True
        Me.chkAlive.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAlive.Location = New System.Drawing.Point(464, 264)
        Me.chkAlive.Name = "chkAlive"
        Me.chkAlive.Size = New System.Drawing.Size(104, 20)
        Me.chkAlive.TabIndex = 39
        Me.chkAlive.Text = "Mostrar ""Alives"""
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(704, 406)
        Me.Controls.Add(Me.chkAlive)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.MaxMsg)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.UltraStatusBar1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnAtivar)
        Me.Controls.Add(Me.lstMsg)
        Me.Controls.Add(Me.UltraTabControl1)
        Me.Controls.Add(Me.lblQtdDesconectados)
        Me.Controls.Add(Me.lblQtdConectados)
        Me.Controls.Add(Me.lblDesconectados)
        Me.Controls.Add(Me.lblConectados)
        Me.Controls.Add(Me.lstConexoes)
        Me.Controls.Add(Me.lstDesconectados)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "NetAlarm Gateway"
        Me.UltraTabPageControl1.ResumeLayout(False)
        CType(Me.txtWait, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboFlow1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboStop1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboData1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboParity1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboBaud1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboPorta1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl2.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.txtPortaRemota, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtIpRemoto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.optVias, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.opModo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl3.ResumeLayout(False)
        CType(Me.upLineCard, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.upReceiver, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTimeOutFalha, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboProtocolo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl4.ResumeLayout(False)
        CType(Me.txtSend, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl5.ResumeLayout(False)
        CType(Me.txtID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabControl1.ResumeLayout(False)
        CType(Me.cboConfigs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.MaxMsg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class

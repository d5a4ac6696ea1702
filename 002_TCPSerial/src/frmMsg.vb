Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinEditors

''' <summary>
''' Edits the shared mFormatoMensagem: the Contact ID fields with the account, or, when the message
''' is not Contact ID, a free text between Inicio and Fim. OK keeps the changes, Cancel drops them.
''' </summary>
Public Class frmMsg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' chkContactID decides which group of the fields below can be edited. SetCampos switches the
    ''' Contact ID fields and the Inicio/Texto/Fim fields in opposite directions.
    ''' </summary>
    Friend WithEvents chkContactID As UltraCheckEditor
    Friend WithEvents txtACCT As UltraTextEditor
    Friend WithEvents chkACCTFixo As UltraCheckEditor
    Friend WithEvents txtMessageType As UltraTextEditor
    Friend WithEvents txtEventQualifier As UltraTextEditor
    Friend WithEvents txtEventCode As UltraTextEditor
    Friend WithEvents txtGroup As UltraTextEditor
    Friend WithEvents txtOrigem As UltraTextEditor
    Friend WithEvents txtZone As UltraTextEditor
    Friend WithEvents txtInicio As UltraTextEditor
    Friend WithEvents txtTexto As UltraTextEditor
    Friend WithEvents txtFim As UltraTextEditor
    Friend WithEvents btnOK As UltraButton
    Friend WithEvents btnCancelar As UltraButton

    ''' <summary>
    ''' InitializeComponent builds the controls. NovoCampo adds each label and text box to Controls
    ''' itself, so InitializeComponent adds only the two check boxes and the two buttons.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.chkContactID = New UltraCheckEditor
        Me.txtACCT = NovoCampo("ACCT:", 4, 40)
        Me.chkACCTFixo = New UltraCheckEditor
        Me.txtMessageType = NovoCampo("Message Type:", 2, 70)
        Me.txtEventQualifier = NovoCampo("Event Qualifier:", 1, 100)
        Me.txtEventCode = NovoCampo("Event Code:", 3, 130)
        Me.txtGroup = NovoCampo("Group:", 2, 160)
        Me.txtOrigem = NovoCampo("Origem:", 1, 190)
        Me.txtZone = NovoCampo("Zone:", 3, 220)
        Me.txtInicio = NovoCampo("Início:", 10, 250)
        Me.txtTexto = NovoCampo("Texto:", 100, 280)
        Me.txtFim = NovoCampo("Fim:", 10, 310)
        Me.btnOK = New UltraButton
        Me.btnCancelar = New UltraButton

        Me.chkContactID.Location = New System.Drawing.Point(12, 10)
        Me.chkContactID.Size = New System.Drawing.Size(120, 20)
        Me.chkContactID.Text = "Contact ID"

        Me.chkACCTFixo.Location = New System.Drawing.Point(240, 40)
        Me.chkACCTFixo.Size = New System.Drawing.Size(100, 20)
        Me.chkACCTFixo.Text = "ACCT Fixo"

        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(172, 345)
        Me.btnOK.Size = New System.Drawing.Size(80, 24)
        Me.btnOK.Text = "OK"

        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Location = New System.Drawing.Point(260, 345)
        Me.btnCancelar.Size = New System.Drawing.Size(80, 24)
        Me.btnCancelar.Text = "Cancelar"

        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(352, 380)
        Me.Controls.Add(Me.chkContactID)
        Me.Controls.Add(Me.chkACCTFixo)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancelar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    End Sub

    ''' <summary>
    ''' A label and its text box on the row at Topo.
    ''' </summary>
    Private Function NovoCampo(ByVal Titulo As String, ByVal Tamanho As Integer, ByVal Topo As Integer) As UltraTextEditor
        Dim Rotulo As New System.Windows.Forms.Label
        Dim Campo As New UltraTextEditor

        ' The label sits 3 pixels below Topo so that its text lines up with the 20-pixel box
        ' beside it on the same row.
        Rotulo.Location = New System.Drawing.Point(12, Topo + 3)
        Rotulo.Size = New System.Drawing.Size(110, 16)
        Rotulo.Text = Titulo
        Campo.Location = New System.Drawing.Point(124, Topo)
        ' Fields longer than 10 characters get the wide box. Texto (100) gets 216 pixels and ends
        ' at 124 + 216 = 340, inside the 352-pixel client width. Inicio (10) gets 100 pixels.
        Campo.Size = New System.Drawing.Size(IIf(Tamanho > 10, 216, 100), 20)
        ' MaxLength caps what can be typed, so txtACCT never holds more than the four account
        ' characters.
        Campo.MaxLength = Tamanho
        Me.Controls.Add(Rotulo)
        Me.Controls.Add(Campo)
        Return Campo
    End Function

    Private Sub frmMsg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With mFormatoMensagem
            chkContactID.Checked = .IsContactID
            ' ACCT is stored as four account characters followed by the fixed flag. Left takes the
            ' account, and Mid reads the flag. A shorter ACCT gives an empty Mid, which leaves the
            ' box unchecked.
            txtACCT.Text = Strings.Left(.ACCT, 4)
            chkACCTFixo.Checked = (Mid(.ACCT, 5, 1) = "1")
            txtMessageType.Text = .MessageType
            txtEventQualifier.Text = .EventQualifier
            txtEventCode.Text = .EventCode
            txtGroup.Text = .Group
            txtOrigem.Text = .Origem
            txtZone.Text = .Zone
            txtInicio.Text = .Inicio
            txtTexto.Text = .Texto
            txtFim.Text = .Fim
        End With
        ' This call sets the enabled state for the loaded kind even when assigning Checked above
        ' raised no CheckedChanged because the value did not change.
        SetCampos()
    End Sub

    Private Sub chkContactID_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkContactID.CheckedChanged
        SetCampos()
    End Sub

    ''' <summary>
    ''' Only the fields of the chosen kind of message can be edited.
    ''' </summary>
    Private Sub SetCampos()
        ' Both groups keep their text while disabled, and btnOK_Click writes back both groups
        ' whatever the kind.
        Dim ContactID As Boolean = chkContactID.Checked

        txtACCT.Enabled = ContactID
        chkACCTFixo.Enabled = ContactID
        txtMessageType.Enabled = ContactID
        txtEventQualifier.Enabled = ContactID
        txtEventCode.Enabled = ContactID
        txtGroup.Enabled = ContactID
        txtOrigem.Enabled = ContactID
        txtZone.Enabled = ContactID
        txtInicio.Enabled = Not ContactID
        txtTexto.Enabled = Not ContactID
        txtFim.Enabled = Not ContactID
    End Sub

    ''' <summary>
    ''' The account keeps four characters, and its fifth is 1 when the account is fixed.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Only OK writes anything back. Cancel closes through its DialogResult and leaves
        ' mFormatoMensagem untouched.
        With mFormatoMensagem
            .IsContactID = chkContactID.Checked
            ' PadLeft fills short accounts with zeros. "12" with ACCT Fixo checked is stored as
            ' "00121".
            .ACCT = txtACCT.Text.PadLeft(4, "0"c) & IIf(chkACCTFixo.Checked, "1", "0")
            .MessageType = txtMessageType.Text
            .EventQualifier = txtEventQualifier.Text
            .EventCode = txtEventCode.Text
            .Group = txtGroup.Text
            .Origem = txtOrigem.Text
            .Zone = txtZone.Text
            .Inicio = txtInicio.Text
            .Texto = txtTexto.Text
            .Fim = txtFim.Text
        End With
    End Sub
End Class

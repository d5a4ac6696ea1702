' Form code for the fault and return message controls and for clearing heartbeat entries from the
' message list. A four-character ID unlocks four send buttons, and each button passes that ID text
' to its matching send routine. Two checkboxes each enable a label and a button that choose a new
' format for one message type. The timeout box rejects input outside 45 to 1000. Unchecking the
' heartbeat box removes the heartbeat entries from lstMsg.
Option Explicit On 

Imports System
Imports Dart.PowerTCP.Sockets
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Enum enModosEdit
        Nova
        Edicao
        View
    End Enum

#Region "Controles Msg de Falta/Retorno"

    ''' <summary>
    ''' Accepts only whole numbers from 45 to 1000 inclusive, so "45" passes and "30" fails. Setting
    ''' e.Cancel keeps focus in the box until the value is valid.
    ''' </summary>
    Private Sub txtTimeOutFalha_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTimeOutFalha.Validating
        Dim Numero As Integer
        Try
            Numero = Integer.Parse(Me.txtTimeOutFalha.Text)

            If Numero < 45 Or Numero > 1000 Then
                ShowValorInvalido()
                e.Cancel = True
            End If
        Catch ex As System.Exception
            ShowValorInvalido()
            e.Cancel = True
        End Try
    End Sub

    Private Sub txtID_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtID.ValueChanged
        ' Only an ID of exactly four characters enables the send buttons, so the click handlers
        ' below never run with a shorter or longer ID.
        If Me.txtID.TextLength <> 4 Then
            Me.Label17.Text = "ID (4 dígitos):"
            Me.btnFalhaComunicacao.Enabled = False
            Me.btnRetornoComunicacao.Enabled = False
            Me.btnFaltaLinha.Enabled = False
            Me.btnRetornoLinha.Enabled = False
        Else
            Me.Label17.Text = "ID:"
            Me.btnFalhaComunicacao.Enabled = True
            Me.btnRetornoComunicacao.Enabled = True
            Me.btnFaltaLinha.Enabled = True
            Me.btnRetornoLinha.Enabled = True
            ' Focus moves to the first send button only when the length reaches four.
            Me.btnFalhaComunicacao.Focus()
        End If
    End Sub

    Private Sub btnFalhaComunicacao_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFalhaComunicacao.Click
        EnviarMsgFalhaComunicacao(txtID.Text)
    End Sub

    Private Sub btnRetornoComunicacao_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRetornoComunicacao.Click
        EnviarMsgRetornoComunicacao(txtID.Text)
    End Sub

    Private Sub ChkMsgRetLinha_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkMsgRetLinha.CheckedChanged
        ' The checkbox enables or disables the label and its format button together.
        Me.LblMsgRetorno.Enabled = Me.ChkMsgRetLinha.Checked
        Me.BtnMsgRetorno.Enabled = Me.ChkMsgRetLinha.Checked
    End Sub

    Private Sub ChkMsgFaltaLinha_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkMsgFaltaLinha.CheckedChanged
        Me.LblMsgFalta.Enabled = Me.ChkMsgFaltaLinha.Checked
        Me.BtnMsgFalta.Enabled = Me.ChkMsgFaltaLinha.Checked
    End Sub

    Private Sub BtnMsgRetorno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMsgRetorno.Click
        GetNewMsgFormat(enTipoMsg.Retlinha)
    End Sub

    Private Sub BtnMsgFalta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMsgFalta.Click
        GetNewMsgFormat(enTipoMsg.Falta)
    End Sub

    Private Sub btnFaltaLinha_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFaltaLinha.Click
        EnviarMsgFaltaLinhaTel(txtID.Text)
    End Sub

    Private Sub btnRetornoLinha_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRetornoLinha.Click
        EnviarMsgRetLinhaTel(txtID.Text)
    End Sub

#End Region

#Region "HeartBit"
    Private Sub chkAlive_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAlive.CheckedChanged
        Dim i As Integer
        Dim intLen As Integer
        Dim strText As String

        ' Entries are removed only when the box is cleared, not when it is checked.
        If chkAlive.Checked = False Then
            If lstMsg.Items.Count <> 0 Then
                i = 0
                While i < lstMsg.Items.Count
                    strText = lstMsg.Items(i).text
                    intLen = strText.Length
                    ' Each item's text must have at least three characters, because Substring
                    ' reads the last three.
                    strText = strText.Substring(intLen - 3, 3)
                    If strText = "AA>" Or strText = "AB>" Then
                        ' RemoveAt shifts the following items down, so i stays put after a
                        ' removal. For example, matches at positions 0 and 1 are both removed
                        ' while i stays at 0.
                        lstMsg.Items.RemoveAt(i)
                    Else
                        i = i + 1
                    End If
                End While
            End If
        End If
    End Sub
#End Region

End Class

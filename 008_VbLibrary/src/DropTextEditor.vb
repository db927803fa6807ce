' Drop-down editor for a C1TextBox. When opened, it copies the owner's Value into TextBoxEdit,
' keeps that starting text and matches the owner's width. Every text change and the PostChanges
' event write the text straight back to the owner, so the owner follows the typing live. Escape
' puts the saved value back and closes the drop-down.
Option Strict Off
Imports C1.Win.C1Input
Imports C1.Win.C1FlexGrid

Public Class DropTextEditor
    Inherits DropDownForm

    Private oldValue As String

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub EditorOpen(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Open
        oldValue = CType(Me.OwnerControl, C1TextBox).Value.ToString()
        TextBoxEdit.Text = CType(Me.OwnerControl, C1TextBox).Value.ToString()
        Width = OwnerControl.Width
    End Sub

    Private Sub EditorKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            CType(Me.OwnerControl, C1TextBox).Value = oldValue
            CloseDropDown(False)
        End If
    End Sub

    Private Sub MRUDropDown_PostChanges(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PostChanges
        CType(Me.OwnerControl, C1TextBox).Value = TextBoxEdit.Text
    End Sub

    Private Sub TextBoxChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxEdit.TextChanged
        CType(Me.OwnerControl, C1TextBox).Value = TextBoxEdit.Text
    End Sub
End Class

Partial Class DropGridDlg

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents _flex As C1.Win.C1FlexGrid.C1FlexGrid
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'DropGridDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(355, 289)
        Me.Name = "DropGridDlg"
        Me.ShowInTaskbar = False
        Me.Text = "MultiColumnDropDown"

    End Sub
#End Region

End Class

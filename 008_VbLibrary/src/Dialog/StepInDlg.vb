Imports System.Windows.Forms

Namespace Dialog
Public Class StepInDlg
    Inherits System.Windows.Forms.Form


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Negative i fills the bar. A step that would pass Maximum is skipped, not clamped. DoEvents
    ''' repaints during blocking work.
    ''' </summary>
    Public Sub StepIn(ByVal i As Int32)
        If i < 0 Then
            Me.ProgressBarIn.Value = Me.ProgressBarIn.Maximum
        ElseIf (Me.ProgressBarIn.Value + i) <= Me.ProgressBarIn.Maximum Then
            Me.ProgressBarIn.Increment(i)
        End If
        Application.DoEvents()
    End Sub

End Class
End Namespace

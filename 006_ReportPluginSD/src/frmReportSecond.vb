''' <summary>
''' Dialog that picks a secondary-material mode. loadSet sets the radio buttons and the field, OK
''' maps the checked button to 1 or 2, and the caller reads SecondMaterialType after the dialog
''' closes.
''' </summary>
Public Class frmReportSecond
    '1 已含
    '2 单价非零
    Public SecondMaterialType As Integer
 
 
    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        If RbtnUsed.Checked = True Then
            SecondMaterialType = 1
        ElseIf RbtnhavePrice.Checked = True Then
            SecondMaterialType = 2
        Else
            ' With neither button checked, OK still stores 1.
            SecondMaterialType = 1
        End If
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel keeps the value given to loadSet.
        Me.Close()
    End Sub

    Public Sub loadSet(ByVal _SecondMaterialType As Integer)
        ' A value such as 3 unchecks RbtnUsed but is still stored, so Cancel returns 3 while OK
        ' replaces it.
        RbtnUsed.Checked = _SecondMaterialType = 1
        SecondMaterialType = _SecondMaterialType
        If _SecondMaterialType = 2 Then
            RbtnhavePrice.Checked = True
        End If
    End Sub
End Class

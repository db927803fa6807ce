' Starts Word or Excel through late-bound COM automation, makes it visible and adds a blank
' document or workbook; any failure is silently ignored.
Namespace WordExcel
Public Class OpenOffice

    Public Shared Sub OpenWord()
        Try
            Dim obj As Object = CreateObject("Word.Application")
            obj.visible = True
            obj.documents.add()
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub OpenExcel()
        Try
            Dim obj As Object = CreateObject("Excel.Application")
            obj.visible = True
            obj.workbooks.add()
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace

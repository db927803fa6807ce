' Supplies one page of group 5 whose content comes from its template file alone. ReportBase gets
' the report name, the group name and the template file name from these overrides, and no data is
' written.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass, ZalbeRex.DataAccess, ZalbeRex.Business
Imports VbLibrary.DataLayer

Public Class ReportPage19
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

    Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ' String.Format with no placeholders returns the text unchanged; the 19 matches the
            ' template file name.
            Return String.Format("5.19、扉页（插页）19")
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "5、扉页（插页）"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "扉页（插页）19.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns True without using the cell control or the sheet range, so nothing is written.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Return True
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

End Class

' Builds one report sheet from project table parameters fetched in pages. WriteWorkSheet counts
' the rows of ProjTable, calls PR_GET_ALL_Table_Paras once per page number and merges the pages
' into one table, with a progress form that advances per page. It then fills {itemname}
' placeholders from itemsetup and writes one sheet row per merged record, choosing each column's
' field by its [Field] template heading. The connection stays locked until Finally.
Imports ZalbeRex.DataAccess.PrjReport
Imports AxCELL50Lib
Imports VbLibrary.DataLayer
Public Class ReportOutPutpars
    Inherits ReportClass.ReportBase

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "4.01、分部概算参数输出表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "4、参数表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "参数表_分部概算参数输出表.cll"
        End Get
    End Property
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        '*************************************************************************
        '******************锁定数据库连接
        '*************************************************************************
        Dim theInputStatusForm As frmReportPB = Nothing
        ' The form is declared before the Try so the outer Catch can close it when a failure comes
        ' after it was shown.
        Try
            _module.LockConnection()
            '当前sheet内表格的最大列数
            Dim SheetColCount As Integer
            Dim theDataTable As DataTable
            Dim theitemnameTable As DataTable
            Dim theMod As Integer
            Dim pageCount As Integer
            Dim theSuccess As Boolean
            Dim strsqlString1, strsqlString0 As String
            Dim dataNum, r As Integer
            Dim TempDataTable As DataTable
            Dim bottomTitleStart, bottomTitleEnd As Short
            '获取取行数和第一行的位置
            Dim tablerow As Integer    '表格中当前行索引
            Dim RowIndex As Integer
            Dim row As Integer
            Dim theFormatDig() As Integer
            Dim columnHeadArray() As String
            Dim lastRowIndex As Integer
            Dim i, j As Integer
            '行附加变量,用于计算一个sheet中多个分表写入多行循环所需要累加的行数
            Dim RowAppend As Integer
            Dim colindex As Integer
            Dim strValue As String
            Dim dvalue As Decimal
            Dim s As String
            Dim DataRow1 As Integer
            Dim theRowForNumber As Integer
            theInputStatusForm = New frmReportPB
            theInputStatusForm.Show()
            strsqlString0 = "select count(*) from dbo.ProjTable"
            dataNum = SqlHelper.ExecuteScalar(_module.Connection, CommandType.Text, strsqlString0)
            theMod = 0
            ' Pages hold 20 records: 45 records give 45 \ 20 = 2 with remainder 5, so pageCount
            ' rises to 3.
            pageCount = dataNum \ 20
            theMod = dataNum Mod 20
            If theMod > 0 Then pageCount = pageCount + 1

            ' The loop below runs r = 0 To pageCount inclusive, one more pass than pageCount, so
            ' the bar gets pageCount + 1 steps; 45 records mean 4 procedure calls.
            theInputStatusForm.setPB(pageCount + 1, 0)

            theDataTable = Nothing
            For r = 0 To pageCount

                ' When PBAdd returns True, fetching stops and only the pages already merged are
                ' reported. If that happens on the first pass, theDataTable stays Nothing, the row
                ' count below throws, and the report returns False.
                If theInputStatusForm.PBAdd(1) Then
                    Exit For
                End If
                ' The page number r is passed as the procedure's argument in a text command.
                TempDataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, String.Format("PR_GET_ALL_Table_Paras {0}", r)).Tables(0)
                ' The first page's table becomes the merged table; each later page's rows are
                ' copied into it with ImportRow, in page order.
                If theDataTable Is Nothing Then
                    theDataTable = TempDataTable
                Else
                    For k As Integer = 0 To TempDataTable.Rows.Count - 1
                        theDataTable.ImportRow(TempDataTable.Rows(k))
                    Next
                End If
            Next
            strsqlString1 = "select itemname from itemsetup"
            theitemnameTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strsqlString1).Tables(0)

            Try
                With cell
                    DataRow1 = 1
                    .PrintGetBottomTitle(bottomTitleStart, bottomTitleEnd)
                    ' RowIndex, tablerow, columnHeadArray and theFormatDig returned here decide
                    ' where records go and how each column is read.
                    ReportCommon.ReportGetTableProperty(cell, beginSheetIndex, SheetColCount, tablerow, lastRowIndex, RowIndex, columnHeadArray, theFormatDig, True)
                    ReportCommon.ReportFillHeadBotton(_module, cell, beginSheetIndex, Nothing, RowAppend * SheetColCount + 1, _
                                                   RowAppend * SheetColCount + RowIndex, RowAppend * SheetColCount + RowIndex + tablerow, (RowAppend + 1) * SheetColCount)
                    '向单元格中填充数据
                    For i = 1 To RowIndex
                        For j = 1 To .GetCols(beginSheetIndex) - 1
                            If .GetCellString(j, i, beginSheetIndex).Trim.Equals("{itemname}") Then
                                .SetCellString(j, i, beginSheetIndex, theitemnameTable.Rows(0).Item(0))
                                Exit For
                            End If
                        Next
                    Next
                    theRowForNumber = RowIndex
                    ' Only records beyond the template's tablerow data rows get inserted rows
                    ' after RowIndex; 30 records with tablerow 20 insert 10.
                    If theDataTable.Rows.Count > tablerow Then .InsertRow(RowIndex + 1, theDataTable.Rows.Count - tablerow, 0)
                    For Each DataRow As DataRow In theDataTable.Rows
                        For colindex = 1 To .GetCols(beginSheetIndex) - 1
                            If (columnHeadArray(1) & "" = "[1]") And (colindex = 1) Then '第一列是序号
                                .SetCellString(1, theRowForNumber, beginSheetIndex, theRowForNumber - RowIndex + 1)
                                Continue For
                            End If
                            ' The field name is the heading without its first and last
                            ' character, so "[Name]" reads field Name. A heading of two characters
                            ' or fewer leaves the cell blank; one with no matching column throws,
                            ' and the report returns False.
                            If (columnHeadArray(colindex) & "").Length <= 2 Then Continue For
                            s = columnHeadArray(colindex).Substring(1, columnHeadArray(colindex).Length - 2)
                            If Not DataRow.Item(s) Is System.DBNull.Value Then
                                ' Positive numbers in columns with decimal places become rounded
                                ' numeric cells, e.g. 0.456 with 2 places gives 0.46; zero or
                                ' below leaves the cell empty, and other values go in as text.
                                If IsNumeric(DataRow.Item(s)) And theFormatDig(colindex) > 0 Then
                                    If DataRow.Item(s) > 0 Then
                                        dvalue = DataRow.Item(s)
                                        Dim str As String = New String("0", theFormatDig(colindex))
                                        dvalue = Format(dvalue, "#." & str)
                                        .SetCellDouble(colindex, theRowForNumber, beginSheetIndex, dvalue)
                                    End If
                                Else
                                    strValue = DataRow.Item(s)
                                    .SetCellString(colindex, theRowForNumber, beginSheetIndex, strValue)
                                End If
                            End If
                        Next

                        theRowForNumber = theRowForNumber + 1
                        row = row + 1
                    Next

                End With

                theSuccess = True
            Catch ex As Exception
                ' This Catch shows no message; the failure appears only as the False return after
                ' the form closes.
                theSuccess = False
            End Try
            theInputStatusForm.Close()
            theInputStatusForm = Nothing
            Return theSuccess
        Catch ex As Exception
            ' Closes the form only if it was created, covering errors in counting or page
            ' fetching.
            If theInputStatusForm IsNot Nothing Then
                theInputStatusForm.Close()
                theInputStatusForm = Nothing
            End If
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try

    End Function
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

End Class

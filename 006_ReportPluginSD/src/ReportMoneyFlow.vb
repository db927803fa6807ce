' Builds the money-flow calculation sheet in a cell-control workbook. It reads the number of
' project years, queries the per-year `[YP1]`…`[YPn]` amounts from detail rows and final-total
' rows, and widens the template by one column per extra year. It then re-reads the template
' layout, inserts enough body rows, and writes each query row into the template columns. The
' connection is locked for the whole run and released in `Finally` on every path.
Imports AxCELL50Lib
Imports ZalbeRex
Imports VbLibrary.DataLayer

Public Class ReportMoneyFlow
    Inherits DataAccess.PrjReport.ReportClass.ReportBase

    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.13、资金流量计算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_资金流量计算表.cll"
        End Get
    End Property

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean
    End Function

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            _module.LockConnection()
            Dim sql As String
            ' Only the first row's `YearSum` is used as the year count.
            Dim dtYear As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "SELECT YearSum FROM ProjTableYearSetup").Tables(0)
            Dim yearCount As Integer = 1
            ' An empty result or an unconvertible `YearSum` falls back to a single year.
            Try
                yearCount = dtYear.Rows(0).Item("YearSum")
            Catch ex As Exception
                yearCount = 1
            End Try
            ' For example, with 3 years this builds "[YP1],[YP2],[YP3]". Both queries and the
            ' header captions below reuse this list.
            Dim cols As String = ""
            For i As Integer = 1 To yearCount
                cols &= "[YP" & i.ToString & "],"
            Next
            ' Drops the trailing comma left by the loop, so at least one year is needed for the
            ' string to be non-empty here.
            cols = cols.Remove(cols.Length - 1, 1)
            Dim colArray As String() = cols.Split(",")
            ' Detail rows keep their own `sortid` and tree codes. Total rows from `PrjMoneyFinal`
            ' get `sortid` 1000 and code '9999`, so the ordering puts them after every detail row.
            sql = "Select -1 as treeid,sortid,Treecode, moneysort, code,name,Totalmoney, " & cols & " from dbo.ProjMoneyFlowdetail  where IsMoneyyear = 1 AND moneysort not in(4,5,7,8) " & _
                   " union SELECT treeid,1000 as sortid, '9999' as Treecode, 100 as moneysort ,'', name, total, " & cols & _
                   " FROM PrjMoneyFinal where  treeid<6  order by sortid,Treecode, moneysort"

            Dim dt As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
            ' The progress form is closed before any filling, so nothing is reported while the
            ' sheet is written.
            Dim pb As New frmReportPB
            pb.Show()
            pb.Close()
            Try
                With cell
                    .ReDraw()
                    .Refresh()
                    Dim rowBottomTitle, colBottomTitle As Integer
                    .PrintGetBottomTitle(rowBottomTitle, colBottomTitle)

                    Dim tablesheet As Short = beginSheetIndex
                    Dim intRowTop As Integer
                    Dim intRowHead As Integer
                    Dim intRowBotton As Integer
                    Dim rowBTitle As Integer
                    Dim strFiled() As String
                    Dim intNumDigital() As Integer
                    ' This first read of the layout gives the title row used as the starting write
                    ' row before any columns are inserted.
                    ReportCommon.ReportGetTableProperty(cell, tablesheet, intRowTop, intRowHead, intRowBotton, rowBTitle, strFiled, intNumDigital, False)
                    Dim iNewRow As Integer
                    iNewRow = rowBTitle
                    Dim iCurRow As Integer = 1
                    Dim iCount As Integer

                    ' The template holds one year column. Each extra year inserts one more after
                    ' it, and columns 4..yearCount+3 are captioned with the year number and its
                    ' `YPn` name.
                    If yearCount > 1 Then
                        .InsertCol(5, yearCount - 1, 0)

                        For iCount = 1 To yearCount
                            .SetCellString(iCount + 3, rowBTitle - 1, tablesheet, iCount.ToString)
                            .SetCellString(iCount + 3, rowBTitle, tablesheet, colArray(iCount - 1))
                        Next

                        ' Title rows 1–3 are re-merged across the widened sheet so the headings
                        ' span the new year columns.
                        .MergeCells(4, 3, .GetCols(tablesheet) - 1, 3)
                        .MergeCells(1, 2, .GetCols(tablesheet) - 1, 2)
                        .MergeCells(1, 1, .GetCols(tablesheet) - 1, 1)
                    End If
                    ' The layout is read again after the column insertion, with the other flag
                    ' value, so field names and digit counts match the widened sheet.
                    rowBTitle = 0
                    ReportCommon.ReportGetTableProperty(cell, tablesheet, intRowTop, intRowHead, intRowBotton, rowBTitle, strFiled, intNumDigital, True)
                    ReportCommon.ReportFillHeadBotton(_module, cell, tablesheet, Nothing, 1, rowBTitle, rowBTitle + intRowHead, intRowTop)
                    ' Body rows are added only when the data has more rows than the template body.
                    If dt.Rows.Count > intRowHead Then
                        Try
                            Dim iMod As Integer = 0, iDiv As Integer = 0, iInsertRows As Integer = 0
                            ' Example: 25 rows and a 10-row body gives `iDiv` 2 and `iMod` 5, so
                            ' 20 rows are inserted for 30 in all. With 20 rows, `iMod` is 0 and 10
                            ' rows are inserted.
                            iDiv = Math.DivRem(dt.Rows.Count, intRowHead, iMod)
                            If iMod = 0 Then
                                iInsertRows = dt.Rows.Count - intRowHead
                            Else
                                iInsertRows = intRowHead * iDiv
                            End If
                            .InsertRow(rowBTitle + 1, iInsertRows, tablesheet)
                        Catch ex As Exception
                            MessageBox.Show(ex.StackTrace)
                        End Try
                    End If

                    .ClearArea(1, rowBTitle, intRowBotton, intRowTop, tablesheet, 1)
                    For Each dr As DataRow In dt.Rows
                        For i As Integer = 1 To .GetCols(tablesheet) - 1
                            ' A first-column field of "[1]" marks a serial-number column. It is
                            ' numbered from the row offset instead of from data.
                            If strFiled(1) & "" = "[1]" And i = 1 Then
                                .SetCellString(1, iNewRow, tablesheet, iNewRow - rowBTitle + 1)
                            ElseIf (strFiled(i) & "").Length > 2 Then
                                Dim str As String
                                ' Field names in the template are wrapped in one bracket on each
                                ' side, e.g. "[name]". The brackets are stripped to get the column
                                ' name.
                                str = strFiled(i).Substring(1, strFiled(i).Length - 2)
                                If dr(str) Is DBNull.Value = False Then
                                    ' Numeric values with a digit count above zero are rounded
                                    ' through a format string. For example, 12.3456 with 2 digits
                                    ' gives "#.00" and is stored as 12.35. Zero is left blank.
                                    If IsNumeric(dr(str)) And intNumDigital(i) > 0 Then
                                        If dr(str) <> 0 Then
                                            Dim dblValue As Decimal
                                            dblValue = CDec(dr(str))
                                            Dim endstring As String = New String("0", intNumDigital(i))
                                            dblValue = Format(dblValue, "#." & endstring)
                                            .SetCellDouble(i, iNewRow, tablesheet, dblValue)
                                        End If
                                    Else
                                        Dim dtstring As String
                                        dtstring = dr(str)
                                        .SetCellString(i, iNewRow, tablesheet, dtstring)
                                    End If
                                End If

                            End If
                        Next
                        iNewRow += 1
                        iCount += 1
                    Next

                    Return True
                End With
            Catch ex As Exception
                MessageBox.Show("资金流量计算表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            ' Runs after every return above, so the lock taken at the start is always released.
            _module.UnLockConnection()
        End Try
    End Function
End Class

' Fills a spreadsheet-control worksheet with one row per construction machine, breaking each
' machine's cost into first-class and second-class detail columns with subtotals. WriteWorkSheet
' holds the module connection locked throughout, reads or asks for the limit-price option, and
' loads the machine list and the detail-item list. It then widens the template by one column per
' detail item plus extra columns for second-class items, builds the two-level header, and runs one
' per-machine query to fill each row. SetReportFormat always asks the user and stores the option,
' so a later WriteWorkSheet call finds "0" or "1" and does not prompt again.
Imports ZalbeRex
Imports ZalbeRex.DataAccess.PrjReport
Imports System.Data.SqlClient
Imports VbLibrary.DataLayer

''' <summary>
''' Supplies the report's name, category and template file to the base report class, and the code
''' that fills the sheet.
''' </summary>
Public Class ReportMachine01
    Inherits ReportClass.ReportBase
    Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub


    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "2.5、施工机械台(组)班(时)费计算表(格式1)"
        End Get
    End Property

    Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "2、概算附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_施工机械台(组)班(时)费计算表(格式1).cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns True when the fill loop finishes or is cancelled from the progress window. Returns
    ''' False when filling fails or when an earlier step throws, because the Function then ends
    ''' without a Return.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            ' Released in the outer Finally, so it is unlocked even after an error.
            _module.LockConnection()
            Dim retValue As Boolean
            Dim boolHasAddDetail As Boolean
            ' Never set to True here, so the detail query below always runs with argument 0.
            boolHasAddDetail = False

            Dim detailUsed As DataTable
            Dim detailTotal As DataTable
            Dim detailPrice As DataTable
            Dim pv As frmReportPB
            Dim bUsed As Boolean
            Dim estr As String
            bUsed = True

            '检查报表选项
            Dim strOption As String
            ' Only "0" and "1" are accepted as stored answers. Any other value prompts the user,
            ' and the answer is saved so the prompt is not shown again.
            strOption = Me.GeteOptionAddPar
            If strOption = "0" Then
                bUsed = False
            ElseIf strOption = "1" Then
                bUsed = True
            Else
                If MessageBox.Show("按照限价输出报表？", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.No Then
                    strOption = "0"
                    bUsed = False
                Else
                    strOption = "1"
                    bUsed = True
                End If
                Me.SaveOptionAddPar(strOption)
            End If

            pv = New frmReportPB
            ' detailTotal gives one sheet row per machine and detailUsed gives one column per
            ' detail item. The code reads the columns gljcode, orderSecond, belt, name, unit,
            ' price, Limitprice, code and sort.
            estr = "exec PR_Report_PriceMachineSelectAllMachineUsed"
            detailTotal = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, estr).Tables(0)
            If boolHasAddDetail Then
                estr = "exec PR_Report_PriceMachineSelectDistinctDetail 1"
            Else
                estr = "exec PR_Report_PriceMachineSelectDistinctDetail 0"
            End If
            detailUsed = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, estr).Tables(0)
            pv.Show()

            Try
                Dim currentSheetIndex As Short
                Dim leftColIndex, tableHeadBeginRowIndex As Integer
                Dim pageIndex, pageRowCount As Integer
                Dim j As Integer
                Dim titles As String()
                Dim colsWidth As Integer()
                Dim sheetRowHeight As Integer
                Dim beginRowIndex As Integer
                Dim firstRowIndex As Integer
                Dim bottomTitleBegin As Short
                Dim bottomTitleEnd As Short
                currentSheetIndex = CType(beginSheetIndex, Short)
                firstRowIndex = 1
                cell.PrintGetBottomTitle(bottomTitleBegin, bottomTitleEnd)

                Dim usedBeginIndex As Integer
                Dim k As Integer
                Dim detailName As String

                Dim sort As Integer
                ' sort holds the number of second-class items (sort 20 or 30). The code expects
                ' those items to be the last rows of detailUsed, because rows 0..n-1-sort are
                ' treated as first-class.
                detailUsed.DefaultView.RowFilter = " sort in (20,30) "
                sort = detailUsed.DefaultView.Count
                usedBeginIndex = 9
                ' With n items and s second-class items, this inserts n+s columns: one per
                ' first-class item, one first subtotal, two (quantity, amount) per second-class
                ' item and one second subtotal. For example, n=5 and s=2 gives 7 columns.
                cell.InsertCol(usedBeginIndex, detailUsed.Rows.Count - 2 + sort + 2, 0)

                '画第一个sheet
                ReportCommon.ReportGetTableProperty(cell, currentSheetIndex, pageRowCount, sheetRowHeight, leftColIndex, tableHeadBeginRowIndex, titles, colsWidth, True)
                ' pageIndex is never assigned and stays 0, so only the first page's header and
                ' footer rows are filled.
                ReportCommon.ReportFillHeadBotton(_module, cell, currentSheetIndex, Nothing, pageIndex * pageRowCount + 1, pageIndex * pageRowCount + tableHeadBeginRowIndex, pageIndex * pageRowCount + tableHeadBeginRowIndex + sheetRowHeight, (pageIndex + 1) * pageRowCount)

                ' Row tableHeadBeginRowIndex-3 is the top header row. For n=5 and s=2, "一类费用"
                ' spans columns 8 through 11 (items plus subtotal) and "二类费用" spans columns 12
                ' through 16.
                cell.MergeCells(usedBeginIndex - 1, tableHeadBeginRowIndex - 3, detailUsed.Rows.Count - 1 - sort + usedBeginIndex - 1 + 1, tableHeadBeginRowIndex - 3)

                cell.SetCellString(usedBeginIndex - 1, tableHeadBeginRowIndex - 3, 0, "一类费用")
                cell.MergeCells(detailUsed.Rows.Count - 1 - sort + usedBeginIndex + 1, tableHeadBeginRowIndex - 3, detailUsed.Rows.Count - 1 + usedBeginIndex + sort - 1 + 2, tableHeadBeginRowIndex - 3)
                cell.SetCellString(detailUsed.Rows.Count - 1 - sort + usedBeginIndex + 1, tableHeadBeginRowIndex - 3, 0, "二类费用")

                ' First-class items go to columns 8 to n-s+7. Each name is merged down across the
                ' two lower header rows.
                For j = 0 To detailUsed.Rows.Count - 1 - sort
                    cell.SetCellString(j + usedBeginIndex - 1, tableHeadBeginRowIndex - 2, 0, CType(detailUsed.Rows(j).Item("name"), String))
                    cell.MergeCells(j + usedBeginIndex - 1, tableHeadBeginRowIndex - 2, j + usedBeginIndex - 1, tableHeadBeginRowIndex - 1)
                Next
                ' The first-class subtotal column is n-s+8. For n=5 and s=2 that is column 11.
                cell.SetCellString(detailUsed.Rows.Count - 1 - sort + usedBeginIndex - 1 + 1, tableHeadBeginRowIndex - 2, 0, "小计")
                cell.MergeCells(detailUsed.Rows.Count - 1 - sort + usedBeginIndex - 1 + 1, tableHeadBeginRowIndex - 2, detailUsed.Rows.Count - 1 - sort + usedBeginIndex - 1 + 1, tableHeadBeginRowIndex - 1)
                k = 0

                ' For the k-th second-class item the name and "数量" go in column n-s+9+2k and "金额"
                ' goes in the next column. The name is merged across both columns. For n=5 and s=2
                ' the pairs are (12,13) and (14,15).
                For j = detailUsed.Rows.Count - 1 - sort + 1 To detailUsed.Rows.Count - 1
                    cell.SetCellString(j + usedBeginIndex - 1 + k * 1 + 1, tableHeadBeginRowIndex - 2, 0, CType(detailUsed.Rows(j).Item("name"), String))
                    cell.SetCellString(j + usedBeginIndex + k * 1 - 1 + 1, tableHeadBeginRowIndex - 1, 0, "数量")
                    cell.SetCellString(j + usedBeginIndex + k * 1 + 1, tableHeadBeginRowIndex - 1, 0, "金额")
                    cell.MergeCells(detailUsed.Rows.Count - sort + usedBeginIndex + k * 2, tableHeadBeginRowIndex - 2, detailUsed.Rows.Count - sort + usedBeginIndex + k * 2 + 1, tableHeadBeginRowIndex - 2)
                    k = k + 1
                Next

                ' The second-class subtotal column is n+s+9. For n=5 and s=2 that is column 16.
                cell.SetCellString(detailUsed.Rows.Count - 1 + usedBeginIndex + sort - 1 + 2, tableHeadBeginRowIndex - 2, 0, "小计")
                cell.MergeCells(detailUsed.Rows.Count - 1 + usedBeginIndex + sort - 1 + 2, tableHeadBeginRowIndex - 2, detailUsed.Rows.Count - 1 + usedBeginIndex + sort - 1 + 2, tableHeadBeginRowIndex - 1)

                cell.ClearArea(1, tableHeadBeginRowIndex, leftColIndex, tableHeadBeginRowIndex + sheetRowHeight, 0, 1)

                ' The template holds sheetRowHeight data rows. Extra rows are added so that every
                ' machine fits below the header.
                If detailTotal.Rows.Count > sheetRowHeight Then
                    Dim addRowCount As Integer
                    Dim extraRow As Integer
                    Dim addRow As Integer
                    extraRow = 0
                    addRow = 0
                    addRowCount = 0
                    ' For a height of 20 and 45 machines, the quotient is 2 and the remainder is
                    ' 5, so 40 rows are added (60 in total). For 40 machines the remainder is 0
                    ' and 20 rows are added (40 in total).
                    addRow = System.Math.DivRem(detailTotal.Rows.Count, sheetRowHeight, extraRow)

                    If extraRow = 0 Then
                        addRowCount = detailTotal.Rows.Count - sheetRowHeight
                    Else
                        addRowCount = sheetRowHeight * addRow
                    End If
                    cell.InsertRow(tableHeadBeginRowIndex + 1, addRowCount, currentSheetIndex)
                End If

                pv.setPB(detailTotal.Rows.Count, 0)

                beginRowIndex = tableHeadBeginRowIndex
                ' rowno2 starts at the header row, so rowno2 - tableHeadBeginRowIndex gives the
                ' running sequence numbers 1, 2, 3…
                Dim rowno2 As Integer = tableHeadBeginRowIndex
                Dim bIsFixed As Boolean = False
                Dim drv As DataRow
                Dim str As String
                For Each drv In detailTotal.Rows
                    ' On cancel the loop stops and the rows written so far stay in place. The
                    ' method still returns True.
                    If pv.PBAdd(1) Then '如果操作中断
                        Exit For
                    End If
                    str = CStr(drv("gljcode"))
                    estr = "exec PR_Report_PriceMachineDetail_SelectAll @gljcode"

                    ' The limit-price option only changes which per-machine procedure supplies the
                    ' detail amounts and totals.
                    If bUsed = True Then
                        estr = "exec PR_Report_PriceMachineDetail_SelectAll_LimitPrice @gljcode"
                    End If

                    detailPrice = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, estr, New SqlParameter("@gljcode", str)).Tables(0)

                    ' Only rows with orderSecond 1 or 3 get a sequence number. Any other row
                    ' leaves column 1 blank and does not advance the count.
                    If drv("orderSecond") = 1 Or drv("orderSecond") = 3 Then
                        rowno2 = rowno2 + 1
                        bIsFixed = False
                    Else
                        bIsFixed = True
                    End If

                    If bIsFixed Then
                        cell.SetCellString(1, beginRowIndex, 0, "")
                    Else
                        cell.SetCellDouble(1, beginRowIndex, 0, rowno2 - tableHeadBeginRowIndex)
                    End If
                    cell.SetCellString(2, beginRowIndex, 0, CStr(str))
                    cell.SetCellString(3, beginRowIndex, 0, CStr(drv("belt")))
                    cell.SetCellString(4, beginRowIndex, 0, CStr(drv("name")))
                    cell.SetCellString(5, beginRowIndex, 0, CStr(drv("unit")))
                    ' Formatting with ".00" and converting back rounds the price to two decimals
                    ' before it is written.
                    cell.SetCellDouble(6, beginRowIndex, 0, CDbl(Format(drv("price"), ".00")))
                    cell.SetCellDouble(7, beginRowIndex, 0, CDbl(Format(drv("Limitprice"), ".00")))
                    Dim jj As Integer
                    jj = 0
                    Dim first As Double
                    Dim second As Double
                    first = 0
                    second = 0
                    ' For each machine this walks every detail item. It looks up the machine's
                    ' price row for the item and places the values in the columns the header loops
                    ' gave that item.
                    For j = 0 To detailUsed.Rows.Count - 1

                        detailName = CStr(detailUsed.Rows(j).Item("code"))
                        detailPrice.DefaultView.RowFilter = "detailCode = '" & detailName & "'"
                        ' A cell is written only when exactly one price row matches. Zero or
                        ' duplicate matches leave the cell empty and add nothing to the subtotals.
                        If detailPrice.DefaultView.Count = 1 Then
                            Dim amount As Double
                            Dim total As Double
                            total = detailPrice.DefaultView(0).Item("total")
                            amount = detailPrice.DefaultView(0).Item("amount")
                            ' A first-class item writes only its total. A second-class item writes
                            ' its amount and its total into its column pair, and only the total
                            ' adds to the second subtotal.
                            If j <= detailUsed.Rows.Count - 1 - sort Then
                                If total > 0 Then
                                    cell.SetCellDouble(j + usedBeginIndex - 1, beginRowIndex, 0, Format(total, "0.00"))
                                    first = first + total
                                End If
                            Else
                                If amount > 0 Then
                                    cell.SetCellDouble(detailUsed.Rows.Count - sort + usedBeginIndex + jj * 2, beginRowIndex, 0, Format(amount, "0.00"))
                                End If
                                If total > 0 Then
                                    cell.SetCellDouble(detailUsed.Rows.Count - sort + usedBeginIndex + jj * 2 + 1, beginRowIndex, 0, Format(total, "0.00"))
                                    second = second + total
                                End If
                            End If

                        End If
                        ' jj advances only after a second-class item, so jj equals that item's k
                        ' from the header loop and the values land under the matching header.
                        If j > detailUsed.Rows.Count - 1 - sort Then
                            jj = jj + 1
                        End If
                        ' Both subtotals are rewritten on every pass. After the last detail item
                        ' they hold the full sums for the row.
                        cell.SetCellDouble(detailUsed.Rows.Count - 1 - sort + usedBeginIndex - 1 + 1, beginRowIndex, 0, Format(first, "0.00"))
                        cell.SetCellDouble(detailUsed.Rows.Count - 1 + usedBeginIndex + sort - 1 + 2, beginRowIndex, 0, Format(second, "0.00"))
                    Next

                    beginRowIndex = beginRowIndex + 1
                Next

                ' This clears only the local ByVal parameter. The caller's reference to the
                ' control is unaffected.
                cell = Nothing
                retValue = True
            Catch ex As Exception
                ' Any fill error returns False. The progress window is closed before the message.
                retValue = False
                pv.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
            End Try
            ' Also runs after the inner Catch has already closed the window, so Close is called a
            ' second time on that path.
            pv.Close()
            pv = Nothing
            Return retValue
        Catch ex As Exception
            ' Catches errors raised before the fill section, such as a failed query. The Function
            ' then ends without a Return and yields False.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try
    End Function

    ''' <summary>
    ''' Returns True so the report is marked as having a format option, which SetReportFormat
    ''' handles.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Asks the question every time it is called, and stores "1" for Yes and "0" for No. This value
    ''' is what WriteWorkSheet reads, so it then skips its own prompt.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim strOption As String = "0"
        If MessageBox.Show("按照限价输出报表?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            strOption = "1"
        End If
        Me.SaveOptionAddPar(strOption)
        Return True
    End Function
End Class

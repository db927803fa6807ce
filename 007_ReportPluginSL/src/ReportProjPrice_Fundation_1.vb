' Builds a unit-price analysis report on a cell-grid sheet, one template block per unit price.
' WriteWorkSheet loads stored options (running SetReportFormat first if none exist) and gathers
' price rows from a stored procedure plus a query. It lets the user pick which prices to print,
' then copies the template block for each, fills its header and footer, and writes the analysis
' rows with their detail rows below. ReportFillHeadBottonOther resolves three header placeholders,
' and FillCellData writes one detail row and reports which columns hold unit and amount. The
' dtMemo field is a per-run cache: WriteWorkSheet resets it and FillCellData loads it on first
' need.
Imports System.Windows.Forms
Imports LordaTor
Imports ZalbeRex
Imports ZalbeRex.Static
Imports ZalbeRex.DataAccess.PrjReport
Imports VbLibrary

Public Class ReportProjPrice_Fundation_1
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

    ''' <summary>
    ''' Memo lookup table shared with FillCellData. It is cleared at the start of each
    ''' WriteWorkSheet run, loaded by the first memo column written, and then only re-filtered by
    ''' price id and row name.
    ''' </summary>
    Private dtMemo As DataTable
    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.11、建筑工程单价分析表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_建筑工程单价分析表_1.cll"
        End Get
    End Property

    ''' <summary>
    ''' Fills one block per selected unit price on beginSheetIndex. Returns True on normal
    ''' completion; an exception returns False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try

            ' Held for the whole run. It is released in the outer Finally even after an exception.
            _module.LockConnection()

            ' Receives the column indexes returned by FillCellData: slot 0 is unit and slot 1 is
            ' amount. Only the last detail row's result survives, and it stays at zeros if no
            ' detail row is written. The Finally block uses it to blank rate cells.
            Dim intCol(2) As Integer 'Fee.Rate:userRemark
            dtMemo = Nothing 'memo

            '----------------
            'This is an error point. Must set report format.
            Dim opt As Object = LoadOption() '读取界面存储选项

            ' With no stored option, SetReportFormat shows the format dialog and saves a choice,
            ' so the second LoadOption finds one.
            If opt Is Nothing Then '如果报表没设置，有默认选项
                Me.SetReportFormat()
                opt = LoadOption()
            End If

            Dim optFr As option_report.frm_option = opt
            Dim reports As Short

            ' reports stays 0 unless the option's report flag is set, and it becomes the first
            ' argument of PR_Report_ProjPrice.
            If optFr.report Then
                reports = 1
            End If
            Dim IsEndsTotal As Boolean = False
            IsEndsTotal = optFr.isEndTotal


            '----------------
            '中间计算列
            Dim strSql As String = " exec PR_Report_ProjPrice  " & reports & ",'',1"
            ' dtTotal starts as the procedure's first result table. Rows from the query below are
            ' appended to it, so the selection dialog and the main loop see both sets.
            Dim dtTotal As DataTable = DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)

            ' Picks prices with pricesort 4 that have a matching ItemFetchFeeSort row. It fills
            ' code and amount with fixed values and repeats unit as deunit so the header
            ' placeholder {deunit} resolves for these rows too.
            strSql = "SELECT " & _
            "c.pricecode as pricecode ,  c.priceid,c.feesortID, ''as code, c.name" & _
            ",c.unit ,0 as amount,c.price ,c.constructplan , c.unit as deunit  " & _
            " FROM   ItemFetchFeeSort A,  ProjPrice C " & _
            " where   A.feesortid = c.feesortid  and c.pricesort=4 " & _
            "order by c.pricecode "

            Dim dtFee As DataTable = DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)
            Dim i As Integer
            For i = 0 To dtFee.Rows.Count - 1
                dtTotal.ImportRow(dtFee.Rows(i))
            Next

            Dim selectedRows As ArrayList
            ' Returns the chosen priceid values. An empty list means "print all", as the check
            ' inside the loop shows.
            Dim frmSel As New frmReportPriceSel(dtTotal)
            frmSel.ShowDialog()
            selectedRows = frmSel._selected
            frmSel.Dispose()

            ' Progress form for the loop. A True return from PBAdd ends the loop early, and the
            ' blocks already written are kept.
            Dim fr As New frmReportPB()
            fr.Show()
            Dim reportNum As Integer
            Dim HeadRowHigh As Integer
            Dim blnFilled As Boolean = True
            Try

                Dim FirstBlankRow As Integer

                Dim BottonRowHigh As Integer
                Dim HeadColumnHigh As Integer
                Dim ColCount As Integer
                Dim strFiled() As String
                Dim intNumberDigital() As Integer
                ' Reads the template block's layout from the sheet. Going by the offsets below,
                ' HeadRowHigh is the height of one whole block, ColCount the header row count,
                ' BottonRowHigh the detail-area row count, HeadColumnHigh the column count, and
                ' strFiled/intNumberDigital the field name and decimal digits per column.
                ReportCommon.ReportGetTableProperty(cell, beginSheetIndex, HeadRowHigh, BottonRowHigh, HeadColumnHigh, ColCount, strFiled, intNumberDigital, True)
                fr.setPB(dtTotal.Rows.Count, 0)

                Dim blneDeuScale As Boolean = False
                ' A stored "0" or "1" is used silently. Any other value asks the question once and
                ' saves the answer, so later runs don't ask again.
                Dim str As String = Me.GeteOptionAddPar()
                If str = "0" Then
                    blneDeuScale = False
                ElseIf str = "1" Then
                    blneDeuScale = True
                Else
                    Dim rst As MsgBoxResult = MessageBox.Show("费率部分显示取费基础?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    If rst = MsgBoxResult.Yes Then
                        str = "1"
                        blneDeuScale = True
                    Else
                        str = "0"
                        blneDeuScale = False
                    End If
                    SaveOptionAddPar(str)
                End If

                For Each dtr As DataRow In dtTotal.Rows
                    If fr.PBAdd(1) Then
                        Exit For
                    End If
                    Dim priceid As Integer = dtr("priceid")
                    ' Skips a price only when a selection exists and does not contain this
                    ' priceid.
                    If (selectedRows.Count <= 0 OrElse selectedRows.IndexOf(priceid) >= 0) = False Then
                        Continue For
                    End If

                    Dim dt As DataTable
                    Dim dtRation As DataTable

                    Dim gljmemoRet As New Hashtable
                    Dim feesortid As Integer = dtr("FeesortId")
                    Dim rpt As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                    rpt.TheModule = _module
                    rpt.FeeSortID = feesortid
                    ' Produces dt (analysis rows), dtRation (detail rows) and gljmemoRet.
                    ' gljmemoRet maps an analysis row's name to either a GljSort list for the
                    ' detail filter or a FetchFeeType name.
                    rpt.GenPriceReportTable(priceid, dt, dtRation, gljmemoRet)
                    ' Passing -1 and True lays down a new block. The offsets below use reportNum
                    ' as it stands after this call. Example: with HeadRowHigh 20, ColCount 5,
                    ' BottonRowHigh 10 and reportNum 1, the header spans rows 21–25, the detail
                    ' area starts at row 25 and the footer spans 35–40.
                    ReportCommon.InsertCopy(cell, beginSheetIndex, reportNum, -1, HeadRowHigh, BottonRowHigh, ColCount, HeadColumnHigh, True)
                    ' The local filler handles {deunit}, {DECODE} and {DECODEANDNUM}. Both fillers
                    ' get the same header and footer row ranges.
                    ReportFillHeadBottonOther(_module, cell, beginSheetIndex, dtr, reportNum * HeadRowHigh + 1, reportNum * HeadRowHigh + ColCount, reportNum * HeadRowHigh + ColCount + BottonRowHigh, (reportNum + 1) * HeadRowHigh)
                    Call ReportCommon.ReportFillHeadBotton(_module, cell, beginSheetIndex, dtr, reportNum * HeadRowHigh + 1, reportNum * HeadRowHigh + ColCount, reportNum * HeadRowHigh + ColCount + BottonRowHigh, (reportNum + 1) * HeadRowHigh)
                    FirstBlankRow = reportNum * HeadRowHigh + ColCount
                    ' Empties the detail area of the new block, BottonRowHigh rows from
                    ' FirstBlankRow across the template's columns, before rows are written into
                    ' it.
                    cell.ClearArea(1, FirstBlankRow, HeadColumnHigh, FirstBlankRow + BottonRowHigh - 1, beginSheetIndex, 1)

                    For Each dr As DataRow In dt.Rows

                        ' For percentage rows, amount is replaced by the base (total / amount *
                        ' 100) and price takes the rate. Example: amount 5 and total 20 give
                        ' amount 400 and price 5. A zero rate skips the division and shows amount
                        ' 0.
                        If blneDeuScale AndAlso dr("unit") = "%" Then
                            Dim lnamount As Object = dr("amount")
                            Dim lntotal As Object = dr("total")

                            If lnamount <> 0 Then
                                dr("amount") = lntotal / lnamount * 100
                                dr("price") = lnamount
                            Else
                                dr("amount") = 0
                                dr("price") = lnamount
                            End If
                        End If

                        ' Only rows flagged ISSHOW are printed. A SemiPrice row prints no line of
                        ' its own, only its detail rows, and each printed line inserts one row and
                        ' advances FirstBlankRow.
                        If dr("ISSHOW") = True Then
                            Dim gljmemo As String = gljmemoRet.Item(dr("name"))
                            If gljmemo <> FetchFeeType.SemiPrice.ToString() Then
                                ReportCommon.InsertCopy(cell, beginSheetIndex, reportNum, FirstBlankRow, HeadRowHigh, BottonRowHigh, ColCount, HeadColumnHigh, False)
                                ReportCommon.FillCellData(cell, beginSheetIndex, dr, FirstBlankRow, HeadColumnHigh, strFiled, intNumberDigital)
                                FirstBlankRow += 1
                            End If

                            Dim strCodes() As String = Nothing
                            ' The space-separated UserCode of a SemiPrice row supplies codes to
                            ' its detail rows by position.
                            If gljmemo = FetchFeeType.SemiPrice.ToString() Then
                                strCodes = CStr(dr("UserCode")).Split(" "c)
                            End If
                            ' Detail rows are printed for any non-empty memo except
                            ' OtherConstantFees, filtered by the memo text as a GljSort list. The
                            ' loop reuses the method-level i.
                            If gljmemo <> "" And gljmemo <> FetchFeeType.OtherConstantFees.ToString() Then
                                '输出费用行
                                dtRation.DefaultView.RowFilter = "GljSort in (" + gljmemo + ")"
                                For i = 0 To dtRation.DefaultView.Count - 1
                                    '输出工料
                                    If gljmemo = FetchFeeType.SemiPrice.ToString() AndAlso i < strCodes.Length Then
                                        ' The code is written back into the dtRation row itself.
                                        ' Detail rows past the number of codes keep their own
                                        ' UserCode.
                                        dtRation.DefaultView(i).Row("UserCode") = strCodes(i)
                                    End If
                                    ReportCommon.InsertCopy(cell, beginSheetIndex, reportNum, FirstBlankRow, HeadRowHigh, BottonRowHigh, ColCount, HeadColumnHigh, False)
                                    ' The class's own FillCellData is used here, not
                                    ' ReportCommon's, because it fills memo columns and returns
                                    ' the unit and amount columns kept in intCol.
                                    intCol = FillCellData(cell, beginSheetIndex, dtRation.DefaultView(i).Row, FirstBlankRow, HeadColumnHigh, strFiled, intNumberDigital, priceid)
                                    FirstBlankRow += 1
                                Next
                            End If
                        End If
                    Next

                    ' Moves the total line to the last row of the detail area. This runs only when
                    ' the written rows have not already reached that row.
                    If IsEndsTotal Then
                        If FirstBlankRow <= reportNum * HeadRowHigh + ColCount + BottonRowHigh - 1 Then
                            ' The default total column is the sheet's column count. It is replaced
                            ' by the index of the field named TOTAL, compared without brackets and
                            ' case-insensitively.
                            Dim TotalCol = cell.GetCols(beginSheetIndex)
                            For i = 0 To strFiled.Length - 1
                                If strFiled(i) IsNot Nothing AndAlso strFiled(i).Replace("[", "").Replace("]", "").ToUpper().Equals("TOTAL") Then
                                    TotalCol = i
                                    Exit For
                                End If
                            Next
                            Dim toCell As Double = 0
                            Dim td As String = "合计"
                            ' Scans upward from the second-to-last detail row to the first,
                            ' looking in column 2 for one of four label texts. The found row's
                            ' value is taken and the row cleared. Example: reportNum 0, ColCount 5
                            ' and BottonRowHigh 10 scan rows 13 down to 5 and write to row 14.
                            For j As Integer = reportNum * HeadRowHigh + ColCount + BottonRowHigh - 2 To reportNum * HeadRowHigh + ColCount Step -1
                                td = cell.GetCellString(2, j, beginSheetIndex).Replace(" ", "")
                                If td.Equals("合计") Or td.Equals("单价合计") Or td.Equals("建筑工程单价") Or td.Equals("安装工程单价") Then
                                    toCell = cell.GetCellDouble(TotalCol, j, beginSheetIndex)
                                    cell.ClearArea(0, j, cell.GetCols(beginSheetIndex), j, beginSheetIndex, 1)
                                    Exit For
                                Else
                                    td = "合计"
                                End If
                            Next
                            ' If no label was found, this writes 0 under the default label text.
                            cell.SetCellDouble(TotalCol, reportNum * HeadRowHigh + ColCount + BottonRowHigh - 1, beginSheetIndex, toCell)
                            cell.SetCellString(2, reportNum * HeadRowHigh + ColCount + BottonRowHigh - 1, beginSheetIndex, td)
                        End If
                    End If
                    FirstBlankRow += 1

                Next

            Catch ex As Exception
                ' A failure inside the fill loop still runs the Finally below, and the method then
                ' returns False through blnFilled.
                blnFilled = False
                fr.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Try
                    ' Scans every row of sheet 0. Where the unit column is blank or holds the
                    ' fixed unit text and the amount column holds exactly 100, the amount cell is
                    ' blanked. Errors here are swallowed.
                    For i = 0 To cell.GetRows(0) '隐藏费率列中的空费率行
                        If (cell.GetCellString(intCol(0), i, 0).Trim().Equals("") Or cell.GetCellString(intCol(0), i, 0).Trim().Equals("元")) And cell.GetCellDouble(intCol(1), i, 0) = 100 Then
                            cell.SetCellString(intCol(1), i, 0, "")
                        End If
                    Next
                Catch ex As Exception
                End Try
            End Try
            fr.Close()
            fr = Nothing
            ' Removes rows 1 through HeadRowHigh, the first block on sheet 0, but only when
            ' reportNum is above zero.
            If reportNum > 0 Then cell.DeleteRow(1, HeadRowHigh, 0)
            Return blnFilled
        Catch ex As Exception
            ' An outer failure shows the message and falls through, so the function returns its
            ' default of False.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on every path and releases the lock taken at the start.
            _module.UnLockConnection()
        End Try
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows the format dialog, asks the fee-basis question every time and saves that answer. It
    ''' stores the options only when none existed or they changed.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim opt As Object = LoadOption()
        Dim frm As New frmReportProjPrice()
        With frm
            ' On first setup, the dialog starts with the report flag on and end totals off, and
            ' Cancel is disabled so a choice is always made.
            If opt Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False  '第一次设置报表，不能取消
                .IsendTotal = False
            End If
            .loadSet()
            .ShowDialog()
        End With
        ' Only the three dialog values are copied into the new option object, which is then
        ' compared with the stored one.
        Dim retOpt As New option_report.frm_option()
        retOpt.report = frm.blnReport
        retOpt.dblprice = frm.dblPriceNum
        retOpt.isEndTotal = frm.IsendTotal
        frm.Dispose()
        Dim newOpt As Object = retOpt
        Dim str As String = "0"

        Dim rst As MsgBoxResult = MessageBox.Show("费率部分显示取费基础?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        If rst = MsgBoxResult.Yes Then str = "1"

        SaveOptionAddPar(str)

        If opt Is Nothing OrElse opt.Equals(newOpt) = False Then
            SaveOption(newOpt)
            Return True
        Else
            ' Nothing converts to False for a Boolean return, so an unchanged setup reports False.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Walks the header rows and then the footer rows, columns 1 to one before the sheet's column
    ''' count. In each cell it resolves the first {...} token when that token is one of three names.
    ''' Other tokens are left as they are, and any error ends the walk silently.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try
            Dim row, col As Integer
            Dim strold As String, strDeal As String
            Dim strKeyWord As String

            With cell
                For row = RowHeadBegin To RowBottonEnd
                    ' Jumps over the detail area. Example: with header rows 1–5 and footer rows
                    ' 15–20, the row after 5 becomes 15.
                    If row = (RowHeadEnd + 1) Then
                        row = RowBottonBegin
                    End If
                    For col = 1 To (.GetCols(curSheet) - 1)
                        strold = .GetCellString(col, row, curSheet) & ""
                        strDeal = strold
                        If (InStr(strold, "{") > 0 And InStr(strold, "}") > 0 And InStr(strold, "{") < InStr(strold, "}")) Then
                            ' InStr is 1-based and Substring is 0-based, hence the -1. Example: in
                            ' "ab{deunit}c" the braces sit at 3 and 10, so Substring(2, 8) gives
                            ' "{deunit}".
                            strKeyWord = strold.Substring(InStr(strold, "{") - 1, InStr(strold, "}") - InStr(strold, "{") + 1)
                            If strKeyWord.ToUpper = "{deunit}".ToUpper Then
                                ' Strips the braces and uses the inner name as a column of dtRow,
                                ' which is a deunit column for both row sources.
                                strDeal = Replace(strold, strKeyWord, dtRow(strKeyWord.Substring(1, strKeyWord.Length - 2)))
                            ElseIf strKeyWord.ToUpper = "{DECODE}" Then
                                Dim dtrom As DataTable
                                Dim strsql As String
                                ' Replaces the token with the trimmed ration codes linked to this
                                ' price, joined by commas. With no linked rations it becomes
                                ' empty.
                                strsql = "select A.rationcode , B.amount " & _
                                " from ProjRation A, ProjPriceAndRation B " & _
                                " where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                dtrom = DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strsql).Tables(0)
                                Dim strtemp As String = ""
                                Dim dtRtemp As DataRow
                                Dim strsmall As String
                                For Each dtRtemp In dtrom.Rows
                                    strsmall = Microsoft.VisualBasic.Trim(dtRtemp(0))
                                    strtemp = strtemp & "," & strsmall
                                Next
                                ' Drops the leading comma that the join loop puts before the first
                                ' code.
                                If Len(strtemp) > 0 Then strtemp = Microsoft.VisualBasic.Right(strtemp, strtemp.Length - 1)
                                strDeal = Replace(strold, strKeyWord, strtemp)
                            ElseIf strKeyWord.ToUpper = "{DECODEANDNUM}" Then
                                Dim dtrom As DataTable
                                Dim strsql As String
                                strsql = "select A.rationcode , B.amount " & _
                                " from ProjRation A, ProjPriceAndRation B " & _
                                " where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                dtrom = DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strsql).Tables(0)
                                Dim strtemp As String = ""
                                Dim dtRtemp As DataRow
                                Dim strsmall As String
                                For Each dtRtemp In dtrom.Rows
                                    strsmall = Microsoft.VisualBasic.Trim(dtRtemp(0))
                                    ' Each entry becomes code*amount with the amount parsed by
                                    ' Val, for example "A1*2.5,B2*1".
                                    strtemp = strtemp & "," & strsmall & "*" & Val(Microsoft.VisualBasic.Trim(dtRtemp(1) & ""))
                                Next
                                If Len(strtemp) > 0 Then strtemp = Microsoft.VisualBasic.Right(strtemp, strtemp.Length - 1)
                                strDeal = Replace(strold, strKeyWord, strtemp)
                            End If

                        End If
                        ' Writes only cells whose text actually changed.
                        If strold <> strDeal Then
                            .SetCellString(col, row, curSheet, strDeal)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Field names are wrapped in one character on each side, e.g. [unit]. Returns the column of
    ''' unit in slot 0 and amount in slot 1, or -1 when absent. A field DtRow lacks is skipped.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()
        ' Three slots, both column slots starting at -1. An exception partway through still
        ' returns the columns found before it.
        Dim retCol(2) As Integer
        retCol(0) = -1
        retCol(1) = -1
        Try
            Dim strFile As String
            Dim strValue As String
            Dim dblNumber As Decimal
            Dim strFormat As String

            With cell
                For col As Integer = 1 To ColCount
                    ' Field entries of two characters or fewer are skipped. Longer ones lose their
                    ' first and last character to give the column name.
                    If strFiled(col).Length > 2 Then
                        strFile = strFiled(col).Substring(1, strFiled(col).Length - 2)
                        If strFile = "unit" Then retCol(0) = col
                        If strFile = "amount" Then retCol(1) = col
                        If strFile = "memo" Then
                            ' The memo query runs at most once per report run and covers every
                            ' price. Later calls only change the view filter.
                            If dtMemo Is Nothing Then
                                Dim str As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , (select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine  union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, str).Tables(0)
                            End If
                            ' Matches on price id and the row's name, with single quotes doubled
                            ' for the filter syntax. The first match's memo is written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & (DtRow("name") & "").Replace("'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(col, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                            End If
                        Else
                            If DtRow.Table.Columns.Contains(strFile) AndAlso DtRow.Item(strFile) IsNot DBNull.Value Then
                                ' A numeric value in a column with digits set is written only when
                                ' positive, so zero and negatives leave the cell blank. Anything
                                ' else is written as text.
                                If IsNumeric(DtRow.Item(strFile)) And intNumDigital(col) > 0 Then
                                    If DtRow.Item(strFile) > 0 Then
                                        dblNumber = CDec(DtRow.Item(strFile))
                                        strFormat = New String("0", intNumDigital(col))
                                        ' Rounds through a format string. Example: 12.3456 with 2
                                        ' digits becomes "12.35" and then 12.35.
                                        dblNumber = CDec(Format(dblNumber, "#." + strFormat))
                                        .SetCellDouble(col, curRow, curSheet, dblNumber)
                                    End If
                                Else
                                    strValue = DtRow.Item(strFile)
                                    .SetCellString(col, curRow, curSheet, strValue)
                                End If
                            End If
                        End If
                    End If
                Next
            End With

        Catch ex As Exception
        End Try
        Return retCol
    End Function


End Class

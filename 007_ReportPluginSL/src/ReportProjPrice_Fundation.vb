' Builds the construction-work unit-price analysis report in a Cell control workbook, with several
' prices side by side on each page. WriteWorkSheet loads the saved report option, showing
' SetReportFormat's dialog first if none is saved. It then queries the price list, lets the user
' pick prices, and buffers their analysis tables until the page holds the configured number of
' prices or the list ends. At each page flush, getSpecialTable and ChangeORinsertRows merge the
' buffered tables into one with amount_N/total_N columns. ReportFillHeadBottonOther fills the
' header placeholders, and FillCellData writes the detail lines, using PageMemoPriceId to choose
' whose memo appears.
Imports System.Windows.Forms
Imports ZalbeRex.PrjModule
Imports VbLibrary.DataLayer
Public Class ReportProjPrice_Fundation
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase
    Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    ''' <summary>
    ''' Memo rows are loaded by the first memo column FillCellData meets and reused for every later
    ''' line. WriteWorkSheet sets this to Nothing at the start, so each run reads the memos again.
    ''' </summary>
    Private dtMemo As DataTable

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.11_浙江、建筑工程单价分析表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_建筑工程单价分析表.cll"
        End Get
    End Property
    ''' <summary>
    ''' Returns True when the sheet is written. Any exception is shown in a message box and the
    ''' method returns False. The connection stays locked for the whole run and is unlocked in the
    ''' outer Finally, even on failure.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim sheetCount, i, sheetIndex, DataEndRow, HeadRowBegin, HeadRowEnd, BottomRowBegin, BottomRowEnd, BottomRowCount, RowNum As Integer
        Dim RowHeadBegin, RowHeadEnd As Integer
        Dim BeginSheetIndexOfPage As Integer
        Dim FormatList() As String
        Dim numList() As Integer
        Dim i_TargetRowBegin, i_TargetRowEnd As Integer
        Dim isSuccess As Boolean
        Dim dt, dtWorkOption As DataTable
        Dim report_option As Integer
        Dim Rows, Cols As Integer
        Dim _selected As ArrayList
        Dim _indexs() As Integer

        Const sheetPirceCount As Integer = 10
        Try

            Me._module.LockConnection()

            Dim _pb As frmReportPB
            Dim reation_num As Integer = 1
            dtMemo = Nothing
            Dim dtReationTable As DataTable
            Dim dtAmmountTable As DataTable
            Dim dtReation As DataTable
            Dim IsAddDtRow As Boolean
            Dim dtprojPrice As Short = 2
            Dim dtReatonNum() As Integer
            Dim PriceId As Integer
            Dim curRow As Integer
            Dim dtRow() As DataRow
            Dim i_priceNum As Integer
            Dim row As DataRow
            Dim curSheet As Short
            Dim report_price As Object
            Dim option1 As option_report.frm_option
            Dim Isreport As Short
            Dim prj_price_op As Object
            Dim SQL As String
            Dim FeeSql As String
            Dim dtTempFeeSort As DataTable

            Dim dtAllmaterial As DataTable

            ' If no option is saved, the format dialog runs once and the option is loaded again.
            ' This assumes the dialog saved an option, because option1 is used without another
            ' check.
            report_price = LoadOption()

            If report_price Is Nothing Then
                SetReportFormat()
                report_price = LoadOption()
            End If
            option1 = CType(report_price, option_report.frm_option)

            ' Isreport stays 0 unless the option's report flag is set. The value is passed to the
            ' stored procedure and also decides whether repeated price ids are ignored below.
            If option1.report = True Then   'true 标底报表  false 工程量清单综合单价分析报表
                Isreport = 1
            End If
            ' dtprojPrice is the number of prices per page. It sizes every per-slot array below,
            ' for example 3 gives slots 0 to 2.
            dtprojPrice = option1.dblprice

            Dim dtAmmountTable_change_total_frm(dtprojPrice - 1) As DataTable
            Dim dtAmmountTable_change_total_bas(dtprojPrice - 1) As DataTable
            Dim TempRowsDatas(dtprojPrice - 1) As DataRow

            ' This is sized to match the array FillCellData returns (PpriceNum + 2 entries),
            ' because that result is assigned to it.
            Dim arrindex(dtprojPrice + 1) As Integer
            SQL = " exec PR_Report_ProjPrice  " & Isreport & ",'',1"
            dtAllmaterial = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, SQL).Tables(0)
            ' Fee-sort prices (pricesort 4) are appended after the procedure's rows in pricecode
            ' order. ImportRow copies values only into columns the first table already has by
            ' name.
            FeeSql = "SELECT c.pricecode as pricecode ,  c.priceid,c.feesortID, ''as code, c.name,c.unit ,0 as amount,c.price ,c.constructplan , c.unit as deunit   FROM " & _
                "  ItemFetchFeeSort A, " & _
                " ProjPrice C  where   A.feesortid = c.feesortid  and c.pricesort=4 order by c.pricecode "
            dtTempFeeSort = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, FeeSql).Tables(0)
            Dim iRowAllMaterial As Integer
            For iRowAllMaterial = 0 To dtTempFeeSort.Rows.Count - 1
                dtAllmaterial.ImportRow(dtTempFeeSort.Rows(iRowAllMaterial))
            Next
            ' An empty selection means every row is reported. Otherwise only the picked price ids
            ' are used.
            Dim frmPriceSel As New frmReportPriceSel(dtAllmaterial)
            frmPriceSel.ShowDialog()
            _selected = frmPriceSel._selected
            frmPriceSel.Dispose()

            _pb = New frmReportPB
            _pb.Show()

            Try
                With cell

                    curSheet = CType(beginSheetIndex, Short)
                    ' Fills the layout locals used below. RowNum serves as the page height in
                    ' rows, DataEndRow and HeadRowEnd as offsets inside a page, FormatList as the
                    ' per-column {field} tokens and numList as the per-column decimal digits.
                    ReportCommon.ReportGetTableProperty(cell, curSheet, RowNum, HeadRowEnd, Cols, DataEndRow, FormatList, numList, True)

                    _pb.setPB(dtAllmaterial.Rows.Count, 0)


                    Dim arrIDs As New ArrayList
                    Dim PageReationAnanmoun As New Hashtable()
                    Dim PagePriceIds(dtprojPrice - 1) As Integer
                    Dim AddRow As Boolean = True
                    Dim arridx As Integer = 0
                    For i = 0 To dtAllmaterial.Rows.Count - 1
                        row = dtAllmaterial.Rows(i)
                        ' When PBAdd returns True the loop stops, and any prices still buffered
                        ' for the current page are not written.
                        If _pb.PBAdd(1) Then Exit For
                        PriceId = row("priceid")

                        If (_selected.Count > 0) AndAlso _selected.IndexOf(PriceId) < 0 AndAlso i < dtAllmaterial.Rows.Count - 1 Then Continue For '选择性显示内容


                        ' When Isreport is 0, only the first occurrence of a PriceId is analysed
                        ' and later duplicates are ignored.
                        If Isreport = 0 Then
                            If arrIDs.Contains(PriceId) Then
                                AddRow = False
                            Else
                                arrIDs.Add(PriceId)
                                AddRow = True
                            End If
                        Else
                            AddRow = True
                        End If
                        If (_selected.Count > 0) AndAlso _selected.IndexOf(PriceId) < 0 Then AddRow = False
                        If AddRow = True Or _
                         i = dtAllmaterial.Rows.Count - 1 Then
                            ' A new hashtable is made on every pass, and its entries are copied
                            ' into the page map used at flush time.
                            Dim TmpAlReationAnanmoun As New Hashtable()
                            If AddRow = True Then
                                ' GenPriceReportTable produces this price's two tables and its
                                ' name-to-GljSort map. The map entries are merged into the page
                                ' map so later lookups cover every price on the page.
                                Dim IN_Feesortid As Integer = row("FeesortId")  '当前行的费用类型ID
                                Dim priceReportInstance As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport '通过操作这个对象来操作报建筑工程单价分析表
                                priceReportInstance.TheModule = Me._module
                                priceReportInstance.FeeSortID = IN_Feesortid
                                priceReportInstance.GenPriceReportTable(PriceId, dtReationTable, dtAmmountTable, TmpAlReationAnanmoun)
                                For Each de As DictionaryEntry In TmpAlReationAnanmoun
                                    PageReationAnanmoun(de.Key) = de.Value
                                Next

                                ' Each price on the page takes the next slot. arridx counts filled
                                ' slots and PagePriceIds records which price sits in each slot for
                                ' memo lookups.
                                dtAmmountTable_change_total_frm(arridx) = dtReationTable
                                dtAmmountTable_change_total_bas(arridx) = dtAmmountTable
                                TempRowsDatas(arridx) = row
                                PagePriceIds(arridx) = PriceId
                                arridx += 1
                            End If
                            ' A page is flushed when all slots are filled, or at the last row if
                            ' any slot holds data. Example with 2 slots and prices A, B, C: A and
                            ' B fill a page and are flushed, then C alone is flushed at the end
                            ' with slot 1 left empty.
                            If arridx = dtprojPrice Or _
                        (i = dtAllmaterial.Rows.Count - 1 And arridx > 0) Then
                                arridx = 0
                                ' Slot 0's tables become the merged page tables; the other slots'
                                ' rows are folded into them as amount_N/total_N columns.
                                dtReationTable = getSpecialTable(dtprojPrice, dtAmmountTable_change_total_frm, True)
                                dtAmmountTable = getSpecialTable(dtprojPrice, dtAmmountTable_change_total_bas, False)
                                ' Emptying the slots matters because getSpecialTable stops at the
                                ' first empty slot, so stale tables from the previous page are
                                ' never merged again.
                                For reation_num = 0 To dtprojPrice - 1
                                    dtAmmountTable_change_total_frm(reation_num) = Nothing
                                    dtAmmountTable_change_total_bas(reation_num) = Nothing
                                Next

                                ' The page's rows are added through ReportCommon.InsertCopy before
                                ' its header and footer cells are filled.
                                ReportCommon.InsertCopy(cell, curSheet, BeginSheetIndexOfPage, -1, RowNum, HeadRowEnd, DataEndRow, Cols, True)
                                Dim totherfee As Integer = 0
                                For reation_num = 0 To dtprojPrice - 1

                                    ' On a partly filled last page the first empty slot stops the
                                    ' loop. Header cells from column totherfee + 1 rightward are
                                    ' cleared so unused price columns show no leftover tokens.
                                    If TempRowsDatas(reation_num) Is Nothing Then
                                        Try
                                            cell.ClearArea(totherfee + 1, BeginSheetIndexOfPage * RowNum + 1, cell.GetCols(curSheet) - 1, BeginSheetIndexOfPage * RowNum + DataEndRow - 2, curSheet, 1)
                                        Catch ex As Exception

                                        End Try
                                        Exit For
                                    End If

                                    ' Head rows run from the page's first row to DataEndRow and
                                    ' footer rows from DataEndRow + HeadRowEnd to the next page
                                    ' start. Each call fills only the leftmost token still left in
                                    ' each row, so successive slots reach successive price
                                    ' columns.
                                    totherfee = ReportFillHeadBottonOther(Me._module, cell, curSheet, TempRowsDatas(reation_num), BeginSheetIndexOfPage * RowNum + 1, BeginSheetIndexOfPage * RowNum + DataEndRow, BeginSheetIndexOfPage * RowNum + DataEndRow + HeadRowEnd, (BeginSheetIndexOfPage + 1) * RowNum)
                                    ReportCommon.ReportFillHeadBotton_1(Me._module, cell, curSheet, TempRowsDatas(reation_num), BeginSheetIndexOfPage * RowNum + 1, BeginSheetIndexOfPage * RowNum + DataEndRow, BeginSheetIndexOfPage * RowNum + DataEndRow + HeadRowEnd, (BeginSheetIndexOfPage + 1) * RowNum, totherfee)
                                Next
                                For reation_num = 0 To dtprojPrice - 1
                                    TempRowsDatas(reation_num) = Nothing
                                Next
                                ' Detail lines start right after the page's head block. The block
                                ' is cleared first so template text in it does not remain under
                                ' the written lines.
                                curRow = BeginSheetIndexOfPage * RowNum + DataEndRow
                                .ClearArea(1, curRow, Cols, curRow + HeadRowEnd - 1, curSheet, 1)

                                For Each _row As DataRow In dtReationTable.Rows
                                    If _row("ISSHOW") = True Then
                                        Dim _num As String
                                        ' The value is a comma list of GljSort codes; for example
                                        ' "1,2" filters the amount table to GljSort in (1,2). A
                                        ' name missing from the map gives Nothing, which VB
                                        ' compares equal to "", so that category gets no detail
                                        ' lines. The same happens when the value is the
                                        ' OtherConstantFees name.
                                        _num = PageReationAnanmoun.Item(_row.Item("name"))
                                        If _num <> "" And _num <> ZalbeRex.Static.FetchFeeType.OtherConstantFees.ToString Then
                                            dtAmmountTable.DefaultView.RowFilter = "GljSort in (" & _num & ")"
                                            For j As Integer = 0 To dtAmmountTable.DefaultView.Count - 1
                                                ReportCommon.InsertCopy(cell, curSheet, BeginSheetIndexOfPage, curRow, RowNum, HeadRowEnd, DataEndRow, Cols, False)
                                                ' Memo lookups in FillCellData use the page price
                                                ' that has an amount on this line.
                                                arrindex = FillCellData(cell, curSheet, dtAmmountTable.DefaultView(j).Row, curRow, Cols, FormatList, numList, PageMemoPriceId(dtAmmountTable.DefaultView(j).Row, PagePriceIds, PriceId), dtprojPrice)
                                                curRow = curRow + 1
                                            Next
                                        End If
                                    End If
                                Next

                                ' After all detail lines, each shown summary row from the merged
                                ' table is written as its own line, in table order.
                                For Each _row As DataRow In dtReationTable.Rows
                                    If _row("ISSHOW") = True Then
                                        ReportCommon.InsertCopy(cell, curSheet, BeginSheetIndexOfPage, curRow, RowNum, HeadRowEnd, DataEndRow, Cols, False)
                                        ReportCommon.FillCellData(cell, curSheet, _row, curRow, Cols, FormatList, numList)
                                        curRow = curRow + 1
                                    End If
                                Next
                                ' The page map is emptied so the next page's lookups see only that
                                ' page's prices.
                                PageReationAnanmoun.Clear()
                                curRow = curRow + 1

                            End If
                        End If

                    Next

                End With

            Catch ex As Exception
                _pb.Close()
                Throw
            Finally
                '说明：固定金额项目格式化
                Try
                    With cell
                        Dim FeeRowIndex As Integer
                        ' This handles fixed-amount items. arrindex(0) and arrindex(1) are the
                        ' unit and amount columns reported by the last FillCellData call. On sheet
                        ' 0, any row whose unit is blank or 元 and whose amount is exactly 100 has
                        ' the amount blanked. Errors here are ignored so they cannot hide the main
                        ' result.
                        For FeeRowIndex = 0 To .GetRows(0)
                            If (.GetCellString(arrindex(0), FeeRowIndex, 0).Trim().Equals("") Or .GetCellString(arrindex(0), FeeRowIndex, 0).Trim.Equals("元")) And .GetCellDouble(arrindex(1), FeeRowIndex, 0) = 100 Then
                                .SetCellString(arrindex(1), FeeRowIndex, 0, "")
                            End If
                        Next
                    End With
                Catch ex As Exception
                End Try
            End Try


            _pb.Close()
            _pb = Nothing
            ' When at least one page was placed after the template page, the first RowNum rows of
            ' sheet 0 are removed.
            If BeginSheetIndexOfPage > 0 Then
                cell.DeleteRow(1, RowNum, 0)
            End If

            isSuccess = True
            Return isSuccess
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me._module.UnLockConnection()
        End Try
        Return False
    End Function
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Returns True only when a new option was saved. When nothing is saved yet, the dialog opens
    ''' with the report flag on and Cancel disabled, and its choice is saved. Otherwise the choice
    ''' is saved only if Equals finds it different from the stored option.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim opt As Object = Me.LoadOption
        Dim f As New frmReportProjPrice
        With f
            If opt Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False
            End If
            .loadSet()
            .ShowDialog()
            Dim option1 As New option_report.frm_option
            option1.report = f.blnReport
            option1.dblprice = f.dblPriceNum
            .Dispose()

            Dim optNew As Object = option1

            If opt Is Nothing OrElse Not opt.Equals(optNew) Then
                SaveOption(optNew)
                Return True
            End If
        End With
        Return False
    End Function
    ''' <summary>
    ''' Scans head rows, then jumps from RowHeadEnd + 1 straight to RowBottonBegin, skipping the
    ''' data block. In each row only the leftmost cell with a {…} token is examined, and its first
    ''' token is replaced from the price row or ration data; a cell is written back only if its text
    ''' changed. The return is the token column found in the last scanned row; if a row has none,
    ''' the previous row's column carries over. On an exception the result is Integer's default of
    ''' 0.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, _
  ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer) As Integer
        Dim i, j, ColCount, FeeLastIndex As Integer
        Dim curBegin, curEnd, str As String
        Dim _str As String
        Dim param As String
        Dim dt As DataTable
        Dim strReation As String
        Dim str_num As String
        Dim _str_num As String
        Dim row As DataRow
        Dim dtReation As DataTable
        Dim strRationType As String
        Dim str_RationType As String
        Dim Row_RationType As DataRow
        Dim Sqls As String
        Try
            For i = RowHeadBegin To RowBottonEnd
                If i = RowHeadEnd + 1 Then
                    i = RowBottonBegin
                End If
                If i = RowHeadEnd + 1 Then
                    i = RowBottonBegin
                End If
                For j = 1 To cell.GetCols(curSheet) - 1
                    str_num = cell.GetCellString(j, i, curSheet) & ""
                    _str_num = str_num
                    If (InStr(str_num, "{") > 0 And InStr(str_num, "}") > 0 And _
                        InStr(str_num, "{") < InStr(str_num, "}")) Then
                        ColCount = j
                        Exit For
                    End If
                Next

                'For Fee
                For j = 1 To ColCount
                    str = cell.GetCellString(j, i, curSheet) & ""
                    curEnd = str
                    If (InStr(str, "{") > 0 And InStr(str, "}") > 0 And InStr(str, "{") < InStr(str, "}")) Then

                        curBegin = str.Substring(InStr(str, "{") - 1, InStr(str, "}") - InStr(str, "{") + 1)
                        ' {deunit}, {DECODE} and {DECODEANDNUM} match in any case.
                        If curBegin.ToUpper = "{deunit}".ToUpper Then
                            ' The token's text without braces is used as the column name read from
                            ' the price row.
                            str = Replace(str, curBegin, dtRow(curBegin.Substring(1, curBegin.Length - 2)))
                        ElseIf curBegin.ToUpper = "{DECODE}" Then
                            ' Yields the price's ration codes joined by commas. The leading comma
                            ' is trimmed, and no rations gives an empty string.
                            strReation = ""
                            param = "select A.rationcode , B.amount " & _
                                " from ProjRation A, ProjPriceAndRation B " & _
                                " where   a.rationid=B.rationid and  B.priceid=" & dtRow.Item("priceId")
                            dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, param).Tables(0)
                            For Each row In dt.Rows
                                _str = Trim(CStr(row.Item(0)))
                                strReation = strReation + "," + _str

                            Next
                            If strReation.Length > 0 Then
                                strReation = Right(strReation, strReation.Length - 1)

                            End If
                            str = Replace(str, curBegin, strReation)
                        ElseIf curBegin.ToUpper = "{DECODEANDNUM}" Then
                            ' Like DECODE, but each code carries its amount. For example, rations
                            ' A1 with 2.5 and B2 with 1 give "A1*2.5,B2*1"; a blank amount becomes
                            ' 0 through Val.
                            strRationType = ""
                            Sqls = "select A.rationcode , B.amount " & _
                              " from ProjRation A, ProjPriceAndRation B " & _
                              " where   a.rationid=B.rationid and  B.priceid=" & dtRow.Item("priceId")
                            dtReation = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, Sqls).Tables(0)
                            For Each Row_RationType In dtReation.Rows
                                str_RationType = Trim(CStr(Row_RationType.Item(0)))
                                strRationType = strRationType + "," + str_RationType + "*" + CStr(Val(Trim(Row_RationType.Item(1) & "")))
                            Next
                            If strRationType.Length > 0 Then
                                strRationType = Right(strRationType, strRationType.Length - 1)
                            End If
                            str = Replace(str, curBegin, strRationType)
                        End If

                    End If

                    If curEnd <> str Then
                        cell.SetCellString(j, i, curSheet, str)
                    End If
                Next


            Next
            Return ColCount
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Writes one detail line, using each column's {field} token to pick a value from DtRow, and
    ''' returns the column positions found. Index 0 holds unit, 1 holds amount, and N holds
    ''' amount_N, taken from the token's last character. Positions not found stay -1, and index
    ''' PpriceNum + 1 stays 0. Exceptions are swallowed, so a failure partway through returns
    ''' whatever was recorded so far.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, _
        ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer, ByVal PpriceNum As Integer) As Integer()
        Dim fldName As String
        Dim strArray(PpriceNum + 1) As Integer
        Dim i, j As Integer
        Dim NumValue As Decimal
        Dim strValue As String
        Dim strFmat As String

        For i = 0 To PpriceNum
            strArray(i) = -1
        Next

        Try
            With cell
                For j = 1 To ColCount
                    If strFiled(j).Length > 2 Then
                        ' Removes the first and last characters, so "{amount_3}" gives amount_3
                        ' and is recorded at index 3.
                        fldName = strFiled(j).Substring(1, strFiled(j).Length - 2)

                        If fldName = "unit" Then
                            strArray(0) = j
                        End If
                        If fldName = "amount" Then
                            strArray(1) = j
                        End If
                        If fldName.StartsWith("amount") And fldName <> "amount" Then
                            strArray(CInt(fldName.Substring(fldName.Length - 1))) = j
                        End If
                        If fldName = "memo" Then
                            '补充说明
                            If dtMemo Is Nothing Then
                                Dim sSql As String = "select b.priceID,a.gljcode,c.name,a.memo" & _
                                    " from ProjRationDetail A  , ProjPriceAndRation B , " & _
                                    "(select gljcode,name from PriceManual " & _
                                    " union select gljcode,name from priceMaterial " & _
                                    " union select gljcode,name from pricemachine " & _
                                    " union select  gljcode,name from priceassort" & _
                                    " union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sSql).Tables(0)
                            End If
                            ' Memos are matched by the chosen price id and the line's name. Single
                            ' quotes in the name are doubled so the filter expression stays valid,
                            ' and only the first match is shown.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(j, curRow, curSheet, CStr(dtMemo.DefaultView(0).Row("memo")))
                            End If
                        Else

                            If DtRow.Table.Columns.Contains(fldName) AndAlso DtRow(fldName) IsNot DBNull.Value Then
                                ' Numbers are written only when the column has a digit count and
                                ' the value is above zero, so zero or negative amounts leave the
                                ' cell blank. Rounding goes through a "#.00"-style format, for
                                ' example 3.14159 with 2 digits becomes 3.14.
                                If IsNumeric(DtRow(fldName)) And intNumDigital(j) > 0 Then
                                    If DtRow(fldName) > 0 Then
                                        NumValue = CDec(DtRow(fldName))
                                        strFmat = New String("0"c, intNumDigital(j))
                                        NumValue = Format(NumValue, "#." & strFmat)
                                        .SetCellDouble(j, curRow, curSheet, NumValue)
                                    End If
                                Else
                                    strValue = DtRow(fldName)
                                    .SetCellString(j, curRow, curSheet, strValue)
                                End If

                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception

        End Try
        Return strArray
    End Function
    ''' <summary>
    ''' Adds amount_k/total_k columns to slot 0's table for k = 2 to PpriceNum, so 3 prices add
    ''' amount_2, total_2, amount_3 and total_3. It then merges each later slot until the first
    ''' empty one and returns slot 0's table itself, changed in place. Slot 0 must hold a table.
    ''' </summary>
    Public Function getSpecialTable(ByVal PpriceNum As Short, ByVal tbArray() As DataTable, ByVal isfrm As Boolean) As DataTable
        Dim i As Integer
        Dim col1 As DataColumn
        For i = 1 To PpriceNum - 1
            col1 = New DataColumn("amount_" & CStr(i + 1), System.Type.GetType("System.Decimal"), "")
            tbArray(0).Columns.Add(col1)
            col1 = New DataColumn("total_" & CStr(i + 1), System.Type.GetType("System.Decimal"), "")
            tbArray(0).Columns.Add(col1)
        Next
        For i = 1 To PpriceNum - 1
            If tbArray(i) Is Nothing Then
                Exit For
            End If
            For j As Integer = 0 To tbArray(i).Rows.Count - 1
                Call ChangeORinsertRows(i, tbArray(i).Rows(j), tbArray(0), isfrm)
            Next

        Next

        Return tbArray(0)
    End Function
    ''' <summary>
    ''' Rows are matched by name, and a match takes this slot's amount and total in the
    ''' amount_N/total_N columns. An unmatched row is added only for amount tables, where "%" rows
    ''' go to the end and all others to the top. Unmatched rows of the summary table are dropped.
    ''' </summary>
    Public Sub ChangeORinsertRows(ByVal PpricenumID As Integer, ByVal dtRow As DataRow, ByRef tbArray As DataTable, ByVal isfrm As Boolean)
        Dim i As Integer
        Dim rw1 As DataRow
        For i = 0 To tbArray.Rows.Count - 1
            If dtRow("name").Equals(tbArray.Rows(i).Item("name")) Then   '对比一下名字是一样，有就改，没有就添加
                tbArray.Rows(i).Item("amount_" & CStr(PpricenumID + 1)) = dtRow("amount")
                tbArray.Rows(i).Item("total_" & CStr(PpricenumID + 1)) = dtRow("total")
                tbArray.Rows(i).AcceptChanges()
                Exit Sub
            End If
        Next
        If Not isfrm Then
            rw1 = tbArray.NewRow()
            rw1.Item("ID") = dtRow("ID")
            rw1.Item("UserCode") = dtRow("UserCode")
            rw1.Item("name") = dtRow("name")
            rw1.Item("unit") = dtRow("unit")
            rw1.Item("amount_" & CStr(PpricenumID + 1)) = dtRow("amount")
            rw1.Item("price") = dtRow("price")
            rw1.Item("total_" & CStr(PpricenumID + 1)) = dtRow("Total")
            rw1.Item("Custom") = dtRow("Custom")
            rw1.Item("GljSort") = dtRow("GljSort")
            If "%".Equals(dtRow("unit")) Then
                tbArray.Rows.Add(rw1)
            Else
                tbArray.Rows.InsertAt(rw1, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the first page price whose amount column has a value on this line, using "amount"
    ''' for slot 0 and "amount_N" for slot N-1. Slots holding 0 are skipped, and fallback is used
    ''' when no slot matches.
    ''' </summary>
    Friend Shared Function PageMemoPriceId(ByVal dr As DataRow, ByVal priceIds() As Integer, ByVal fallback As Integer) As Integer
        For k As Integer = 0 To priceIds.Length - 1
            Dim col As String = "amount"
            If k > 0 Then col = "amount_" & CStr(k + 1)
            If priceIds(k) <> 0 AndAlso dr.Table.Columns.Contains(col) AndAlso dr(col) IsNot DBNull.Value Then Return priceIds(k)
        Next
        Return fallback
    End Function

    Public Sub changedrow(ByVal PpricenumID As Integer, ByRef dtRow As DataRow)
    End Sub
End Class

' Builds the unit-price analysis report for installation works, with price differences and
' owner-supplied materials, in a Cell spreadsheet control. WriteWorkSheet loads the saved option.
' If none exists it first runs SetReportFormat. It then runs stored procedures for the price items
' and their fee detail and lets the user pick items. For each item it copies the template block
' and fills header and bottom placeholders through ReportFillHeadBottonOther and ReportCommon.
' Detail rows are written through FillCellData, which caches memo data in dtMemo. WriteWorkSheet
' clears that cache at the start of each run. The module connection stays locked from the first
' query until Finally.
Imports VbLibrary.DataLayer
Imports option_report
Imports ZalbeRex.[Static]
#Region "安装工程单价分析表(价差、甲供材料)"
Public Class ReportProjPrice_Fix_PriceDiff02
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase
    ''' <summary>
    ''' Memo lookup table of price ID, resource code, name and memo. FillCellData loads it on the
    ''' first "memo" column it meets and filters it for each row afterwards.
    ''' </summary>
    Private dtMemo As DataTable
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    '装入附表名称
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.12_2、安装工程单价分析表(价差、甲供材料)"
        End Get
    End Property
    '装入附表名称
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    '装入模板文件名称
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_安装工程单价分析表_1.cll"
        End Get
    End Property

    '装入cell工作表
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        ' The result is blnFilled, which an exception in the inner fill loop turns False. An
        ' exception raised before that point, in option loading, the list queries or item
        ' selection, is shown in a message box. Execution then leaves the function without a
        ' Return, so the Boolean result is False.
        Try
            ' The lock covers every query below, including those in FillCellData and
            ' ReportFillHeadBottonOther. The Finally block releases it even when an error is
            ' caught.
            _module.LockConnection()

            Dim arrAssort As System.Collections.ArrayList

            '添加行,头,底尺寸信息
            Dim RowPlus As Integer, RowTotal As Integer, ColTotal As Integer, RowHead As Integer
            Dim CurRowCount As Integer
            Dim colHead() As String

            Dim NumType() As Integer

            '查询复选框
            Dim DEunit As Int16

            ' Receives the unit and amount column indexes from each FillCellData call on a
            ' resource row. The cleanup pass after the item loop uses whatever the last such call
            ' returned.
            Dim rChildRation() As Integer = New Integer(2) {}
            ' Clearing the cache makes FillCellData query the memo data again for this run.
            Me.dtMemo = Nothing

            ' With no saved option, SetReportFormat shows the setup dialog and saves one, so the
            ' second LoadOption can find it.
            Dim frmDepart As Object = LoadOption()
            If frmDepart Is Nothing Then
                SetReportFormat()
                frmDepart = LoadOption()
            End If

            Dim frmDeunitDiffRat As frm_DiffPrice_Yunnan = frmDepart

            Dim DIFFERENTIAL As Int16 '价差
            ' The value is the checkbox sum built in SetReportFormat. 1 turns on the
            ' price-difference flag passed to PR_Report_ProjPrice, 2 sets DEunit, and 3 sets both.
            ' Any other value leaves both at 0.
            Select Case frmDeunitDiffRat.o1
                Case 1
                    DIFFERENTIAL = 1
                Case 2
                    DEunit = 1
                Case 3
                    DIFFERENTIAL = 1
                    DEunit = 1
            End Select
            Dim strSetup As String
            ' Appending "" turns a Nothing Setup into an empty string so Split cannot fail. Each
            ' "&" entry is split on "|" later. Field 0 is compared with a fee name, and field 2
            ' holds resource codes joined by "*". For example, "X|a|C1*C2" gives name X and codes
            ' C1 and C2.
            strSetup = frmDeunitDiffRat.Setup & ""

            Dim arr As String() = strSetup.Split("&"c)
            Dim strSql As String
            ' With DIFFERENTIAL = 1 the command is "exec PR_Report_ProjPrice 1,'',2". Its rows
            ' supply priceid, FeesortId and the fields used by the header fillers.
            strSql = " exec PR_Report_ProjPrice  " & DIFFERENTIAL & ",'',2"
            Dim dt_List As DataTable
            dt_List = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)

            '查询出用户设置的甲供材料
            Dim sql_JGCL As String
            ' Selects materials whose Memo contains the {甲供材料} tag. limitPrice falls back to Price
            ' when it is 0. Only gljcode is used below, as a filter for the other-fee detail rows.
            sql_JGCL = "select GljCode ,Name,unit,Price, case limitPrice when 0 then price else limitPrice end as limitPrice  from dbo.PriceMaterial where Memo like '%{甲供材料}%'"

            Dim dt_JGCL As DataTable
            dt_JGCL = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql_JGCL).Tables(0)

            ' _selected holds the chosen price IDs. When it is empty, the check inside the loop
            ' lets every item through.
            Dim frmpriceslef As New frmReportPriceSel(dt_List)
            frmpriceslef.ShowDialog()
            arrAssort = frmpriceslef._selected
            frmpriceslef.Dispose()
            ' A PBAdd(1) call that returns True stops the item loop. Blocks already written stay
            ' on the sheet.
            Dim frm As New frmReportPB
            frm.Show()
            Dim PriceIDCount As Integer = 1
            Dim blnFilled As Boolean = True
            Try

                With cell
                    Dim curSheet As Short = beginSheetIndex

                    '得到数据填写区域起始行号
                    '得到数据填写区域高度
                    ReportCommon.ReportGetTableProperty(cell, curSheet, RowPlus, RowTotal, ColTotal, RowHead, colHead, NumType, True)

                    frm.setPB(dt_List.Rows.Count, 0)

                    '遍历所有的概预算单价项目
                    For Each dt As DataRow In dt_List.Rows
                        If frm.PBAdd(1) Then
                            Exit For
                        End If

                        Dim intPriceID As Integer = dt("priceid")
                        ' An item is skipped only when a selection exists and does not contain its
                        ' ID.
                        If (arrAssort.Count > 0 AndAlso arrAssort.IndexOf(intPriceID) < 0) Then Continue For
                        Dim dt_PriceFee As DataTable
                        ' Fee detail for this item, with gljcode, price and total per row. It
                        ' feeds the {价差} and {其它费用} expansions below.
                        dt_PriceFee = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "PR_Report_PricefeeDiff " & intPriceID.ToString).Tables(0)

                        Dim htGljSort As New Hashtable
                        Dim DtMac As DataTable, dtManual As DataTable

                        Dim FeesortId As Integer = dt("FeesortId")
                        Dim get_Price As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                        get_Price.TheModule = _module
                        get_Price.FeeSortID = FeesortId
                        ' Fills three values by reference. dtManual holds the main fee lines and
                        ' DtMac the resource rows carrying GljSort. htGljSort maps a fee name to
                        ' the GljSort filter text used below.
                        get_Price.GenPriceReportTable(intPriceID, dtManual, DtMac, htGljSort)

                        '插入行
                        ReportCommon.InsertCopy(cell, curSheet, CurRowCount, -1, RowPlus, RowTotal, RowHead, ColTotal, True)
                        '填写头底
                        ReportFillHeadBottonOther(_module, cell, curSheet, dt, CurRowCount * RowPlus + 1, CurRowCount * RowPlus + RowHead, CurRowCount * RowPlus + RowHead + RowTotal, (CurRowCount + 1) * RowPlus)

                        ' Both fillers work on the same rows. Header rows run from block start + 1
                        ' to block start + RowHead, and bottom rows from the end of the data area
                        ' to the next block start. The local filler runs first and rewrites only
                        ' {deunit}, {DECODE} and {DECODEANDNUM}; ReportCommon's filler then
                        ' processes the same rows.
                        ReportCommon.ReportFillHeadBotton(_module, cell, curSheet, dt, CurRowCount * RowPlus + 1, CurRowCount * RowPlus + RowHead, CurRowCount * RowPlus + RowHead + RowTotal, (CurRowCount + 1) * RowPlus)
                        Dim curRow As Integer
                        ' The data area starts right after this block's header rows.
                        curRow = CurRowCount * RowPlus + RowHead
                        '清空数据区域
                        cell.ClearArea(1, curRow, ColTotal, curRow + RowTotal - 1, curSheet, 1)
                        ' Defaults to the sheet's column count. The loop replaces it with the
                        ' index of the column whose token is [TOTAL], compared without brackets
                        ' and in any case. All totals below are written to this column.
                        Dim TotalCols As Integer = cell.GetCols(curSheet)
                        For i As Integer = 0 To colHead.Length - 1
                            If (Not colHead(i) Is Nothing) AndAlso colHead(i).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                                TotalCols = i
                                Exit For
                            End If
                        Next

                        '填写数据

                        '生成主报表
                        Dim totalCell As Double = 0
                        For Each drRow As DataRow In dtManual.Rows

                            ' Only lines flagged ISSHOW produce rows. Each can be followed by
                            ' resource, price-difference or other-fee rows.
                            If drRow("ISSHOW") = True Then
                                ' An amount of exactly 100 becomes 0. FillCellData writes numeric
                                ' values only when they are positive, so a column with a digit
                                ' setting then stays empty.
                                If drRow("AMOUNT") = 100 Then
                                    drRow("AMOUNT") = 0
                                End If

                                Dim Name As String
                                Dim calBase As String
                                Name = drRow("name")
                                calBase = drRow("calbase")


                                ' A name missing from the hashtable yields Nothing. VB compares
                                ' Nothing as equal to "", so such a line gets no resource
                                ' expansion.
                                Dim feestype As String = htGljSort(Name)

                                ' SemiPrice lines are not printed themselves. Only their resource
                                ' rows below are printed, carrying codes from the line's UserCode.
                                If feestype <> FetchFeeType.SemiPrice.ToString Then
                                    ReportCommon.InsertCopy(cell, curSheet, CurRowCount, curRow, RowPlus, RowTotal, RowHead, ColTotal, False)
                                    ReportCommon.FillCellData(cell, curSheet, drRow, curRow, ColTotal, colHead, NumType)
                                    curRow += 1
                                End If
                                '按gljsort汇总的计算方法
                                Dim strArr() As String = Nothing
                                '生成 税金的的明显单价形式
                                If feestype = FetchFeeType.SemiPrice.ToString Then
                                    ' Space-separated codes are handed out in order to the
                                    ' filtered DtMac rows. For example, "A B" sets row 0 to A and
                                    ' row 1 to B. Rows beyond the count of codes keep their own
                                    ' UserCode.
                                    strArr = CStr(drRow("UserCode")).Split(" "c)

                                End If


                                '过滤条件
                                '如果是其它费用，下边已经处理了
                                If feestype <> "" And feestype <> FetchFeeType.OtherConstantFees.ToString Then
                                    ' feestype is placed verbatim inside the IN list. Each
                                    ' matching resource row gets its own inserted template row
                                    ' directly below the fee line.
                                    DtMac.DefaultView.RowFilter = "GljSort in (" & feestype & ")"
                                    For i As Integer = 0 To DtMac.DefaultView.Count - 1
                                        '计算税金
                                        If feestype = FetchFeeType.SemiPrice.ToString AndAlso i < strArr.Length Then
                                            DtMac.DefaultView(i).Row("UserCode") = strArr(i)
                                        End If
                                        ReportCommon.InsertCopy(cell, curSheet, CurRowCount, curRow, RowPlus, RowTotal, RowHead, ColTotal, False)
                                        ' Only the indexes from this call are kept.
                                        ' Price-difference and other-fee rows do not update
                                        ' rChildRation.
                                        rChildRation = FillCellData(cell, curSheet, DtMac.DefaultView(i).Row, curRow, ColTotal, colHead, NumType, intPriceID)
                                        curRow += 1

                                    Next

                                End If
                                ' Each Setup entry whose name equals this line prints the fee
                                ' detail rows for its codes, and its own dtotal starts at 0. That
                                ' sum is written to the nearest row above curRow whose column 2
                                ' holds the line name.
                                If calBase = "{价差}" Then

                                    Dim strArrDiff() As String
                                    For i As Integer = 0 To arr.Length - 1
                                        strArrDiff = arr(i).Split("|"c)
                                        Dim strTempName As String = strArrDiff(0)
                                        Dim dtotal As Double = 0
                                        If strTempName = Name Then
                                            Dim strPrice As String = strArrDiff(2)
                                            If strPrice <> "" Then
                                                Dim DecodeStr() As String = strPrice.Split("*"c)
                                                Dim sql As String = ""
                                                For j As Integer = 0 To DecodeStr.Length - 1
                                                    sql += "'" & DecodeStr(j) & "',"
                                                Next
                                                ' Codes C1*C2 give "gljcode in ('C1','C2','')". The
                                                ' closing '' absorbs the trailing comma left by the
                                                ' loop.
                                                sql = "gljcode in (" & sql & "'')"

                                                dt_PriceFee.DefaultView.RowFilter = sql

                                                For ii As Integer = 0 To dt_PriceFee.DefaultView.Count - 1
                                                    ReportCommon.InsertCopy(cell, curSheet, CurRowCount, curRow, RowPlus, RowTotal, RowHead, ColTotal, False)
                                                    FillCellData(cell, curSheet, dt_PriceFee.DefaultView(ii).Row, curRow, ColTotal, colHead, NumType, intPriceID)
                                                    curRow += 1
                                                    dtotal += CDbl(dt_PriceFee.DefaultView(ii).Row("total"))
                                                Next
                                                ' Searches upward from the current write position,
                                                ' so the nearest row with the fee name receives the
                                                ' total.
                                                For ii As Integer = curRow To 0 Step -1
                                                    If cell.GetCellString(2, ii, curSheet).Equals(Name) Then
                                                        cell.SetCellDouble(TotalCols, ii, curSheet, dtotal)
                                                        Exit For
                                                    End If
                                                Next
                                            End If


                                        End If
                                    Next

                                End If

                                '按照其它费用计算方法的计算
                                If calBase = "{其它费用}" Then
                                    ' Prints only detail rows whose gljcode appears in the
                                    ' owner-supplied material list. totalCell is declared once per
                                    ' price item, so it grows across all other-fee lines of the
                                    ' item. It is also added to the subtotal below.
                                    For i As Integer = 0 To dt_PriceFee.Rows.Count - 1
                                        Dim strFilter As String
                                        strFilter = "gljcode='{0}'"
                                        strFilter = String.Format(strFilter, CStr(dt_PriceFee.Rows(i)("gljcode")))
                                        dt_JGCL.DefaultView.RowFilter = strFilter
                                        If dt_JGCL.DefaultView.Count > 0 Then
                                            ' Negative rows are flipped in dt_PriceFee itself
                                            ' before printing and summing. For example, price -5
                                            ' and total -20 become 5 and 20, and 20 is added to
                                            ' totalCell.
                                            If dt_PriceFee.Rows(i)("price") < 0 Then
                                                dt_PriceFee.Rows(i)("price") = dt_PriceFee.Rows(i)("price") * -1
                                                dt_PriceFee.Rows(i)("total") = dt_PriceFee.Rows(i)("total") * -1
                                            End If
                                            ReportCommon.InsertCopy(cell, curSheet, CurRowCount, curRow, RowPlus, RowTotal, RowHead, ColTotal, False)
                                            FillCellData(cell, curSheet, dt_PriceFee.Rows(i), curRow, ColTotal, colHead, NumType, intPriceID)
                                            curRow += 1
                                            totalCell += CDbl(dt_PriceFee.Rows(i)("total"))
                                        End If

                                    Next
                                    For ii As Integer = curRow To 0 Step -1
                                        If cell.GetCellString(2, ii, curSheet).Equals(Name) Then
                                            cell.SetCellDouble(TotalCols, ii, curSheet, totalCell)
                                            Exit For
                                        End If
                                    Next
                                End If


                            End If


                        Next
                        '小计
                        For Each dtpriceCode As DataRow In dtManual.Rows
                            ' For each main line whose name starts with 小计, the nearest row above
                            ' curRow starting with 小计 gets that line's total plus totalCell. For
                            ' example, 1000 + 200 gives 1200.
                            Dim Name As String
                            Name = dtpriceCode("Name")
                            If Name.StartsWith("小计") Then
                                Dim dSubtotal As Double = 0
                                dSubtotal = dtpriceCode("total")
                                For ii As Integer = curRow To 0 Step -1

                                    If cell.GetCellString(2, ii, curSheet).StartsWith("小计") Then

                                        cell.SetCellDouble(TotalCols, ii, curSheet, dSubtotal + totalCell)

                                        Exit For
                                    End If
                                Next

                            End If

                        Next


                        ' Runs only when the rows fit inside the data area. The search goes upward
                        ' from the second-to-last data row for a row labelled 合计 or 单价合计, ignoring
                        ' spaces. That row is read and then cleared, and its value is rewritten as
                        ' 合计 on the last data row. For example, with RowPlus 30, RowHead 5,
                        ' RowTotal 20 and CurRowCount 0, rows 23 down to 5 are searched and row 24
                        ' receives the total. With no match, 0 is written.
                        If curRow <= CurRowCount * RowPlus + RowHead + RowTotal - 1 Then
                            Dim dSum As Double = 0

                            For ii As Integer = CurRowCount * RowPlus + RowHead + RowTotal - 2 To CurRowCount * RowPlus + RowHead Step -1
                                If cell.GetCellString(2, ii, curSheet).Replace(" ", "").Equals("合计") Or cell.GetCellString(2, ii, curSheet).Replace(" ", "").Equals("单价合计") Then

                                    dSum = cell.GetCellDouble(TotalCols, ii, curSheet)

                                    cell.ClearArea(0, ii, cell.GetCols(curSheet), ii, curSheet, 1)
                                    Exit For
                                End If

                            Next

                            cell.SetCellDouble(TotalCols, CurRowCount * RowPlus + RowHead + RowTotal - 1, curSheet, dSum)
                            cell.SetCellString(2, CurRowCount * RowPlus + RowHead + RowTotal - 1, curSheet, "合计")

                        End If

                        curRow += 1
                    Next

                    ' Final pass over every row of the sheet. Where the unit column is blank and
                    ' the amount column reads 100, the amount cell is emptied.
                    For i As Integer = 0 To .GetRows(curSheet)
                        If cell.GetCellString(rChildRation(0), i, curSheet).Trim.Equals("") And cell.GetCellDouble(rChildRation(1), i, curSheet) = 100 Then
                            cell.SetCellString(rChildRation(1), i, curSheet, "")
                        End If
                    Next
                End With

            Catch ex As Exception
                ' After an error the progress form is closed and the message shown. Execution
                ' still reaches the template deletion and returns False.
                blnFilled = False
                frm.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            If CurRowCount > 0 Then
                ' When CurRowCount is positive, RowPlus rows starting at row 1 are deleted,
                ' removing the template block.
                cell.DeleteRow(1, RowPlus, 0)
            End If

            frm.Close()
            frm = Nothing
            Return blnFilled
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try

    End Function
    '指示是否需要系统装入后设定表格界面
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    '系统设定表格界面
    Public Overrides Function SetReportFormat() As Boolean
        ' Fills the dialog from the saved option. Without one, it defaults to the report flag,
        ' disables Cancel and leaves the price-difference string empty. It then shows the dialog
        ' and builds a new option from the checkbox states and the dialog's price-difference
        ' string. That option is saved only when it is new or differs from the loaded one, and the
        ' return value tells whether it was saved.
        Dim frmDepart As Object = LoadOption()
        Dim objFrmSetup As New frmReportProjPrice
        Dim retFrmDepart As Object
        Dim ischaned As Boolean
        Dim SelectStr As String = ""

        With objFrmSetup
            If frmDepart Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False
                ._strPriceDiffFee = ""
            Else
                Dim frmDeunitDiffRat As frm_DiffPrice_Yunnan = frmDepart

                Select Case frmDeunitDiffRat.o1
                    Case 1
                        .blnReport = True

                    Case 2
                        .blnDEunit = True

                    Case 3
                        .blnReport = True
                        .blnDEunit = True
                    ' Any other saved value, 0 included, opens the dialog with only the report
                    ' flag set.
                    Case Else
                        objFrmSetup.blnReport = True
                End Select
                ._strPriceDiffFee = frmDeunitDiffRat.Setup
            End If
            .sql = _module.Connection
            .blnisShowDiff = True

            .loadSet()
            .ShowDialog()

            Dim s As New frm_DiffPrice_Yunnan
            ' CheckBox1 adds 1 and CheckBox2 adds 2. Both checked gives 3, which WriteWorkSheet
            ' reads as both flags on.
            s.o1 = 0
            If .CheckBox1.Checked Then s.o1 = 1
            If .CheckBox2.Checked Then s.o1 += 2

            s.Setup = ._strPriceDiffFee

            retFrmDepart = s
            .Dispose()
        End With

        ' The comparison uses frm_DiffPrice_Yunnan's Equals. Without a saved option, the dialog's
        ' result is always saved.
        If (frmDepart Is Nothing) OrElse Not frmDepart.Equals(retFrmDepart) Then
            SaveOption(retFrmDepart)
            ischaned = True
        End If
        Return ischaned
    End Function
    ''' <summary>
    ''' Walks the header rows and then the bottom rows, skipping the data area, over columns 1 to
    ''' GetCols - 2. In each cell only the first {…} token is replaced, and the cell is rewritten
    ''' only if its text changed. Any exception ends the scan silently and leaves later cells
    ''' unfilled.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try

            With cell
                For CurRow As Integer = RowHeadBegin To RowBottonEnd
                    ' Jumps from the header to the bottom range. For example, with header rows 1–5
                    ' and bottom rows 26–30, the rows visited are 1–5 and then 26–30.
                    If CurRow = RowHeadEnd + 1 Then
                        CurRow = RowBottonBegin
                    End If
                    For j As Integer = 1 To .GetCols(curSheet) - 1
                        Dim MainCaption As String = .GetCellString(j, CurRow, curSheet) & ""
                        Dim oldCaption As String = MainCaption
                        ' The token is taken from the first "{" to the first "}", braces included.
                        ' InStr is 1-based, hence the -1 for Substring. For example, "第{DECODE}号"
                        ' gives "{DECODE}".
                        If InStr(MainCaption, "{") > 0 And InStr(MainCaption, "}") > 0 And InStr(MainCaption, "{") < InStr(MainCaption, "}") Then
                            Dim It As String = MainCaption.Substring(InStr(MainCaption, "{") - 1, InStr(MainCaption, "}") - InStr(MainCaption, "{") + 1)
                            ' For {deunit} the column name is the token without braces. {deunit},
                            ' {DECODE} and {DECODEANDNUM} match in any case.
                            If It.ToUpper = "{deunit}".ToUpper Then
                                ' Looks up a column literally named "deunit" in the price row.
                                MainCaption = Replace(MainCaption, It, dtRow(It.Substring(1, It.Length - 2)))
                            ElseIf It.ToUpper = "{DECODE}" Then
                                Dim TempSql As String
                                Dim dtTemp As DataTable
                                Dim dtTempRow As DataRow
                                Dim StrTempV As String
                                Dim strV As String = ""
                                TempSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                dtTemp = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, TempSql).Tables(0)
                                For Each dtTempRow In dtTemp.Rows
                                    StrTempV = Trim(dtTempRow(0))
                                    strV = strV & "," & StrTempV
                                Next
                                If strV.Length > 0 Then
                                    ' Drops the leading comma. For example, ",R1,R2" becomes
                                    ' "R1,R2". With no rations the token becomes an empty string.
                                    strV = Right(strV, strV.Length - 1)
                                End If

                                MainCaption = Replace(MainCaption, It, strV)
                            ElseIf It.ToUpper = "{DECODEANDNUM}" Then
                                Dim TempSql As String
                                Dim dtTemp As DataTable
                                Dim dtTempRow As DataRow
                                Dim StrTempV As String
                                Dim strV As String = ""
                                TempSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                dtTemp = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, TempSql).Tables(0)
                                For Each dtTempRow In dtTemp.Rows
                                    StrTempV = Trim(dtTempRow(0))
                                    ' Pairs each ration code with its amount. For example, R1 with
                                    ' amount 2.5 gives "R1*2.5". A blank amount gives 0 through
                                    ' Val.
                                    strV = strV & "," & StrTempV & "*" & Val(Trim(dtTempRow(1) & ""))
                                Next
                                If strV.Length > 0 Then
                                    strV = Right(strV, strV.Length - 1)
                                End If

                                MainCaption = Replace(MainCaption, It, strV)
                            End If
                        End If
                        If oldCaption <> MainCaption Then
                            .SetCellString(j, CurRow, curSheet, MainCaption)
                        End If
                    Next

                Next

            End With

        Catch ex As Exception


        End Try

    End Function
    ''' <summary>
    ''' DataRow是datatable的一行
    ''' </summary>
    ''' <param name="cell">Cell控件</param>
    ''' <param name="curSheet">当前工作表</param>
    ''' <param name="DtRow">表达式中对应的数据库的行</param>
    ''' <param name="curRow">当前行</param>
    ''' <param name="ColCount">列数</param>
    ''' <param name="strFiled">字符串数组</param>
    ''' <param name="intNumDigital">整形数组</param>
    ''' <param name="PriceID">单价ID</param>
    Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()
        ' Returns the unit and amount column indexes, each -1 when the column is absent; the third
        ' slot stays 0. Each column from 1 to ColCount whose token is longer than two characters
        ' is filled from the DtRow column named by the token without its outer characters.
        ' strFiled and intNumDigital therefore need at least ColCount + 1 entries. Exceptions are
        ' swallowed, and the indexes found so far are still returned.
        Dim rChildRation() As Integer = New Integer(2) {}
        rChildRation(0) = -1
        rChildRation(1) = -1
        Try

            With cell
                Dim strF As String
                For i As Integer = 1 To ColCount
                    If strFiled(i).Length > 2 Then
                        strF = strFiled(i).Substring(1, strFiled(i).Length - 2)
                        If strF = "unit" Then
                            rChildRation(0) = i
                        End If

                        If strF = "amount" Then
                            rChildRation(1) = i
                        End If

                        If strF = "memo" Then
                            '加载暂定价连接
                            If Me.dtMemo Is Nothing Then
                                ' Loaded once per run. It joins ration detail memos, skipping
                                ' blank ones, with names from the manual, material, machine,
                                ' assort and pricesort-4 project price tables.
                                Dim sql As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , (select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine  union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                Me.dtMemo = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
                            End If
                            ' Matches on price ID and the row's name, with single quotes doubled
                            ' so names containing ' filter correctly. The first match's memo is
                            ' written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(i, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                            End If
                        Else
                            If DtRow.Table.Columns.Contains(strF) AndAlso DtRow(strF) IsNot System.DBNull.Value Then
                                ' Numeric values in a column with a digit count are rounded by
                                ' Format and written as numbers, but only when positive. Zero and
                                ' negative values leave the cell empty. For example, 2 digits and
                                ' 3.456 give "#.00", which writes 3.46. Other values are written
                                ' as text.
                                If IsNumeric(DtRow(strF)) And intNumDigital(i) > 0 Then
                                    If DtRow(strF) > 0 Then
                                        Dim dNum As Decimal = DtRow(strF)
                                        Dim zero As String
                                        zero = New String("0"c, intNumDigital(i))
                                        dNum = Format(dNum, "#." & zero)
                                        .SetCellDouble(i, curRow, curSheet, dNum)
                                    End If
                                Else
                                    Dim str As String = DtRow(strF)
                                    .SetCellString(i, curRow, curSheet, str)
                                End If
                            End If
                        End If

                    End If


                Next

            End With

        Catch ex As Exception
        End Try
        Return rChildRation
    End Function
End Class
#End Region

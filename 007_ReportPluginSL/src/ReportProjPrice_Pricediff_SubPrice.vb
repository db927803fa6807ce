' Builds a sub-price analysis report with price differences in a Cell spreadsheet control. The
' report has one template block per ration flagged subPrice=1, and each block holds the ration's
' fee rows, their resource rows and price-difference breakdowns. WriteWorkSheet drives the whole
' pass: it loads the saved option object, running SetReportFormat first if none exists, then
' queries the rations. For each ration it copies a template block, fills its header and footer
' through ReportFillHeadBottonOther and ReportFillHeadBotton, and appends data rows through
' FillCellData. The dtMemo field caches the memo lookup across FillCellData calls within one run.
' The connection stays locked from the start of the write until the outer Finally.
Imports ZalbeRex.Static
Imports ZalbeRex.Dialog.EngineePrice
Imports VbLibrary.DataLayer
Public Class ReportProjPrice_Pricediff_SubPrice : Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase
    ''' <summary>
    ''' Memo lookup table, loaded by FillCellData when it first meets a "memo" column and then only
    ''' re-filtered; WriteWorkSheet sets it to Nothing so each run queries it again.
    ''' </summary>
    Dim dtMemo As DataTable
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.12、子单价分析表(价差)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_子单价分析表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns blnFillOk, which is False when filling threw; if the outer block throws before the
    ''' assignment, the message is shown and the function keeps its default False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            _module.LockConnection()
            Dim cells() As Integer
            ' Holds the unit and amount column indices from the last FillCellData call on a
            ' resource row; the Finally cleanup reads them, and they stay 0 if no such call ran.
            ReDim cells(2)
            dtMemo = Nothing
            ' With no saved option, SetReportFormat shows the setup dialog and saves one, so the
            ' second LoadOption can pick it up.
            Dim opt As Object = LoadOption()
            If opt Is Nothing Then
                SetReportFormat()
                opt = LoadOption()
            End If

            Dim op As option_report.frm_option = CType(opt, option_report.frm_option)
            If op.report = True Then
                Dim reportType As Short = 1
            End If

            Dim blnTotal As Boolean = False
            blnTotal = op.isEndTotal  '判断改变后是否最后一行为合计

            ' Appending "" turns a Nothing Setup into an empty string. Entries are split on '&'
            ' and each entry on '|': field 0 is a fee name and field 2 a '*'-separated list of
            ' material codes. For example "A|x|C1*C2" applies to the fee named A with codes C1 and
            ' C2.
            Dim strCurSetup As String = op.Setup & ""
            Dim strGongShi() As String = strCurSetup.Split("&"c)
            Dim sqlStr As String
            Dim dtRation As DataTable
            '定额
            sqlStr = "select PR.PriceID,PR.RationID,PR.Amount,P.FeeSortID, R.RationCode,R.Name,R.Unit from dbo.ProjPriceAndRation PR,dbo.ProjPrice P,dbo.ProjRation R where PR.rationid =R.RationID and R.subPrice=1 and PR.Priceid=P.priceid order by P.priceSort,P.SmallOrder,R.RationID"
            dtRation = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlStr).Tables(0)
            ''进度条
            Dim Pb As New frmReportPB
            Pb.Show()
            ' As used below, a block is RowsPerID rows tall, its data area starts RowBottonBegin
            ' rows into it, and RowBottonEnd data rows are cleared.
            Dim curOffset As Integer = 1
            Dim RowsPerID, RowBottonBegin, RowBottonEnd As Integer
            Dim j As Integer
            Dim blnFillOk As Boolean = True
            Try
                With cell
                    Dim ColsCount As Integer
                    Dim strFiled() As String
                    Dim IntNumDigital() As Integer ''保存字段小数位数
                    Dim i, TotalCount As Integer
                    Dim blnShowFeeRate As Boolean
                    Dim SheetIndex As Short = beginSheetIndex
                    ' Reads the template layout from the sheet: the block row counts, the column
                    ' count, each column's bracketed field tag such as "[name]" in strFiled, and
                    ' its decimal places in IntNumDigital.
                    ReportGetTableProperty(cell, SheetIndex, RowsPerID, RowBottonEnd, ColsCount, RowBottonBegin, strFiled, IntNumDigital, True) '取得模板中的表格格式
                    Pb.setPB(dtRation.Rows.Count, 0)
                    blnShowFeeRate = False
                    ' "0" hides the fee base and "1" shows it. Any other stored value makes the
                    ' code ask once and save the answer, so later runs skip the prompt.
                    Dim upd As String = GeteOptionAddPar()
                    If upd = "0" Then '不显示
                        blnShowFeeRate = False
                    ElseIf upd = "1" Then
                        blnShowFeeRate = True
                    Else
                        Dim res As DialogResult = MessageBox.Show("费率部分显示取费基础?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                        If res = DialogResult.Yes Then
                            upd = "1"
                            blnShowFeeRate = True
                        Else
                            upd = "0"
                            blnShowFeeRate = False
                        End If
                        SaveOptionAddPar(upd)
                    End If
                    ' Once PBAdd returns True the ration loop stops and the rest of the report is
                    ' not written.
                    For Each drRation As DataRow In dtRation.Rows ''定额表
                        If Pb.PBAdd(1) Then
                            Exit For
                        End If
                        Dim PriceID As Integer = drRation("priceid")
                        Dim RationID As Integer = drRation("Rationid")
                        If Pb.PBAdd(1) Then
                            Exit For
                        End If
                        ' Defaults to the sheet's column count. It is replaced by the first
                        ' template column whose tag, with brackets removed, equals TOTAL ignoring
                        ' case; for example "[Total]" in column 7 gives 7.
                        Dim intColTotal As Integer = .GetCols(SheetIndex)  ''计算金额所在列可用总
                        Dim intColCount As Integer
                        For intColCount = 0 To strFiled.Length - 1
                            If strFiled(intColCount) IsNot Nothing Then
                                If (strFiled(intColCount).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL")) Then
                                    intColTotal = intColCount
                                    Exit For
                                End If
                            End If
                        Next
                        Dim dtDetail As DataTable
                        ' Price-difference detail rows for this price and ration; the {价差} branch
                        ' below filters them by gljcode.
                        dtDetail = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "exec PR_Report_PricefeeDiff_Ration " + PriceID.ToString + "," + RationID.ToString).Tables(0)
                        Dim hsTable As New System.Collections.Hashtable
                        Dim intFeesortID As Integer = drRation("FeesortId")
                        Dim TheRationID As New PriceAbalyseReport
                        TheRationID.TheModule = _module
                        TheRationID.FeeSortID = intFeesortID  '费用类别ID
                        Dim sdtRation As DataTable
                        Dim sdtManul As DataTable
                        ' Fills sdtRation with the fee rows, sdtManul with the resource rows and
                        ' hsTable with each fee name's fee-type string, all of which the loop
                        ' below reads.
                        TheRationID.GenPriceReportTableSubPrice(PriceID, RationID, sdtRation, sdtManul, hsTable)

                        ' With -1 and True a whole template block is added for this ration; the
                        ' later calls pass TotalCount and False to copy in a single row at the
                        ' write position.
                        InsertCopy(cell, SheetIndex, j, -1, RowsPerID, RowBottonEnd, RowBottonBegin, ColsCount, True) '插入报表，使用复制行的方式
                        ReportFillHeadBottonOther(_module, cell, SheetIndex, drRation, j * RowsPerID + 1, j * RowsPerID + RowBottonBegin, j * RowsPerID + RowBottonBegin + RowBottonEnd, (j + 1) * RowsPerID) '填充表头和表尾
                        ReportFillHeadBotton(_module, cell, SheetIndex, drRation, j * RowsPerID + 1, j * RowsPerID + RowBottonBegin, j * RowsPerID + RowBottonBegin + RowBottonEnd, (j + 1) * RowsPerID) '填充表头和表尾
                        ' TotalCount is the next sheet row to write and starts at the first data
                        ' row of this block.
                        TotalCount = j * RowsPerID + RowBottonBegin
                        .ClearArea(1, TotalCount, ColsCount, TotalCount + RowBottonEnd - 1, SheetIndex, 1) '清空需要填充数据的区域  '由于在取费基数中出现公式，如果定额行没有清除，仍然会出现结果

                        For Each dr As DataRow In sdtRation.Rows
                            Dim RationAmout, RationTotal As Object

                            ' For percentage fees shown with their base, amount becomes the base
                            ' and price becomes the rate. For example, amount 5 and total 20 give
                            ' amount 20/5*100 = 400 and price 5. A zero rate sets amount to 0 and
                            ' so avoids dividing by zero.
                            If blnShowFeeRate AndAlso dr("unit") = "%" Then
                                RationAmout = dr("amount")
                                RationTotal = dr("total")
                                If RationAmout <> 0 Then
                                    dr("amount") = RationTotal / RationAmout * 100
                                    dr("price") = RationAmout
                                Else
                                    dr("amount") = 0
                                    dr("price") = RationAmout
                                End If
                            End If '把费率的金额调整出来

                            ' Only rows flagged ISSHOW produce output.
                            If dr("ISSHOW") = True Then '显示
                                Dim strShowFieldName As String = dr("name")
                                Dim strpricefrom As String = dr("calbase")
                                Dim strFeeType As String = hsTable(dr("name"))
                                ' A semi-price fee writes no row of its own, because only its
                                ' component rows follow; every other fee type writes the fee row
                                ' first.
                                Select Case strFeeType
                                    Case FetchFeeType.SemiPrice.ToString
                                    Case Else
                                        InsertCopy(cell, SheetIndex, j, TotalCount, RowsPerID, RowBottonEnd, RowBottonBegin, ColsCount, False)
                                        ReportCommon.FillCellData(cell, SheetIndex, dr, TotalCount, ColsCount, strFiled, IntNumDigital)
                                        TotalCount += 1
                                End Select
                                ' For semi-price fees, UserCode holds space-separated codes that
                                ' are handed out in order to the filtered resource rows. Rows
                                ' beyond the number of codes keep their own code.
                                Dim arrCode() As String = Nothing
                                Select Case strFeeType
                                    Case FetchFeeType.SemiPrice.ToString
                                        Dim strCode As String = dr("UserCode")
                                        arrCode = strCode.Split(" "c)
                                End Select
                                ' Empty or OtherConstantFees types have no resource rows. Any
                                ' other type string is used directly as the GljSort IN-list of the
                                ' RowFilter.
                                If strFeeType <> "" And strFeeType <> FetchFeeType.OtherConstantFees.ToString Then
                                    sdtManul.DefaultView.RowFilter = "GljSort in (" + strFeeType + ")"
                                    For i = 0 To sdtManul.DefaultView.Count - 1
                                        Select Case strFeeType
                                            Case FetchFeeType.SemiPrice.ToString
                                                If i < arrCode.Length Then
                                                    sdtManul.DefaultView(i).Row("UserCode") = arrCode(i)
                                                End If
                                        End Select
                                        InsertCopy(cell, SheetIndex, j, TotalCount, RowsPerID, RowBottonEnd, RowBottonBegin, ColsCount, False)
                                        ' The returned indices are kept for the unit/amount
                                        ' cleanup in Finally.
                                        cells = FillCellData(cell, SheetIndex, sdtManul.DefaultView(i).Row, TotalCount, ColsCount, strFiled, IntNumDigital, PriceID)
                                        TotalCount += 1
                                    Next
                                End If
                                ' For a fee whose base is {价差}, each Setup entry naming this fee
                                ' lists its detail rows by code and sums their totals. The sum is
                                ' then written into the TOTAL column of the fee's own row, so
                                ' totals of 3.5 and 1.5 put 5.0 there.
                                If strpricefrom = "{价差}" Then '现在报表的时候拆人材料
                                    Dim txtTemp As String
                                    For intRowTemp As Integer = 0 To strGongShi.Length - 1
                                        txtTemp = strGongShi(intRowTemp)
                                        Dim strArr() As String = txtTemp.Split("|"c)
                                        Dim txt As String = strArr(0)
                                        Dim dblprice As Double = 0
                                        If txt = strShowFieldName Then
                                            Dim str As String = strArr(2)
                                            If str <> "" Then
                                                Dim strGongshi1() As String = str.Split("*"c)
                                                Dim strGljCode As String = ""
                                                For index As Integer = 0 To strGongshi1.Length - 1
                                                    strGljCode &= "'" & strGongshi1(index) & "',"
                                                Next
                                                ' Every code is followed by a comma, so the closing
                                                ' '' keeps the IN-list well formed, e.g. gljcode in
                                                ' ('C1','C2','').
                                                strGljCode = "gljcode in (" & strGljCode & "'')"

                                                dtDetail.DefaultView.RowFilter = strGljCode
                                                For i = 0 To dtDetail.DefaultView.Count - 1
                                                    InsertCopy(cell, SheetIndex, j, TotalCount, RowsPerID, RowBottonEnd, RowBottonBegin, ColsCount, False)
                                                    FillCellData(cell, SheetIndex, dtDetail.DefaultView(i).Row, TotalCount, ColsCount, strFiled, IntNumDigital, PriceID)
                                                    TotalCount = TotalCount + 1
                                                    dblprice = dblprice + CDbl(dtDetail.DefaultView(i).Row("total"))
                                                Next
                                                ' Scanning upward from the write row finds the
                                                ' nearest row whose column 2 holds the fee name,
                                                ' which is the fee row written above its detail
                                                ' rows.
                                                For i = TotalCount To 0 Step -1
                                                    If .GetCellString(2, i, SheetIndex).Equals(strShowFieldName) Then
                                                        .SetCellDouble(intColTotal, i, SheetIndex, dblprice)
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
                        '是否最后一行添加合计行
                        If blnTotal Then
                            ' Runs only when the rows written fit inside the block's data area. It
                            ' searches upward from the second-last data row for a total label,
                            ' compared with spaces removed, then keeps that row's amount and
                            ' clears the row. Amount and label are then rewritten on the block's
                            ' last data row. With no match the label is "合计" and the amount is 0.
                            If TotalCount <= j * RowsPerID + RowBottonBegin + RowBottonEnd - 1 Then
                                Dim Total As String = "合计"
                                Dim dblTotal As Double = 0
                                For h As Integer = j * RowsPerID + RowBottonBegin + RowBottonEnd - 2 To j * RowsPerID + RowBottonBegin Step -1
                                    Total = .GetCellString(2, h, SheetIndex).Replace(" ", "")
                                    If Total.Equals("合计") Or Total.Equals("单价合计") Or Total.Equals("建筑工程单价") Or Total.Equals("安装工程单价") Then
                                        dblTotal = .GetCellDouble(intColTotal, h, SheetIndex)
                                        .ClearArea(0, h, .GetCols(SheetIndex), h, SheetIndex, 1)
                                        Exit For
                                    Else
                                        Total = "合计"
                                    End If
                                Next
                                .SetCellDouble(intColTotal, j * RowsPerID + RowBottonBegin + RowBottonEnd - 1, SheetIndex, dblTotal)
                                .SetCellString(2, j * RowsPerID + RowBottonBegin + RowBottonEnd - 1, SheetIndex, Total)
                            End If
                        End If
                        TotalCount = TotalCount + 1 ''空行

                    Next
                End With
            Catch ex As Exception
                ' Clearing the flag makes the function return False, while the Finally cleanup and
                ' the template deletion still run.
                blnFillOk = False
                Pb.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Try
                    With cell
                        ' Across every row of sheet 0, an amount that reads exactly 100 is blanked
                        ' where the unit cell is empty or "元". Errors here are swallowed so they
                        ' cannot hide the fill result.
                        For intRow As Integer = 0 To .GetRows(0)
                            If (.GetCellString(cells(0), intRow, 0).Trim.Equals("") Or .GetCellString(cells(0), intRow, 0).Trim.Equals("元")) And .GetCellDouble(cells(1), intRow, 0) = 100 Then .SetCellString(cells(1), intRow, 0, "")
                        Next
                    End With
                Catch ex As Exception
                End Try
            End Try
            Pb.Close()
            Pb = Nothing
            ' Deletes the first RowsPerID rows of sheet 0, the template block, but only when j is
            ' above zero.
            If j > 0 Then
                cell.DeleteRow(1, RowsPerID, 0) ''套模板的第一页，把格式页删除掉
            End If
            ' Reached even when the inner fill threw; blnFillOk then makes the result False.
            WriteWorkSheet = blnFillOk
        Catch E As Exception
            MessageBox.Show(E.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on every path, so the lock taken at the start is always released.
            _module.UnLockConnection()
        End Try
    End Function

    '是否需要在生成报表之后默认设置页面
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            ' Tells the caller to run page setup after every generation.
            NeedSetFormat = True
        End Get
    End Property

    '设置报表页面(默认不开放，可以在子类开放)
    Public Overrides Function SetReportFormat() As Boolean
        ' Opens frmReportProjPrice seeded from the saved option, or with defaults and Cancel
        ' disabled when none exists, so the first setup must be completed. It then builds a new
        ' frm_option from the dialog's fields and asks about showing the fee base. The option is
        ' saved only when it is new or differs, and True is returned only in that case.
        Dim strShowProgress As String
        Dim objop As Object = LoadOption()

        Dim frmInit As New frmReportProjPrice
        Dim oldStr As Object
        ''通过选项判断是否是报表选项或输出选项,0为报表选项1为输出选项
        With frmInit
            If objop Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False
                ._strPriceDiffFee = ""
            Else
                Dim op As option_report.frm_option = CType(objop, option_report.frm_option)
                .blnReport = op.report
                ._strPriceDiffFee = op.Setup
            End If

            .sql = _module.Connection
            .loadSet()
            .ShowDialog()

            Dim frmOption As New option_report.frm_option
            frmOption.report = frmInit.blnReport
            frmOption.dblprice = frmInit.dblPriceNum
            frmOption.Setup = ._strPriceDiffFee
            oldStr = frmOption

        End With
        frmInit.Dispose()
        strShowProgress = "0"
        ' This prompt always runs here and overwrites the stored choice, so WriteWorkSheet finds
        ' "0" or "1" and does not ask again.
        If MessageBox.Show("费率部分显示取费基础?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then strShowProgress = "1"
        SaveOptionAddPar(strShowProgress)

        ' Whether an unchanged option counts as equal depends on frm_option's Equals.
        If objop Is Nothing OrElse objop.Equals(oldStr) = False Then
            SaveOption(oldStr)
            SetReportFormat = True
        End If
    End Function

    ''' <summary>
    ''' Scans header and footer cells, columns 1 to count-1, and replaces one {...} placeholder per
    ''' cell. {deunit} becomes the dtRow field named inside the braces, and {DECODE} becomes the
    ''' comma-joined ration codes of the row's price. {DECODEANDNUM} becomes code*amount pairs; for
    ''' example A1 with 2 and B3 with 0.5 give "A1*2,B3*0.5". Other placeholders are left as they
    ''' are, and errors are swallowed.
    ''' </summary>
    Shared Function ReportFillHeadBottonOther(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try
            Dim CellText, OldText As String
            Dim Col As Integer
            With cell
                For Row As Integer = RowHeadBegin To RowBottonEnd
                    ' After the last header row the loop jumps to the first footer row, so the
                    ' data area between them is skipped.
                    If Row = RowHeadEnd + 1 Then Row = RowBottonBegin
                    '对表头及表尾中的内容进行处理
                    For Col = 1 To .GetCols(curSheet) - 1
                        CellText = .GetCellString(Col, Row, curSheet) & "" ''此句是为了增加""，是为了防止出现空的单元格而出现key not find
                        OldText = CellText
                        ' Only the first "{" and the first "}" are used. InStr is 1-based, hence
                        ' the -1. For "No.{DECODE}", "{" is at 4 and "}" at 11, so Substring(3, 8)
                        ' gives "{DECODE}".
                        If (InStr(CellText, "{") > 0 And InStr(CellText, "}") > 0 And InStr(CellText, "{") < InStr(CellText, "}")) Then
                            Dim redata As String
                            redata = (CellText.Substring(InStr(CellText, "{") - 1, InStr(CellText, "}") - InStr(CellText, "{") + 1)) '截取数据
                            If redata.ToUpper = "{deunit}".ToUpper Then
                                CellText = Replace(CellText, redata, dtRow(redata.Substring(1, redata.Length - 2)))
                            ElseIf redata.ToUpper = "{DECODE}" Then
                                Dim sqlstr As String
                                Dim rowss As DataRow
                                Dim txt As String
                                Dim feetxt As String = ""
                                Dim Dt As DataTable
                                sqlstr = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlstr).Tables(0)
                                For Each rowss In Dt.Rows
                                    txt = Trim(rowss(0))
                                    feetxt = feetxt & "," & txt
                                Next
                                ' Drops the leading comma; a price with no rations yields an empty
                                ' replacement.
                                If feetxt.Length > 0 Then
                                    '除去第一个，
                                    feetxt = Right(feetxt, feetxt.Length - 1)
                                End If
                                CellText = Replace(CellText, redata, feetxt)
                            ElseIf redata.ToUpper = "{DECODEANDNUM}" Then '增加乘以系数
                                Dim sqlstr As String
                                Dim rowss As DataRow
                                Dim txt As String
                                Dim feetxt As String = ""
                                Dim Dt As DataTable
                                sqlstr = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlstr).Tables(0)
                                For Each rowss In Dt.Rows
                                    txt = Trim(rowss(0))
                                    ' Val turns an empty or non-numeric amount into 0.
                                    feetxt = feetxt & "," & txt & "*" & Val(Trim(rowss(1) & ""))
                                Next
                                If feetxt.Length > 0 Then
                                    '除去第一个，
                                    feetxt = Right(feetxt, feetxt.Length - 1)
                                End If
                                CellText = Replace(CellText, redata, feetxt)
                            End If
                        End If

                        ' Only changed cells are written, so untouched template cells keep their
                        ' content.
                        If OldText <> CellText Then ''如果已经发生改变就修改单元格
                            .SetCellString(Col, Row, curSheet, CellText)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Writes one data row across template columns 1 to ColCount inclusive. It returns the unit and
    ''' amount column indices, or -1 where the template lacks them. A field DtRow lacks is skipped.
    ''' </summary>
    Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()
        Dim Cells(2) As Integer
        Cells(0) = -1
        Cells(1) = -1
        Try
            With cell
                For col As Integer = 1 To ColCount
                    ' Tags of two characters or fewer are skipped; otherwise the outer brackets
                    ' are stripped, so "[amount]" gives "amount".
                    If strFiled(col).Length > 2 Then
                        Dim strtext As String
                        Dim decNumber As Decimal
                        Dim strValue As String
                        strtext = strFiled(col).Substring(1, strFiled(col).Length - 2)
                        If strtext = "unit" Then
                            Cells(0) = col
                        End If
                        If strtext = "amount" Then
                            Cells(1) = col
                        End If
                        If strtext = "memo" Then
                            If dtMemo Is Nothing Then
                                Dim str As String
                                ' Pairs every ration detail that has a non-blank memo with its
                                ' price and with the resource name found in the union of resource
                                ' tables.
                                str = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , (select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine  union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, str).Tables(0)
                            End If
                            ' Filters by price and by this row's name, doubling single quotes so
                            ' the name stays a valid RowFilter literal; the first match supplies
                            ' the memo.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(col, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                            End If
                        ElseIf DtRow.Table.Columns.Contains(strtext) AndAlso DtRow(strtext) IsNot DBNull.Value Then
                            ' Numbers with decimal places set are written only when positive,
                            ' rounded through a "#.00"-style pattern, so 2 places turn 3.14159
                            ' into 3.14. Zero or negative values leave the cell blank. Columns
                            ' with no decimal places set fall through to the string branch.
                            If IsNumeric(DtRow(strtext)) And intNumDigital(col) > 0 Then
                                If DtRow(strtext) > 0 Then
                                    decNumber = DtRow(strtext)
                                    Dim decZero As String
                                    decZero = New String("0"c, intNumDigital(col))
                                    decNumber = Format(decNumber, "#." & decZero)
                                    .SetCellDouble(col, curRow, curSheet, decNumber)
                                End If
                            Else
                                strValue = DtRow(strtext)
                                .SetCellString(col, curRow, curSheet, strValue)
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception

        End Try
        ' An exception mid-row still returns whatever column indices were found before it.
        FillCellData = Cells
    End Function
End Class

' Fills a spreadsheet report on an AxCell control with one copied template block per unit price.
' WriteWorkSheet loads the saved option, first running SetReportFormat when none is stored. It
' then queries the price list plus the pricesort=4 project prices and lets the user pick some. For
' each chosen price it copies the template block, replaces header and footer placeholders through
' ReportFillHeadBottonOther and ReportCommon, and appends total, detail, price-difference and
' supplied-material rows through FillCellData. FillCellData caches memo rows in dtMemo, which each
' WriteWorkSheet run resets first. The module connection stays locked for the whole fill and is
' released in Finally.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports ZalbeRex
Imports VbLibrary.DataLayer
Public Class ReportProjPrice_Fundation_PriceDiff02
    Inherits ReportBase
    ''' <summary>
    ''' Memo rows for every price, loaded by FillCellData the first time it meets a "memo" column
    ''' and then only filtered. WriteWorkSheet sets it to Nothing at the start of each run, so every
    ''' run reads them again.
    ''' </summary>
    Private dtMemo As DataTable
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.11_2、建筑工程单价分析表(价差、甲供材料)"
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
    ''' Returns True when every block was written. The inner handler shows the error and returns
    ''' False. The outer handler shows the error and reaches no Return, so the Boolean default False
    ''' comes back.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Try
            ' Every query below uses _module.Connection while it is locked; the outer Finally
            ' unlocks it even after an error.
            _module.LockConnection()

            Dim toSheet As Integer
            Dim FromRowIndex As Integer = 0
            Dim cntCopySheet As Integer
            Dim cntCopyRow As Integer
            Dim dataColCount As Integer
            Dim dataRowCount As Integer
            Dim rowFieldIdx As Integer
            Dim strField() As String
            Dim intDecDigits() As Integer
            Dim strOfLGuiJing As String
            Dim dtOfLGuiJing As DataTable
            Dim HeadFootSetup As String
            Dim theOption As Object
            Dim theFrm As option_report.frm_DiffPrice_Yunnan
            Dim Splitstr() As String
            Dim intisPrintDiff As Short
            Dim blnPrintDiff As Short
            Dim blnPrintAdjustFee As Short
            Dim blnResult As Boolean
            Dim rowPos() As Integer

            Dim strSqlOfFacePrice As String

            Dim strSqlOfFourPrice As String
            Dim dtOfFacePrice As DataTable
            Dim dtOfFourPrice As DataTable

            Dim dtOfCatagories As DataTable
            Dim dtItemsTotal As DataTable
            Dim dtItemsDetail As DataTable

            Dim PriceID As Integer

            ' Three elements. FillCellData later replaces the array with the unit and amount
            ' column positions of the last detail row it filled, and the cleanup loop after all
            ' prices reads them.
            ReDim rowPos(2)
            dtMemo = Nothing

            ' Without a stored option, SetReportFormat shows the settings dialog and saves its
            ' result, and the option is then read again.
            theOption = LoadOption()
            If theOption Is Nothing Then
                SetReportFormat()
                theOption = LoadOption()
            End If
            theFrm = CType(theOption, option_report.frm_DiffPrice_Yunnan)

            '确定降价的标识
            intisPrintDiff = theFrm.o1
            ' o1 is built in SetReportFormat as 1 for the first checkbox plus 2 for the second. So
            ' 1 prints differences, 2 sets the adjust-fee flag, 3 sets both, and 0 leaves both at
            ' 0.
            If intisPrintDiff = 1 Then
                blnPrintDiff = 1
            ElseIf intisPrintDiff = 2 Then
                blnPrintAdjustFee = 1
            ElseIf intisPrintDiff = 3 Then
                blnPrintDiff = 1
                blnPrintAdjustFee = 1
            End If

            ' Appending "" turns a Nothing Setup into an empty string. Each "&"-separated entry
            ' reads name|…|codes, where codes are joined with "*".
            HeadFootSetup = theFrm.Setup & ""
            Splitstr = HeadFootSetup.Split("&")

            '材料只从配合比中取

            strOfLGuiJing = "SELECT c.pricecode as pricecode ,  c.priceid,c.feesortID, ''as code, c.name,c.unit ,0 as amount,c.price ,c.constructplan , c.unit as deunit   " & _
                    "FROM   ItemFetchFeeSort A,  ProjPrice C " & _
                    " where   A.feesortid = c.feesortid  and c.pricesort=4 order by c.pricecode "

            ' blnPrintDiff (0 or 1) goes to the procedure as its first argument. The first table
            ' of the result is the list of prices offered for selection.
            strSqlOfFacePrice = " exec PR_Report_ProjPrice  " & blnPrintDiff & ",'',1"

            dtOfCatagories = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSqlOfFacePrice).Tables(0)
            ' ImportRow copies values into the columns of dtOfCatagories that share a name, so the
            ' pricesort=4 project prices join the list with their priceid and feesortID.
            dtOfLGuiJing = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strOfLGuiJing).Tables(0)
            For idx As Integer = 0 To dtOfLGuiJing.Rows.Count - 1
                dtOfCatagories.ImportRow(dtOfLGuiJing.Rows(idx))
            Next

            ' Only materials whose Memo contains {甲供材料} are read. A limitPrice of 0 falls back to
            ' price. In the {其它费用} step this table only serves as the set of gljcodes to keep.
            strSqlOfFourPrice = "select GljCode ,Name,unit,Price, case limitPrice when 0 then price else limitPrice end as limitPrice  from dbo.PriceMaterial " & _
                                 "where Memo like '%{甲供材料}%'"
            dtOfFourPrice = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSqlOfFourPrice).Tables(0)


            '选择单位工程
            Dim frm As frmReportPriceSel
            ' The dialog's selection holds price ids. An empty selection means every price in the
            ' list is printed (see the Count > 0 test below).
            frm = New frmReportPriceSel(dtOfCatagories)
            frm.ShowDialog()
            Dim arrPrices As ArrayList = frm._selected
            frm.Dispose()
            Dim pb As frmReportPB
            pb = New frmReportPB
            pb.Show()

            Dim i As Integer = 1
            ' Any error while filling jumps to the handler below. The progress form is
            ' still closed and the function returns False.
            blnResult = True
            Try
                ''对每个子目进行处理 逐个子目取数据
                With cell
                    toSheet = beginSheetIndex

                    ' Reads the template layout on the first sheet: block height, data row offset,
                    ' copyable row count, column count, field names and decimal digits per column.
                    ' All later row arithmetic is built on these values.
                    ReportCommon.ReportGetTableProperty(cell, CType(toSheet, Short), FromRowIndex, cntCopyRow, dataColCount, dataRowCount, strField, intDecDigits, True)

                    pb.setPB(dtOfCatagories.Rows.Count, 0)
                    For Each dtRow As DataRow In dtOfCatagories.Rows
                        ' PBAdd returning True stops the loop over prices early; blocks already
                        ' written stay in the sheet.
                        If pb.PBAdd(1) Then Exit For
                        PriceID = CInt(dtRow("priceid"))

                        If arrPrices.Count > 0 Then
                            If arrPrices.IndexOf(PriceID) < 0 Then
                                Continue For
                            End If
                        End If
                        ' This procedure result supplies both the price-difference rows (filtered
                        ' by gljcode for {价差}) and the candidate supplied-material rows for
                        ' {其它费用}.
                        strSqlOfFacePrice = "PR_Report_PricefeeDiff " & PriceID.ToString()
                        dtOfFacePrice = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSqlOfFacePrice).Tables(0)

                        Dim hasCode As Hashtable
                        hasCode = New Hashtable
                        '归集的材料类的取法隐藏掉
                        Dim FeeSortId As Integer = dtRow("FeesortId")
                        Dim dtReport As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                        dtReport.TheModule = _module
                        dtReport.FeeSortID = FeeSortId

                        ' Fills dtItemsTotal (fee lines), dtItemsDetail (resource rows) and
                        ' hasCode, which maps a fee line name to its category string for this
                        ' price.
                        dtReport.GenPriceReportTable(PriceID, dtItemsTotal, dtItemsDetail, hasCode)

                        ' Appends a fresh template block. Its rows start at
                        ' cntCopySheet*FromRowIndex+1. For example, with cntCopySheet=1,
                        ' FromRowIndex=30, dataRowCount=5 and cntCopyRow=20, the header spans rows
                        ' 31–35, the footer rows 55–60 and data starts at row 35.
                        ReportCommon.InsertCopy(cell, CType(toSheet, Short), cntCopySheet, -1, FromRowIndex, cntCopyRow, dataRowCount, dataColCount, True)
                        ReportFillHeadBottonOther(_module, cell, CType(toSheet, Short), dtRow, cntCopySheet * FromRowIndex + 1, cntCopySheet * FromRowIndex + dataRowCount, cntCopySheet * FromRowIndex + dataRowCount + cntCopyRow, (cntCopySheet + 1) * FromRowIndex)
                        ReportCommon.ReportFillHeadBotton(_module, cell, CType(toSheet, Short), dtRow, cntCopySheet * FromRowIndex + 1, cntCopySheet * FromRowIndex + dataRowCount, cntCopySheet * FromRowIndex + dataRowCount + cntCopyRow, (cntCopySheet + 1) * FromRowIndex)

                        rowFieldIdx = (cntCopySheet * FromRowIndex) + dataRowCount

                        ' Empties the block's data area before the rows for this price are
                        ' inserted.
                        .ClearArea(1, rowFieldIdx, dataColCount, rowFieldIdx + cntCopyRow - 1, toSheet, 1)

                        ' totalCol falls back to the sheet's column count when no field is named
                        ' TOTAL. The match ignores square brackets and case. Field index equals
                        ' column index, because FillCellData writes strFiled(ColIndex) to column
                        ' ColIndex.
                        Dim totalCol As Integer = .GetCols(toSheet)
                        For ix As Integer = 0 To strField.Length - 1
                            If strField(ix) IsNot Nothing Then
                                If strField(ix).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                                    totalCol = ix
                                    Exit For
                                End If
                            End If
                        Next
                        ' Running total of supplied-material rows for this price. It is added to
                        ' the subtotal line after all fee lines are done.
                        Dim sumamount As Double = 0
                        For Each dtRowcat As DataRow In dtItemsTotal.Rows
                            If Not dtRowcat("ISSHOW") = True Then
                                Continue For
                            End If
                            ' An amount of exactly 100 becomes 0. FillCellData writes only
                            ' positive numbers, so that cell stays empty.
                            If dtRowcat("AMOUNT") = 100 Then
                                dtRowcat("AMOUNT") = 0
                            End If
                            Dim strName As String
                            Dim strcalbase As String
                            Dim StrCatagor As String
                            strName = dtRowcat("name")
                            strcalbase = dtRowcat("calbase")

                            ' A name missing from hasCode gives Nothing. In VB string comparison
                            ' Nothing equals "", so such a line gets no detail rows.
                            StrCatagor = hasCode(strName)

                            ' SemiPrice lines are not printed themselves; only their detail rows
                            ' appear below.
                            If StrCatagor <> ZalbeRex.[Static].FetchFeeType.SemiPrice.ToString() Then
                                ReportCommon.InsertCopy(cell, CType(toSheet, Short), cntCopySheet, rowFieldIdx, FromRowIndex, cntCopyRow, dataRowCount, dataColCount, False)
                                Call ReportCommon.FillCellData(cell, CType(toSheet, Short), dtRowcat, rowFieldIdx, dataColCount, strField, intDecDigits)
                                rowFieldIdx = rowFieldIdx + 1

                            End If

                            Dim Codes() As String = Nothing
                            ' The SemiPrice line's UserCode is split on spaces and handed to its
                            ' detail rows by position. "A1 A2" gives the first row A1 and the
                            ' second A2; further rows keep their own code.
                            If StrCatagor = ZalbeRex.[Static].FetchFeeType.SemiPrice.ToString() Then
                                Dim userCode As String = dtRowcat("UserCode")
                                Codes = userCode.Split(" ")
                            End If
                            ' The category string goes straight into an IN (...) filter, so it
                            ' must be a comma list of GljSort values. OtherConstantFees lines
                            ' print no details.
                            If StrCatagor <> "" And Not StrCatagor = ZalbeRex.[Static].FetchFeeType.OtherConstantFees.ToString() Then
                                dtItemsDetail.DefaultView.RowFilter = "GljSort in (" & StrCatagor & ")"
                                For j As Integer = 0 To dtItemsDetail.DefaultView.Count - 1
                                    If StrCatagor = ZalbeRex.[Static].FetchFeeType.SemiPrice.ToString() Then
                                        If j < Codes.Length Then
                                            dtItemsDetail.DefaultView(j).Row("UserCode") = Codes(j)
                                        End If
                                    End If
                                    ReportCommon.InsertCopy(cell, CType(toSheet, Short), cntCopySheet, rowFieldIdx, FromRowIndex, cntCopyRow, dataRowCount, dataColCount, False)
                                    ' Keeps the unit and amount column positions from this call
                                    ' for the cleanup pass at the end.
                                    rowPos = FillCellData(cell, CType(toSheet, Short), dtItemsDetail.DefaultView(j).Row, rowFieldIdx, dataColCount, strField, intDecDigits, PriceID)
                                    rowFieldIdx = rowFieldIdx + 1
                                Next
                            End If


                            '直接输入允许计取材料差价的种类
                            ' 计取价差的话 到最后一行不加入小计
                            If strcalbase = "{价差}" Then
                                For Each strPriceDiffType As String In Splitstr


                                    Dim strNames() As String = strPriceDiffType.Split("|")
                                    Dim strRootName As String = strNames(0)
                                    '相同类型的差价累加计算
                                    Dim sum As Double = 0
                                    If strRootName = strName Then
                                        Dim strCodes As String = strNames(2)
                                        If Not strCodes = "" Then
                                            Dim strCodeSplit() As String = strCodes.Split("*")
                                            Dim strFilter As String = ""
                                            ' Codes "C01*C02" build "gljcode in ('C01','C02','')".
                                            ' The closing '' keeps the list valid after the
                                            ' trailing comma.
                                            For i1 As Integer = 0 To strCodeSplit.Length - 1
                                                strFilter = strFilter & "'" & strCodeSplit(i1) & "',"
                                            Next
                                            strFilter = "gljcode in (" & strFilter & "'')"
                                            dtOfFacePrice.DefaultView.RowFilter = strFilter
                                            For j As Integer = 0 To dtOfFacePrice.DefaultView.Count - 1
                                                ReportCommon.InsertCopy(cell, CType(toSheet, Short), cntCopySheet, rowFieldIdx, FromRowIndex, cntCopyRow, dataRowCount, dataColCount, False)
                                                Call FillCellData(cell, CType(toSheet, Short), dtOfFacePrice.DefaultView(j).Row, rowFieldIdx, dataColCount, strField, intDecDigits, PriceID)
                                                rowFieldIdx = rowFieldIdx + 1
                                                sum = sum + dtOfFacePrice.DefaultView(j).Row("total")
                                            Next
                                            ' Scans upward from the current row. The first row
                                            ' whose column 2 text equals the fee name, which is
                                            ' the lowest such row, receives the sum.
                                            For i2 As Integer = rowFieldIdx To 0 Step -1
                                                If .GetCellString(2, i2, toSheet).Equals(strName) Then
                                                    .SetCellDouble(totalCol, i2, toSheet, sum)
                                                    Exit For
                                                End If
                                            Next
                                        End If

                                    End If
                                Next
                            End If

                            '合并费用暂时作特殊处理
                            If strcalbase = "{其它费用}" Then
                                For i1 As Integer = 0 To dtOfFacePrice.Rows.Count - 1
                                    Dim str As String = "gljcode='{0}'"
                                    str = String.Format(str, CStr(dtOfFacePrice.Rows(i1)("gljcode")))
                                    dtOfFourPrice.DefaultView.RowFilter = str
                                    If dtOfFourPrice.DefaultView.Count > 0 Then
                                        If dtOfFacePrice.Rows(i1)("price") < 0 Then
                                            dtOfFacePrice.Rows(i1)("price") = dtOfFacePrice.Rows(i1)("price") * -1
                                            dtOfFacePrice.Rows(i1)("total") = dtOfFacePrice.Rows(i1)("total") * -1
                                        End If
                                        ReportCommon.InsertCopy(cell, CType(toSheet, Short), cntCopySheet, rowFieldIdx, FromRowIndex, cntCopyRow, dataRowCount, dataColCount, False)
                                        Call FillCellData(cell, CType(toSheet, Short), dtOfFacePrice.Rows(i1), rowFieldIdx, dataColCount, strField, intDecDigits, PriceID)
                                        rowFieldIdx = rowFieldIdx + 1
                                        sumamount = sumamount + dtOfFacePrice.Rows(i1)("total")
                                    End If

                                Next
                                For i2 As Integer = rowFieldIdx To 0 Step -1
                                    If .GetCellString(2, i2, toSheet).Equals(strName) Then
                                        .SetCellDouble(totalCol, i2, toSheet, sumamount)
                                        Exit For
                                    End If
                                Next
                            End If
                        Next

                        ' Every total line whose name starts with 小计 writes its total plus
                        ' sumamount into the lowest printed 小计 cell. When there are several such
                        ' lines, the last one processed wins.
                        For Each dtRow1 As DataRow In dtItemsTotal.Rows
                            Dim strName As String = dtRow1("Name")

                            If strName.StartsWith("小计") Then
                                Dim iamount As Double = 0
                                iamount = dtRow1("total")
                                For i1 As Integer = rowFieldIdx To 0 Step -1

                                    If .GetCellString(2, i1, toSheet).StartsWith("小计") Then
                                        .SetCellDouble(totalCol, i1, toSheet, iamount + sumamount)
                                        Exit For
                                    End If
                                Next

                            End If
                        Next
                        '删除每页超过的行
                        If rowFieldIdx <= (cntCopySheet * FromRowIndex + dataRowCount + cntCopyRow - 1) Then
                            Dim sumd As Double = 0
                            For i1 As Integer = (cntCopySheet * FromRowIndex + dataRowCount + cntCopyRow - 2) To (cntCopySheet * FromRowIndex + dataRowCount) Step -1
                                If .GetCellString(2, i1, toSheet).Replace(" ", "").Equals("合计") Or .GetCellString(2, i1, toSheet).Replace(" ", "").Equals("单价合计") Then
                                    sumd = .GetCellDouble(totalCol, i1, toSheet)
                                    .ClearArea(0, i1, .GetCols(toSheet), i1, toSheet, 1)
                                    Exit For
                                End If
                            Next
                            .SetCellDouble(totalCol, (cntCopySheet * FromRowIndex + dataRowCount + cntCopyRow - 1), toSheet, sumd)
                            .SetCellString(2, (cntCopySheet * FromRowIndex + dataRowCount + cntCopyRow - 1), toSheet, "合计")
                        End If
                        rowFieldIdx = rowFieldIdx + 1

                    Next

                    ' Over all rows up to GetRows inclusive, an amount of 100 is blanked wherever
                    ' the unit cell is empty. Columns come from the rowPos of the last
                    ' FillCellData call.
                    For i1 As Integer = 0 To .GetRows(toSheet)
                        If .GetCellString(rowPos(0), i1, toSheet).Trim.Equals("") And .GetCellDouble(rowPos(1), i1, toSheet) = 100 Then
                            .SetCellString(rowPos(1), i1, toSheet, "")
                        End If
                    Next

                End With
            Catch ex As Exception
                ' The progress form is closed here as well, and the code below still runs, so the
                ' template block is still removed.
                blnResult = False
                pb.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            ' The original template block is removed only when at least one copy was inserted.
            If cntCopySheet > 0 Then
                cell.DeleteRow(1, FromRowIndex, 0)
            End If

            pb.Close()
            pb = Nothing
            Return blnResult

        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try
    End Function
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Opens frmReportProjPrice preset from the stored option and turns the two checkboxes and the
    ''' fee-definition text into a new option. It saves and returns True when no option existed or
    ''' the new one is not Equal to the old one; otherwise it returns False without saving.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim oldOption As Object
        Dim newOption As Object
        Dim newFrmOption As option_report.frm_DiffPrice_Yunnan
        Dim strPriceDiffFee As String = ""

        Dim theFrm As option_report.frm_DiffPrice_Yunnan
        Dim theResult As Short

        oldOption = LoadOption()
        Dim _frmConfig As New frmReportProjPrice
        With _frmConfig
            '系统默认为差价
            If oldOption Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False
                strPriceDiffFee = ""
            Else
                theFrm = CType(oldOption, option_report.frm_DiffPrice_Yunnan)
                theResult = theFrm.o1
                ' Decodes o1 the same way WriteWorkSheet does. Any other value, including 0, only
                ' sets blnReport.
                If theResult = 1 Then
                    .blnReport = True
                ElseIf theResult = 2 Then
                    .blnDEunit = True
                ElseIf theResult = 3 Then
                    .blnReport = True
                    .blnDEunit = True
                Else
                    .blnReport = True
                End If
                '定义要计算的合并费用
                strPriceDiffFee = theFrm.Setup

            End If
            '定义要计算的合并费用
            ._strPriceDiffFee = strPriceDiffFee
            .sql = _module.Connection
            .blnisShowDiff = True
            .loadSet()
            .ShowDialog()
            ' The value is rebuilt from the checkboxes: first only gives 1, second only gives 2,
            ' both give 3, neither gives 0.
            newFrmOption = New option_report.frm_DiffPrice_Yunnan
            newFrmOption.o1 = 0
            If .CheckBox1.Checked Then newFrmOption.o1 = 1
            If .CheckBox2.Checked Then newFrmOption.o1 = CType(newFrmOption.o1 + 2, Short)
            newFrmOption.Setup = ._strPriceDiffFee
            newOption = newFrmOption
        End With
        _frmConfig.Dispose()
        If oldOption Is Nothing OrElse Not oldOption.Equals(newOption) Then
            Call SaveOption(newOption)
            Return True
        Else
            Return False
        End If
    End Function

    ' 功能:从配比表中替换相应内容
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCell50Lib.AxCell, _
                        ByVal curSheet As Integer, ByVal dtRow As DataRow, _
                        ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim SrcData As String
        Dim DestData As String
        Dim keyWord As String

        Dim sqlString As String
        Dim dataset As DataTable
        Dim newvalule As String
        Dim lastvalule As String
        Dim row As DataRow

        Dim datasetJx As DataTable
        Dim newvaluleJx As String
        Dim lastvaluleJx As String
        Dim rowJx As DataRow
        ' Visits the header rows and the footer rows of one block, skipping the data rows between
        ' them. In each cell the first {…} keyword is replaced by data for the price in dtRow. Any
        ' error is rethrown to the caller.
        Try
            With cell
                For i = RowHeadBegin To RowBottonEnd
                    ' When the loop passes the header's last row it jumps to the footer. With a
                    ' header of 31–35 and a footer starting at 55, row 36 becomes 55.
                    If i = RowHeadEnd + 1 Then
                        i = RowBottonBegin
                    End If
                    ' Column 0 and the last column are never scanned.
                    For j = 1 To .GetCols(curSheet) - 1
                        SrcData = .GetCellString(j, i, curSheet) & ""
                        DestData = SrcData
                        ' Only the first brace pair in a cell is considered, and it must open
                        ' before it closes. InStr is 1-based, hence the −1 for Substring:
                        ' "{DECODE}x" gives the keyword "{DECODE}".
                        If InStr(SrcData, "{") > 0 And InStr(SrcData, "}") > 0 And InStr(SrcData, "{") < InStr(SrcData, "}") Then
                            keyWord = SrcData.Substring(InStr(SrcData, "{") - 1, InStr(SrcData, "}") - InStr(SrcData, "{") + 1)
                            If keyWord.ToUpper = "{deunit}".ToUpper Then 'deunit
                                ' Uses the dtRow column named by the text between the braces as
                                ' written in the cell, e.g. "deunit".
                                DestData = Replace(SrcData, keyWord, dtRow.Item(keyWord.Substring(1, keyWord.Length - 2)))
                            ElseIf keyWord.ToUpper = "{DECODE}".ToUpper Then
                                ' Lists the ration codes linked to this price, joined with commas.
                                ' Right drops the leading comma added by the loop.
                                sqlString = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                       " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                dataset = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlString).Tables(0)
                                newvalule = ""
                                For Each row In dataset.Rows
                                    lastvalule = Trim(row.Item(0))
                                    newvalule = newvalule + "," + lastvalule
                                Next
                                If newvalule.Length > 0 Then newvalule = Right(newvalule, newvalule.Length - 1)
                                DestData = Replace(SrcData, keyWord, newvalule)
                            ElseIf keyWord.ToUpper = "{DECODEANDNUM}" Then
                                sqlString = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                       " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                datasetJx = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlString).Tables(0)
                                newvaluleJx = ""
                                For Each rowJx In datasetJx.Rows
                                    lastvaluleJx = Trim(rowJx(0))
                                    newvaluleJx = newvaluleJx + "," + lastvaluleJx & "*" & Val(Trim(rowJx(1) & ""))
                                Next
                                If newvaluleJx.Length > 0 Then newvaluleJx = Right(newvaluleJx, newvaluleJx.Length - 1)
                                DestData = Replace(SrcData, keyWord, newvaluleJx)
                            End If
                        End If
                        ' Cells whose text did not change are not rewritten.
                        If SrcData <> DestData Then
                            .SetCellString(j, i, curSheet, DestData)
                        End If
                    Next j
                Next i
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes one data row into sheet row curRow, column by column. Each field name loses its first
    ''' and last character ("[unit]" becomes "unit"). Returns a three-slot array with the unit and
    ''' amount column positions, −1 when absent. Any exception ends the loop, and the positions
    ''' found so far are still returned.
    ''' </summary>
    Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, _
                            ByVal curSheet As Integer, _
                            ByVal DtRow As DataRow, _
                            ByVal curRow As Integer, _
                            ByVal ColCount As Integer, _
                            ByVal strFiled() As String, _
                            ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()


        Dim arrPos() As Integer = New Integer(2) {}

        arrPos(0) = -1
        arrPos(1) = -1
        Try
            With cell
                For ColIndex As Integer = 1 To ColCount
                    ' Field names of two characters or fewer leave the column blank.
                    If strFiled(ColIndex).Length > 2 Then
                        Dim strName As String
                        strName = strFiled(ColIndex).Substring(1, strFiled(ColIndex).Length - 2)
                        If strName = "unit" Then
                            arrPos(0) = ColIndex
                        End If
                        If strName = "amount" Then
                            arrPos(1) = ColIndex

                        End If

                        ' The memo column shows the first cached memo whose price id and resource
                        ' name match this row. Single quotes in the name are doubled for the
                        ' filter.
                        If strName = "memo" Then
                            '暂时先取一次,以提高速度
                            If dtMemo Is Nothing Then
                                Dim sql As String
                                sql = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A " & _
                                         " , ProjPriceAndRation B , (select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  union select gljcode,name from " & _
                                         "pricemachine  union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) " & _
                                         "as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
                            End If
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(ColIndex, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                            End If
                        Else
                            ' Columns missing from the row's table, or holding DBNull, leave the
                            ' cell untouched.
                            If DtRow.Table.Columns.Contains(strName) AndAlso DtRow(strName) IsNot System.DBNull.Value Then
                                ' Numbers with a positive digit count are written only when
                                ' greater than 0, rounded through Format. With 2 digits, 3.14159
                                ' formats as "#.00" to 3.14. Other values are written as text.
                                If IsNumeric(DtRow(strName)) And intNumDigital(ColIndex) > 0 Then
                                    If DtRow(strName) > 0 Then
                                        Dim dblNum As Decimal
                                        Dim strDot As String
                                        dblNum = CDec(DtRow(strName))
                                        strDot = New String("0", intNumDigital(ColIndex))
                                        dblNum = CDec(Format(dblNum, "#." & strDot))
                                        .SetCellDouble(ColIndex, curRow, curSheet, CDbl(dblNum))
                                    End If
                                Else
                                    Dim strTemp As String
                                    strTemp = CType(DtRow(strName), String)
                                    .SetCellString(ColIndex, curRow, curSheet, strTemp)
                                End If
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception

        End Try
        Return arrPos

    End Function

End Class

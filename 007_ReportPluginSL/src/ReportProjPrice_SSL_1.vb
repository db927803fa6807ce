' Builds the sand-and-gravel process unit-price analysis report in a Cell spreadsheet control.
' WriteWorkSheet loads the stored report options, running SetReportFormat first if none exist. It
' then lets the user pick among price items of sort 8. For each chosen item it copies the template
' block, fills the header and footer placeholders through ReportFillHeadBottonOther and the base
' class, and writes each shown summary line and its detail rows through FillCellData. FillCellData
' returns the unit and amount columns, which a final pass over sheet 0 uses to blank amounts of
' 100. The database connection stays locked for the whole run.
Imports System.Data.SqlClient
Imports VbLibrary.DataLayer
Imports ZalbeRex.Static
Imports ZalbeRex.DataAccess
Imports ZalbeRex.DataAccess.PrjReport

''' <summary>
''' Report class for the framework; the three overridden properties name the report, its group and
''' its template file.
''' </summary>
Public Class ReportProjPrice_SSL_1
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase
    ''' <summary>
    ''' Memo rows for all ration details. They are loaded when FillCellData first meets a [memo]
    ''' column and reused for every later row; WriteWorkSheet resets this to Nothing so each run
    ''' reads fresh data.
    ''' </summary>
    Private dtMemo As DataTable

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.10、砂石料工序单价分析表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_砂石料工序单价分析表_2.cll"
        End Get
    End Property
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            '加锁
            _module.LockConnection()
            ' Holds the unit and amount column indexes from the most recent FillCellData call; the
            ' Finally pass below reads them, and they stay 0 if no detail row was written.
            Dim CellIndex(2) As Integer
            dtMemo = Nothing
            ' With no stored option, SetReportFormat shows the settings dialog with Cancel
            ' disabled and saves a choice, so the second LoadOption can return a value.
            Dim objOption As Object = LoadOption()
            If objOption Is Nothing Then  '无存储值
                SetReportFormat()
                objOption = LoadOption()
            End If
            Dim theFrmOption As option_report.frm_option = objOption
            Dim shtindex As Short = 1
            Dim blCount As Boolean = False

            ' When set, each block's total row is moved to the last body row of that block.
            blCount = theFrmOption.isEndTotal
            ' Selects price items of sort 8 that have a fee sort. Code and amount are constant
            ' placeholders, and unit is repeated as deunit so the {deunit} header token can be
            ' read from this row.
            Dim sql As String = " SELECT  c.pricecode  ,c.priceid,c.feesortID, ''as code, c.name,c.unit ,0 as amount,c.price ,c.constructplan , c.unit as deunit   FROM   ItemFetchFeeSort A, " _
           & " ProjPrice C  where   A.feesortid = c.feesortid  and c.pricesort=8 order by c.pricecode "

            Dim dt As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
            Dim frmSel As New frmReportPriceSel(dt)
            frmSel.ShowDialog()
            ' An empty selection means no filtering, and every row is output (see the check
            ' below).
            Dim Selected As ArrayList = frmSel._selected
            frmSel.Dispose()

            Dim frm As New frmReportPB
            ' Progress form; PBAdd returning True ends the loop early.
            frm.Show()
            Dim i As Integer
            Dim lngCols As Integer
            Dim lngRows As Integer
            Dim intRows As Integer
            Dim ColCount As Integer
            Dim HeadRowCount As Integer
            Dim strArea() As String
            Dim intFiled() As Integer
            Dim prictemid As Integer
            Dim dtpriceandration As DataTable
            Dim dtration As DataTable
            Dim InsertRowCount As Integer
            Dim sheetIndex As Short
            Dim BujianlieBiaName As New ArrayList
            Dim copyReportCount1 As Integer
            Dim FeesortIDTemp As Integer
            Dim isadd As Boolean = True
            Try
                With cell
                    sheetIndex = beginSheetIndex

                    ' Reads the template layout. lngCols is used as the row span of one report
                    ' block, HeadRowCount gives the header rows, intRows the body rows and
                    ' ColCount the data columns, and strArea and intFiled hold each column's
                    ' [field] name and decimal digits.
                    ReportGetTableProperty(cell, sheetIndex, lngCols, intRows, ColCount, HeadRowCount, strArea, intFiled, True)
                    '工序单价
                    frm.setPB(dt.Rows.Count, 0)
                    For Each dr As DataRow In dt.Rows
                        If frm.PBAdd(1) Then
                            Exit For
                        End If
                        prictemid = CType(dr("priceid"), Integer)

                        If Selected.Count > 0 AndAlso Selected.IndexOf(prictemid) < 0 Then
                            '没有选择则不输出
                            Continue For
                        End If
                        FeesortIDTemp = CType(dr("FeesortId"), Integer)

                        'datatable中含有的列，在此做了统一，因此以下对其进行赋值。实际上在招标文件中的此张表格
                        'datatable中包含的栏目和以上定义的栏目是不一样的。栏目设置在collumns.xml中十二列。在其他表格可能是16列。

                        Dim CostInsert As Hashtable = New Hashtable

                        Dim pricereport As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                        pricereport.TheModule = _module
                        pricereport.FeeSortID = FeesortIDTemp
                        ' Fills dtpriceandration with the summary lines and dtration with the
                        ' detail rows. CostInsert maps each summary line's name to a text that the
                        ' loop below uses both as a FetchFeeType name and as the GljSort filter
                        ' list.
                        pricereport.GenPriceReportTable(prictemid, dtpriceandration, dtration, CostInsert)
                        '复制模板

                        InsertCopy(cell, sheetIndex, copyReportCount1, -1, lngCols, intRows, HeadRowCount, ColCount, True)
                        '填充表头表尾
                        ReportFillHeadBottonOther(_module, cell, sheetIndex, dr, copyReportCount1 * lngCols + 1, copyReportCount1 * lngCols + HeadRowCount, copyReportCount1 * lngCols + HeadRowCount + intRows, (copyReportCount1 + 1) * lngCols)
                        ReportFillHeadBotton(_module, cell, sheetIndex, dr, copyReportCount1 * lngCols + 1, copyReportCount1 * lngCols + HeadRowCount, copyReportCount1 * lngCols + HeadRowCount + intRows, (copyReportCount1 + 1) * lngCols)

                        ' First body row of this block; for example, block index 2 with lngCols 20
                        ' and HeadRowCount 4 gives row 44. The template body is cleared before
                        ' filling.
                        lngRows = copyReportCount1 * lngCols + HeadRowCount
                        .ClearArea(1, lngRows, ColCount, lngRows + intRows - 1, sheetIndex, 1)
                        '填报价汇总
                        '入主材，下料，机械
                        For Each drpandration As DataRow In dtpriceandration.Rows
                            If drpandration("ISSHOW") = True Then
                                ' A name missing from CostInsert gives Nothing, which VB string
                                ' comparison treats like "". The summary line is then written, but
                                ' no details follow it.
                                Dim sort As String = CType(CostInsert(drpandration("name")), String)

                                ' Semi-finished price lines get no summary row of their own; only
                                ' their detail rows are written.
                                If sort <> FetchFeeType.SemiPrice.ToString Then
                                    InsertCopy(cell, sheetIndex, copyReportCount1, lngRows, lngCols, intRows, HeadRowCount, ColCount, False)
                                    ReportCommon.FillCellData(cell, sheetIndex, drpandration, lngRows, ColCount, strArea, intFiled)
                                    lngRows += 1
                                End If

                                ' UserCode of a semi-finished line holds space-separated codes,
                                ' which are handed out in order to the matching detail rows. With
                                ' "S1 S2" and three detail rows, rows 0 and 1 get S1 and S2, and
                                ' row 2 keeps its own UserCode.
                                Dim semiCode() As String = Nothing
                                If sort = FetchFeeType.SemiPrice.ToString Then
                                    semiCode = CType(drpandration("UserCode"), String).Split(New Char() {" "c})
                                End If


                                ' OtherConstantFees lines, like lines with an empty sort, get no
                                ' detail rows.
                                If sort <> "" And sort <> FetchFeeType.OtherConstantFees.ToString Then
                                    ' The filter is set on the shared DefaultView and stays in
                                    ' place until the next summary line replaces it.
                                    dtration.DefaultView.RowFilter = "GljSort in (" & sort & ")"
                                    For i = 0 To dtration.DefaultView.Count - 1
                                        If sort = FetchFeeType.SemiPrice.ToString _
                                            AndAlso i < semiCode.Length Then
                                            dtration.DefaultView.Item(i).Row("UserCode") = semiCode(i)
                                        End If
                                        InsertCopy(cell, sheetIndex, copyReportCount1, lngRows, lngCols, intRows, HeadRowCount, ColCount, False)
                                        ' Only the indexes from the last detail row written
                                        ' survive in CellIndex.
                                        CellIndex = FillCellData(cell, sheetIndex, dtration.DefaultView.Item(i).Row, lngRows, ColCount, strArea, intFiled, prictemid)
                                        lngRows += 1
                                    Next i
                                End If
                            End If
                        Next

                        ' The total row is moved only if filling has not passed the block's last
                        ' body row, which is block start + HeadRowCount + intRows - 1.
                        If blCount = True AndAlso lngRows <= copyReportCount1 * lngCols + HeadRowCount + intRows - 1 Then
                            ' Defaults to the sheet's column count, then takes the column whose
                            ' field is [TOTAL] in any case.
                            Dim col As Integer = .GetCols(sheetIndex)
                            For i = 0 To strArea.Length - 1
                                If Not strArea(i) Is Nothing AndAlso strArea(i).Replace("[", "").Replace("]", "").ToUpper().Equals("TOTAL") Then
                                    col = i
                                    Exit For
                                End If
                            Next

                            Dim total As Double = 0
                            Dim ii As Integer
                            ' Scans upward from the second-to-last body row for the first column-2
                            ' label matching one of the four total captions, with spaces ignored.
                            ' It takes that row's value from the TOTAL column and clears the row;
                            ' if nothing matches, total stays 0.
                            For ii = copyReportCount1 * lngCols + HeadRowCount + intRows - 2 To copyReportCount1 * lngCols + HeadRowCount Step -1
                                If .GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("合计") Or .GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("单价合计") _
                                    Or .GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("建筑工程单价") Or .GetCellString(2, ii, sheetIndex).Replace(" ", "").Equals("安装工程单价") Then
                                    total = .GetCellDouble(col, ii, sheetIndex)
                                    .ClearArea(0, ii, .GetCols(sheetIndex), ii, sheetIndex, 1)
                                    Exit For
                                End If
                            Next
                            ' Writes the found total and the caption 合计 on the last body row of
                            ' the block.
                            .SetCellDouble(col, CInt(copyReportCount1 * lngCols + HeadRowCount + intRows - 1), sheetIndex, total)
                            .SetCellString(2, CInt(copyReportCount1 * lngCols + HeadRowCount + intRows - 1), sheetIndex, "合计")
                        End If

                        lngRows += 1
                    Next
                End With
            Catch ex As Exception
                ' After a failure while filling, the method returns False after the cleanup below;
                ' blocks already written remain on the sheet.
                isadd = False
                frm.Close()
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Finally
                Try
                    With cell
                        ' Runs over every row of sheet 0; a 100 in the amount column is blanked
                        ' when the unit cell is empty or 元. Any error in this pass is swallowed.
                        For lngRows = 0 To .GetRows(0)
                            If (.GetCellString(CellIndex(0), lngRows, 0).Trim.Equals("") Or .GetCellString(CellIndex(0), lngRows, 0).Trim.Equals("元")) And .GetCellDouble(CellIndex(1), lngRows, 0) = 100 Then
                                .SetCellString(CellIndex(1), lngRows, 0, "")
                            End If
                        Next
                    End With
                Catch ex As Exception

                End Try
            End Try


            frm.Close()
            ' The top of sheet 0 is trimmed with DeleteRow(1, lngCols, 0) only when the block
            ' counter is non-zero.
            If copyReportCount1 > 0 Then cell.DeleteRow(1, lngCols, 0)

            Return isadd
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Return False
        Finally
            _module.UnLockConnection()
        End Try
    End Function

    ''' <summary>
    ''' Replaces the first {...} token in each header and footer cell, but only for the three
    ''' report-specific tokens; other tokens are left for later processing. Every error is
    ''' swallowed, and the Function returns no value.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, _
    ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try
            Dim i As Integer
            Dim j As Integer
            Dim strCellText As String
            Dim strCellTextInput As String
            Dim strTemp As String
            Dim dt As DataTable
            Dim sqlcmd As String
            Dim dr As DataRow
            Dim code As String

            Dim dtRation As DataTable
            Dim sql As String
            Dim drRation As DataRow
            Dim strRation As String
            Dim rationcode As String
            With cell
                For i = RowHeadBegin To RowBottonEnd
                    ' One loop covers two ranges: when i passes RowHeadEnd, it jumps to
                    ' RowBottonBegin. With a header of rows 1-4 and a footer of rows 30-32, the
                    ' loop visits 1, 2, 3, 4, 30, 31 and 32.
                    If i = RowHeadEnd + 1 Then i = RowBottonBegin
                    For j = 1 To .GetCols(curSheet) - 1
                        strCellText = .GetCellString(j, i, curSheet) & ""
                        strCellTextInput = strCellText
                        ' Only the first brace pair is taken. Because InStr is 1-based, the
                        ' Substring start is shifted by one: "单位：{deunit}" has braces at 4 and 11
                        ' and yields the 8-character "{deunit}".
                        If InStr(strCellText, "{") > 0 And InStr(strCellText, "}") > 0 And InStr(strCellText, "{") < InStr(strCellText, "}") Then
                            strTemp = strCellText.Substring(InStr(strCellText, "{") - 1, InStr(strCellText, "}") - InStr(strCellText, "{") + 1)
                            ' {deunit}, {DECODE} and {DECODEANDNUM} are matched in any case. For
                            ' {deunit}, the text inside the braces is used as the column name in
                            ' dtRow.
                            If strTemp.ToUpper() = "{deunit}".ToUpper Then
                                ' Reads the deunit column that WriteWorkSheet's query supplies.
                                strCellText = Replace(strCellText, strTemp, dtRow(strTemp.Substring(1, strTemp.Length - 2)))
                            ElseIf strTemp.ToUpper() = "{DECODE}" Then
                                '获取编码
                                sqlcmd = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " _
                                & " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))

                                ' Codes of all rations linked to this price item.
                                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlcmd).Tables(0)

                                code = ""
                                For Each dr In dt.Rows
                                    rationcode = Microsoft.VisualBasic.Trim(dr.Item(0))
                                    code = code & "," & rationcode
                                Next
                                ' Trimmed codes are comma-joined, and Right cuts the leading comma
                                ' from the first append; with no rows the text becomes empty.
                                If code.Length > 0 Then code = Microsoft.VisualBasic.Right(code, code.Length - 1)

                                strCellText = Replace(strCellText, strTemp, code)


                            ElseIf strTemp.ToUpper() = "{DECODEANDNUM}" Then
                                '获取编码和数量
                                sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " _
                                & " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))

                                dtRation = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)

                                strRation = ""
                                For Each drRation In dtRation.Rows
                                    rationcode = Microsoft.VisualBasic.Trim(drRation.Item(0))

                                    ' Each entry is code*amount, with Val parsing the trimmed
                                    ' amount, so a blank amount becomes 0; rows (A1, 2.5) and (B2,
                                    ' 3) yield "A1*2.5,B2*3".
                                    strRation = strRation & "," & rationcode & "*" & Val(Microsoft.VisualBasic.Trim(drRation.Item(1) & ""))

                                Next

                                If strRation.Length > 0 Then strRation = Microsoft.VisualBasic.Right(strRation, strRation.Length - 1)
                                strCellText = Replace(strCellText, strTemp, strRation)
                            End If

                        End If
                        ' The cell is written back only when a replacement changed its text.
                        If strCellTextInput <> strCellText Then
                            .SetCellString(j, i, curSheet, strCellText)
                        End If
                    Next
                Next
            End With

        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Writes one row from the [field] names in strFiled, columns 1 to ColCount. It returns the
    ''' unit and amount column indexes, with -1 where a field is absent. A field DtRow lacks is
    ''' skipped. Errors are swallowed.
    ''' </summary>
    Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()
        Dim CellIndex(2) As Integer
        Dim I As Integer
        ' -1 marks a column not present in the template.
        CellIndex(0) = -1
        CellIndex(1) = -1
        Try
            With cell
                Dim str As String
                For I = 1 To ColCount
                    ' Field texts of two characters or fewer are skipped. strFiled(0) is never
                    ' read because columns start at 1.
                    If strFiled(I).Length > 2 Then
                        str = strFiled(I).Substring(1, strFiled(I).Length - 2)
                        If str = "unit" Then
                            CellIndex(0) = I
                        End If
                        If str = "amount" Then
                            CellIndex(1) = I
                        End If
                        ' The memo column is filled from the cached memo table, matched on this
                        ' price item and the detail row's name.
                        If str = "memo" Then
                            If dtMemo Is Nothing Then
                                ' Every ration detail with a non-blank memo, joined to the price
                                ' items using that ration and to a name from the union of the
                                ' manual, material, machine and assort tables and ProjPrice rows
                                ' of sort 4.
                                Dim strsql As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A " & _
" , ProjPriceAndRation B , (select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine  union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C where a.rationid=b.rationid " _
& " and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"

                                dtMemo = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strsql).Tables(0)
                            End If
                            Dim memoName As String = DtRow("name") & ""
                            ' Single quotes are doubled for the RowFilter expression; only the
                            ' first match is written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & memoName.Replace("'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(I, curRow, curSheet, dtMemo.DefaultView.Item(0).Row("memo"))
                            End If
                        Else
                            If DtRow.Table.Columns.Contains(str) AndAlso DtRow.Item(str) IsNot System.DBNull.Value Then
                                ' Numeric values with a digits setting are written only when
                                ' greater than 0. They are rounded by Format with "#." plus that
                                ' many zeros, so 2 digits turn 3.14159 into "3.14", stored back as
                                ' 3.14. Zero and negative values leave the cell empty.
                                If IsNumeric(DtRow.Item(str)) And intNumDigital(I) > 0 Then
                                    If DtRow.Item(str) > 0 Then
                                        Dim tempValue As Decimal = CType(DtRow.Item(str), Decimal)
                                        Dim STR5 As String = New String("0", intNumDigital(I))
                                        tempValue = Format(tempValue, "#." & STR5)
                                        .SetCellDouble(I, curRow, curSheet, tempValue)
                                    End If
                                Else
                                    ' Non-numeric values, and values in columns with 0 digits, are
                                    ' written as text.
                                    Dim tempValue As String = CType(DtRow.Item(str), String)
                                    .SetCellString(I, curRow, curSheet, tempValue)
                                End If
                            End If
                        End If
                    End If

                Next

            End With
        Catch ex As Exception

        End Try
        Return CellIndex
    End Function
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Shows the option dialog and returns True only when a new option was saved.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim objOption As Object = LoadOption()

        Dim frmSelOption As New frmReportProjPrice
        With frmSelOption
            ' On first use, the dialog opens with report forced on and end-total off, and with
            ' CheckBox1 and Cancel disabled, so a first choice must be confirmed.
            If objOption Is Nothing Then
                .blnReport = True
                .CheckBox1.Enabled = False
                .btnCancel.Enabled = False
                .IsendTotal = False
            End If
            .loadSet()

            .ShowDialog()


        End With
        ' Only the report flag, the price number and the end-total flag are kept from the dialog.
        Dim tempOption As New option_report.frm_option
        tempOption.report = frmSelOption.blnReport
        tempOption.dblprice = frmSelOption.dblPriceNum
        tempOption.isEndTotal = frmSelOption.IsendTotal
        frmSelOption.Dispose()
        ' The option is saved when nothing was stored or when Equals reports that the stored
        ' option differs.
        If objOption Is Nothing OrElse Not objOption.Equals(tempOption) Then
            SaveOption(tempOption)
            Return True
        End If
        Return False
    End Function
End Class

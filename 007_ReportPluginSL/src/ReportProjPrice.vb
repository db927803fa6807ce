' Builds a unit price analysis report in a Cell control sheet, placing up to dblprice prices side
' by side on each page copied from a template block at the top of the sheet. WriteWorkSheet reads
' the price list from PR_Report_ProjPrice and lets the user pick prices. For each price,
' PriceAbalyseReport supplies a summary table, a detail table and a name-to-GljSort map.
' getSpecialTable and ChangeORinsertRows fold a page's tables into one table with numbered
' amount_/total_ columns, and MergePageCodes folds the maps. ReportFillHeadBottonOther fills
' header and footer placeholders, FillCellData writes body rows and reports where the unit and
' amount columns are, and a final pass blanks some amounts of 100.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports ZalbeRex.Dialog
Imports ZalbeRex.Static
Imports VbLibrary.DataLayer
Imports AxCELL50Lib
Imports System.Data.SqlClient

Public Class ReportProjPrice
    Inherits ReportBase

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.12_浙江、安装工程单价分析表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_安装工程单价分析表.cll"
        End Get
    End Property

    '自己定义的数据表
    Dim dtMemo As DataTable

    ''' <summary>
    ''' Returns True once the loop has finished writing pages and False when an error is shown. The
    ''' connection lock taken first is released in the outer Finally on every path, including the
    ''' inner Return False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            _module.LockConnection()

            Dim curBook As Short = 1
            ' Clearing the memo cache makes FillCellData reload memo rows for this run instead of
            ' reusing rows from an earlier report.
            dtMemo = Nothing
            Dim priceNum As Int16 = 2               '价格数量
            Dim retOption As Object = LoadOption()
            ' With no saved options, the format dialog is shown (with cancel disabled) and the
            ' options are read again.
            If retOption Is Nothing Then
                SetReportFormat()
                retOption = LoadOption()
            End If

            '定义设置好的报表参数option_report
            Dim option_report As option_report.frm_option = retOption

            '定义是否只打印注意事项
            Dim ReportNote As Int16 = 0
            ' With report set, ReportNote 1 goes to the procedure, and the duplicate priceid check
            ' in the loop below is skipped.
            If option_report.report = True Then
                ReportNote = 1
            End If
            priceNum = option_report.dblprice
            ' These arrays take priceNum as their upper bound, but only slots 0 to priceNum-1 are
            ' used; each slot holds one price of the page being assembled.
            Dim dtArray(priceNum) As DataTable      '数据行的数组
            Dim dtArrayIsFrm(priceNum) As DataTable      '数据行的数组
            Dim dtRow(priceNum) As DataRow
            '定义合计行位置
            Dim isTotal() As Integer = New Integer(priceNum + 1) {}
            Dim arrSortType As ArrayList

            Dim sqlText As String

            '条件1反映报表条件 '单位工程ID 
            sqlText = " exec PR_Report_ProjPrice  " & ReportNote & ",'',2"

            Dim dtMain As DataTable
            dtMain = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlText).Tables(0)

            ' _selected holds the chosen priceid values; an empty list means every row of dtMain
            ' is reported.
            Dim frm As New frmReportPriceSel(dtMain)
            frm.ShowDialog()
            arrSortType = frm._selected
            frm.Dispose()

            Dim frmMain As New frmReportPB()
            frmMain.Show()
            Dim lastpricenum As Integer = 1
            Dim rows As Integer
            Dim headRows As Integer
            Dim bottomRows As Integer
            Dim curSheet As Short
            Dim ColCount As Integer
            Dim ColHeadBottom As Integer
            '定义字段数组 
            Dim strFiled() As String
            '定义字段的小数位数数组
            Dim intNumDigital() As Integer
            Try
                With cell
                    curSheet = beginSheetIndex
                    ' The values read here are used below: headRows as the height of one page
                    ' block, ColHeadBottom as the header height, strFiled as each column's
                    ' placeholder and intNumDigital as each column's decimals.
                    ReportGetTableProperty(cell, curSheet, headRows, bottomRows, ColCount, ColHeadBottom, strFiled, intNumDigital, True)
                    frmMain.setPB(dtMain.Rows.Count, 0) '设置进度提示条

                    Dim pricecics As Integer = 0
                    Dim ID As Integer
                    Dim ds As DataTable
                    Dim dataTotal As DataTable
                    Dim flagP As Boolean = True
                    Dim arrayFeeId As New ArrayList
                    Dim pageSubTotal As New Hashtable
                    ' pagePriceIds(k) keeps the priceid placed in slot k of the current page, for
                    ' PageMemoPriceId.
                    Dim pagePriceIds(priceNum - 1) As Integer
                    ' lastIndex is the last dtMain row that will be reported, so the final partial
                    ' page can be flushed there. Example: priceids 5, 7, 9 with 5 and 7 selected
                    ' give lastIndex 1.
                    Dim lastIndex As Integer = dtMain.Rows.Count - 1
                    If arrSortType.Count > 0 Then
                        Do While lastIndex >= 0 AndAlso arrSortType.IndexOf(CInt(dtMain.Rows(lastIndex).Item("priceid"))) < 0
                            lastIndex -= 1
                        Loop
                    End If
                    For rowIndex As Integer = 0 To dtMain.Rows.Count - 1
                        Dim row As DataRow = dtMain.Rows(rowIndex)
                        ' When PBAdd returns True the loop stops; pages already written stay in
                        ' the sheet.
                        If frmMain.PBAdd(1) Then
                            Exit For
                        End If
                        ID = CInt(row.Item("priceid"))
                        If arrSortType.Count > 0 Then
                            If (arrSortType.IndexOf(ID) < 0) Then
                                Continue For
                            End If
                        End If

                        ' In ReportNote 0 mode a priceid seen earlier is not analysed again, and
                        ' flagP False means the row adds nothing to the page.
                        If ReportNote = 0 Then
                            If arrayFeeId.Contains(ID) Then
                                flagP = False
                            Else
                                arrayFeeId.Add(ID)
                                flagP = True
                            End If
                        Else
                            flagP = True
                        End If
                        ' The last selected row still goes in so a half-filled page is written out.
                        If flagP Or rowIndex = lastIndex Then
                            Dim SubTotalPrice As New Hashtable
                            If flagP Then
                                Dim feeId As Integer = row.Item("FeesortId")
                                Dim useprice As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                                useprice.TheModule = _module
                                useprice.FeeSortID = feeId
                                ' The tables filled by this call go into slot pricecics. Example
                                ' with priceNum 2: prices A and B fill slots 0 and 1, and the page
                                ' is written on B's row.
                                useprice.GenPriceReportTable(ID, ds, dataTotal, SubTotalPrice)
                                MergePageCodes(pageSubTotal, SubTotalPrice)
                                dtArray(pricecics) = ds
                                dtArrayIsFrm(pricecics) = dataTotal
                                dtRow(pricecics) = row
                                pagePriceIds(pricecics) = ID
                                pricecics = pricecics + 1
                            End If
                            ' The second condition writes a partial page at lastIndex; pricecics >
                            ' 0 prevents an empty page when the page was just flushed or the last
                            ' row was a skipped duplicate.
                            If pricecics = priceNum Or (rowIndex = lastIndex And pricecics > 0) Then
                                pricecics = 0
                                ' Summary tables merge with isfrm True, so names missing from the
                                ' first price's table are dropped. Detail tables merge with False,
                                ' so extra resources are added as rows.
                                ds = getSpecialTable(priceNum, dtArray, True)
                                dataTotal = getSpecialTable(priceNum, dtArrayIsFrm, False)

                                ' Emptied slots matter because getSpecialTable stops at the first
                                ' Nothing, which marks where a later partial page ends.
                                For i As Integer = 0 To priceNum - 1
                                    dtArray(i) = Nothing
                                    dtArrayIsFrm(i) = Nothing
                                Next
                                ' Page rows below are offsets of rows*headRows; rows 1 to headRows
                                ' form the template block that is deleted at the end.
                                InsertCopy(cell, curSheet, rows, -1, headRows, bottomRows, ColHeadBottom, ColCount, True)
                                Dim fillCell As Integer = 0
                                ' Each filled slot gets its header and footer filled. At the first
                                ' empty slot, header cells to the right of fillCell (from the
                                ' previous slot) are cleared, so a partial page shows no leftover
                                ' placeholders.
                                For i As Integer = 0 To priceNum - 1
                                    If dtRow(i) Is Nothing Then
                                        Try
                                            .ClearArea(fillCell + 1, rows * headRows + 1, .GetCols(curSheet) - 1, rows * headRows + ColHeadBottom - 2, curSheet, 1)
                                        Catch ex As Exception
                                        End Try
                                        Exit For
                                    Else
                                        ' The placeholder column found here is handed on to
                                        ' ReportFillHeadBotton_1 as its starting point.
                                        fillCell = ReportFillHeadBottonOther(_module, cell, curSheet, dtRow(i), rows * headRows + 1, rows * headRows + ColHeadBottom, rows * headRows + ColHeadBottom + bottomRows, (rows + 1) * headRows)
                                        ReportCommon.ReportFillHeadBotton_1(_module, cell, curSheet, dtRow(i), rows * headRows + 1, rows * headRows + ColHeadBottom, rows * headRows + ColHeadBottom + bottomRows, (rows + 1) * headRows, fillCell)
                                    End If
                                Next
                                For i As Integer = 0 To priceNum - 1
                                    dtRow(i) = Nothing
                                Next
                                ' curRowOther starts at the last header row; bottomRows rows from
                                ' there are cleared before data rows are inserted.
                                Dim curRowOther As Integer = rows * headRows + ColHeadBottom
                                .ClearArea(1, curRowOther, ColCount, curRowOther + bottomRows - 1, curSheet, 1)
                                ' First pass: for each visible summary row, its merged codes
                                ' select detail rows. Example: pageSubTotal("X") = "1,2" gives
                                ' filter "GljSort in (1,2)". The OtherConstantFees marker is never
                                ' used as a filter.
                                For Each rowds1 As DataRow In ds.Rows
                                    If rowds1.Item("ISSHOW") = True Then
                                        Dim strcode As String
                                        strcode = pageSubTotal.Item(rowds1.Item("name"))
                                        If strcode <> "" And strcode <> FetchFeeType.OtherConstantFees.ToString Then
                                            dataTotal.DefaultView.RowFilter = "GljSort in (" & strcode & ")"
                                            For j As Integer = 0 To dataTotal.DefaultView.Count - 1
                                                InsertCopy(cell, curSheet, rows, curRowOther, headRows, bottomRows, ColHeadBottom, ColCount, False)
                                                isTotal = FillCellData(cell, curSheet, dataTotal.DefaultView.Item(j).Row, curRowOther, ColCount, strFiled, intNumDigital, ReportProjPrice_Fundation.PageMemoPriceId(dataTotal.DefaultView.Item(j).Row, pagePriceIds, ID), priceNum)
                                                curRowOther = curRowOther + 1
                                            Next
                                        End If
                                    End If

                                Next
                                ' Second pass: the visible summary rows follow all the detail rows
                                ' written above.
                                For Each rowds As DataRow In ds.Rows
                                    If rowds.Item("ISSHOW") = True Then
                                        InsertCopy(cell, curSheet, rows, curRowOther, headRows, bottomRows, ColHeadBottom, ColCount, False)
                                        isTotal = FillCellData(cell, curSheet, rowds, curRowOther, ColCount, strFiled, intNumDigital, ReportProjPrice_Fundation.PageMemoPriceId(rowds, pagePriceIds, ID), priceNum)
                                        curRowOther = curRowOther + 1
                                    End If
                                Next
                                curRowOther = curRowOther + 1
                                ' A fresh map makes the next page collect only its own prices'
                                ' codes.
                                pageSubTotal = New Hashtable
                            End If
                        End If
                    Next
                End With
            Catch ex As Exception
                ' The Finally below still runs after this Return False.
                frmMain.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                Try
                    With cell
                        ' For each row of sheet 0 whose unit cell in column isTotal(0) is blank or
                        ' 元, any amount column isTotal(1..priceNum) holding exactly 100 is
                        ' blanked. isTotal comes from the last FillCellData call, and errors in
                        ' this pass are ignored.
                        For i As Integer = 0 To .GetRows(0)
                            If .GetCellString(isTotal(0), i, 0).Trim().Equals("") _
                                Or .GetCellString(isTotal(0), i, 0).Trim().Equals("元") Then
                                For k As Integer = 1 To priceNum
                                    If .GetCellDouble(isTotal(k), i, 0) = 100 Then
                                        .SetCellString(isTotal(k), i, 0, "")
                                    End If
                                Next
                            End If

                        Next
                    End With
                Catch ex As Exception

                End Try

            End Try
            frmMain.Close()
            frmMain = Nothing
            ' When at least one page was written, the template block in rows 1 to headRows is
            ' deleted, so only the pages remain.
            If rows > 0 Then
                cell.DeleteRow(1, headRows, 0)
            End If

            WriteWorkSheet = True

            Exit Function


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
    ''' Returns True only when options were saved; it returns False when the dialog leaves them
    ''' unchanged. On first use, blnReport is forced True and cancel is disabled, so an option set
    ''' is always produced.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim retOption As Object = LoadOption()

        Dim frm As New frmReportProjPrice
        With frm
            If retOption Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False
            End If
            .loadSet()
            .ShowDialog()
        End With
        Dim option_report As New option_report.frm_option
        option_report.report = frm.blnReport
        option_report.dblprice = frm.dblPriceNum
        frm.Dispose()
        Dim newOption As Object = option_report
        If retOption Is Nothing OrElse Not retOption.Equals(newOption) Then
            SaveOption(newOption)
            Return True
        End If
    End Function

    '空白行的内容填充        
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer) As Integer
        ' Returns FailedCol: the column of the first {…} placeholder in the last row processed,
        ' kept from an earlier row when later rows have none, or 0 when none is found. Exceptions
        ' are swallowed and the value found so far is returned.
        Dim FailedCol As Integer = 0
        Dim curRow As Integer
        Dim curCol As Integer
        Dim oldValue, newValue As String
        Dim TempStr As String
        Try
            With cell
                ' Only header and footer rows are visited. Example with rows 0, headRows 20,
                ' ColHeadBottom 6 and bottomRows 10: rows 1 to 6, then 16 to 20.
                For curRow = RowHeadBegin To RowBottonEnd
                    If curRow = RowHeadEnd + 1 Then
                        curRow = RowBottonBegin
                    End If
                    If curRow = RowHeadEnd + 1 Then
                        curRow = RowBottonBegin
                    End If
                    '标题行、底行的填充
                    '得到最右侧的列
                    For curCol = 1 To .GetCols(curSheet) - 1
                        TempStr = .GetCellString(curCol, curRow, curSheet) & ""
                        oldValue = TempStr
                        If InStr(TempStr, "{") > 0 And InStr(TempStr, "}") > 0 And InStr(TempStr, "{") < InStr(TempStr, "}") Then
                            FailedCol = curCol
                            Exit For
                        End If
                    Next

                    ' Only columns up to the first placeholder cell are processed, so in each row
                    ' at most one cell is substituted here, and only the first {…} inside it.
                    For curCol = 1 To FailedCol
                        TempStr = .GetCellString(curCol, curRow, curSheet) & ""
                        newValue = TempStr
                        If InStr(TempStr, "{") > 0 And InStr(TempStr, "}") > 0 And InStr(TempStr, "{") < InStr(TempStr, "}") Then

                            Dim fieldStr As String
                            ' fieldStr is the first braced token including its braces, for example
                            ' "{DECODE}" taken from "Code: {DECODE}".
                            fieldStr = TempStr.Substring(InStr(TempStr, "{") - 1, InStr(TempStr, "}") - InStr(TempStr, "{") + 1)
                            ' {deunit}, {DECODE} and {DECODEANDNUM} match in any case.
                            If fieldStr.ToUpper() = "{deunit}".ToUpper Then
                                ' The text between the braces, as written in the template, is used
                                ' as the column name in dtRow.
                                TempStr = Replace(TempStr, fieldStr, dtRow.Item(fieldStr.Substring(1, fieldStr.Length - 2)))
                            ElseIf fieldStr.ToUpper = "{DECODE}" Then
                                Dim str As String
                                Dim dtNew As DataTable
                                Dim str1 As String, strall As String = ""
                                Dim dsnew As DataRow
                                ' Ration codes linked to this price through ProjPriceAndRation are
                                ' joined with commas and the leading comma is dropped. Example: A1
                                ' and B2 give "A1,B2"; no rows give an empty string.
                                str = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow.Item("priceId")
                                dtNew = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, str).Tables(0)
                                For Each dsnew In dtNew.Rows
                                    str1 = Trim(dsnew.Item(0))
                                    strall &= "," & str1
                                Next
                                If Len(strall) > 0 Then
                                    strall = Right(strall, strall.Length - 1)
                                End If
                                TempStr = Replace(TempStr, fieldStr, strall)
                            ElseIf fieldStr.ToUpper = "{DECODEANDNUM}" Then
                                Dim str As String, strall As String = ""
                                Dim dtNew As DataTable
                                Dim str1 As String
                                Dim dsnew As DataRow
                                str = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow.Item("priceId")
                                dtNew = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, str).Tables(0)
                                For Each dsnew In dtNew.Rows
                                    str1 = Trim(dsnew.Item(0))
                                    ' Each code is followed by its linked amount; Val turns a null
                                    ' or non-numeric amount into 0, giving for example
                                    ' "A1*2,B2*0".
                                    strall &= "," & str1 & "*" & Val(Trim(dsnew.Item(1) & ""))
                                Next
                                If Len(strall) > 0 Then
                                    strall = Right(strall, strall.Length - 1)
                                End If
                                TempStr = Replace(TempStr, fieldStr, strall)
                            End If
                        End If
                        ' The cell is written only when a substitution changed its text.
                        If newValue <> TempStr Then
                            .SetCellString(curCol, curRow, curSheet, TempStr)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception
        End Try
        ReportFillHeadBottonOther = FailedCol
    End Function

    '填写报表内数据
    Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer, ByVal PpriceNum As Int32) As Integer()
        ' Index 0 gets the unit column, index 1 the amount column and index n the amount_n column;
        ' -1 means not found, and the last slot stays 0.
        Dim intisTotal(PpriceNum + 1) As Integer
        Dim curCol As Integer
        Dim strFieldName As String
        For i As Integer = 0 To PpriceNum
            intisTotal(i) = -1
        Next
        Try
            With cell
                For curCol = 1 To ColCount
                    ' Each strFiled entry is a placeholder with one character on each side, so
                    ' "{price}" gives "price"; entries of two characters or fewer are skipped.
                    If strFiled(curCol).Length > 2 Then
                        strFieldName = strFiled(curCol).Substring(1, strFiled(curCol).Length - 2)
                        If strFieldName = "unit" Then
                            intisTotal(0) = curCol
                        End If
                        If strFieldName = "amount" Then
                            intisTotal(1) = curCol
                        End If
                        If strFieldName.StartsWith("amount") And Not strFieldName = "amount" Then
                            ' The last character is the slot, so "amount_3" maps to index 3; only
                            ' one-digit suffixes can be told apart.
                            intisTotal(CInt(strFieldName.Substring(strFieldName.Length - 1))) = curCol
                        End If
                        If strFieldName = "memo" Then
                            '意思是只取一次，多次调用只取第一次的即可
                            If dtMemo Is Nothing Then
                                ' The memo query covers ration details with non-blank memos across
                                ' all prices, with resource names taken from the price tables; the
                                ' result is kept in dtMemo and only filtered on later calls.
                                Dim str As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , (select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine  union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, str).Tables(0)
                            End If
                            ' Single quotes in the name are doubled for the filter, and the first
                            ' matching memo is written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(curCol, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                            End If
                        Else
                            '表示不为空的时候
                            If DtRow.Table.Columns.Contains(strFieldName) AndAlso Not DtRow.Item(strFieldName) Is DBNull.Value Then
                                '处理小数点的显示
                                If IsNumeric(DtRow.Item(strFieldName)) And intNumDigital(curCol) > 0 Then
                                    ' Only positive numbers are written. Format rounds to the
                                    ' column's decimals, and the result is turned back into a
                                    ' Decimal: 3.456 with 2 digits gives "3.46", then 3.46. Zero
                                    ' and negative values leave the cell empty.
                                    If DtRow.Item(strFieldName) > 0 Then
                                        Dim num As Decimal = DtRow.Item(strFieldName)
                                        Dim lnumstr As String
                                        lnumstr = New String("0"c, intNumDigital(curCol))
                                        num = Format(num, "#." + lnumstr)
                                        .SetCellDouble(curCol, curRow, curSheet, num)
                                    End If
                                Else
                                    ' Non-numeric values, and numbers in columns with no decimals
                                    ' set, are written as text. Any exception ends the loop, and
                                    ' the column map found so far is returned.
                                    Dim strValue As String
                                    strValue = DtRow.Item(strFieldName)
                                    .SetCellString(curCol, curRow, curSheet, strValue)
                                End If
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
        End Try

        Return intisTotal
    End Function

    ''' <summary>
    ''' Requires tbArray(0) to be set and changes that table in place. Example with PpriceNum 3:
    ''' amount_2, total_2, amount_3 and total_3 are added, and the first price keeps its own amount
    ''' and total columns. Slots after the first Nothing are ignored.
    ''' </summary>
    Public Function getSpecialTable(ByVal PpriceNum As Short, ByVal tbArray() As DataTable, ByVal isfrm As Boolean) As DataTable
        Dim caption As DataColumn
        For i As Integer = 1 To PpriceNum - 1
            caption = New DataColumn("amount_" & CStr(i + 1), System.Type.GetType("System.Decimal"), "")
            tbArray(0).Columns.Add(caption)
            caption = New DataColumn("total_" & CStr(i + 1), System.Type.GetType("System.Decimal"), "")
            tbArray(0).Columns.Add(caption)
        Next

        For i As Integer = 1 To PpriceNum - 1
            If tbArray(i) Is Nothing Then Exit For
            For j As Integer = 0 To tbArray(i).Rows.Count - 1
                ChangeORinsertRows(i, tbArray(i).Rows(j), tbArray(0), isfrm)
            Next
        Next
        Return tbArray(0)
    End Function

    Public Sub ChangeORinsertRows(ByVal PpricenumID As Integer, ByVal dtRow As DataRow, ByRef tbArray As DataTable, ByVal isfrm As Boolean)
        Dim retRowid As Integer = 0
        '一次循环
        For i As Integer = retRowid To tbArray.Rows.Count - 1
            ' The first row with an equal name gets this price's amount and total; AcceptChanges
            ' marks that row as unchanged.
            If dtRow("name").Equals(tbArray.Rows(i)("name")) Then
                tbArray.Rows(i)("amount_" & CStr(PpricenumID + 1)) = dtRow("amount")
                tbArray.Rows(i)("total_" & CStr(PpricenumID + 1)) = dtRow("total")
                tbArray.Rows(i).AcceptChanges()
                Exit Sub
            End If
        Next

        '没有相同的
        If isfrm Then
            Return
        End If

        ' A new row copies the descriptive columns; the amount and total columns of the other
        ' prices stay empty.
        Dim dtNewRow As DataRow = tbArray.NewRow
        dtNewRow("ID") = dtRow("ID")
        dtNewRow("UserCode") = dtRow("UserCode")
        dtNewRow("name") = dtRow("name")
        dtNewRow("unit") = dtRow("unit")
        dtNewRow("amount_" & CStr(PpricenumID + 1)) = dtRow("amount")
        dtNewRow("price") = dtRow("price")
        dtNewRow("total_" & CStr(PpricenumID + 1)) = dtRow("Total")
        dtNewRow("Custom") = dtRow("Custom")
        dtNewRow("GljSort") = dtRow("GljSort")
        ' Rows with unit "%" are appended at the end. Other rows are inserted at index 0, so rows
        ' added from one table end up in reverse order above the existing rows.
        If "%".Equals(dtRow("unit")) Then
            tbArray.Rows.Add(dtNewRow)
            Exit Sub
        End If
        tbArray.Rows.InsertAt(dtNewRow, 0)
    End Sub

    ''' <summary>
    ''' Adds one price's GljSort codes per summary name to the page's map, so a page with several
    ''' prices lists the resource rows of all of them.
    ''' </summary>
    Friend Shared Sub MergePageCodes(ByVal page As Hashtable, ByVal price As Hashtable)
        ' A missing key reads as empty. Examples: had "1,2" with code "3" gives "1,2,3"; had equal
        ' to the OtherConstantFees marker with code "4" gives "4"; a code equal to had leaves the
        ' entry unchanged.
        For Each key As Object In price.Keys
            Dim code As String = CStr(price(key))
            Dim had As String = CStr(page(key))
            If had = "" OrElse (had = FetchFeeType.OtherConstantFees.ToString AndAlso code <> "") Then
                page(key) = code
            ElseIf code <> "" AndAlso code <> FetchFeeType.OtherConstantFees.ToString AndAlso code <> had Then
                page(key) = had & "," & code
            End If
        Next
    End Sub
End Class

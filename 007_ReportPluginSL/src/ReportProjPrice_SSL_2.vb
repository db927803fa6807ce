' Builds the sand-and-gravel process unit price analysis report: one filled template block per
' price item in the workbook grid control. WriteWorkSheet loads or first asks for the report
' options, lets the user pick price items and copies the template block for each chosen item. It
' then fills the head and bottom placeholders through ReportFillHeadBottonOther and the common
' filler, and writes the body rows through FillCellData. FillCellData caches memo rows in dtMemo
' for the whole run and reports the unit and amount columns back for a final clean-up pass.
' SetReportFormat shows the options dialog and persists the result.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VbLibrary.DataLayer
Imports ZalbeRex.Dialog
Imports ZalbeRex.Static


''' <summary>
''' Report class for the second format of the sand-and-gravel process unit price table; the base
''' class drives it through the overridden properties and WriteWorkSheet.
''' </summary>
Public Class ReportProjPrice_SSL_2
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase
    ''' <summary>
    ''' Memo rows for every price, loaded by FillCellData on the first memo column it meets and
    ''' reused for all later rows; WriteWorkSheet resets it to Nothing so each run reads fresh data.
    ''' </summary>
    Private dtMemo As DataTable

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.new(theModule)
    End Sub


    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ReportName = "3.10、砂石料工序单价分析表(格式2)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            ReportSortName = "3、概算附件附表"
        End Get
    End Property

    ''' <summary>
    ''' Template whose layout WriteWorkSheet reads (head end, body start, field names, digits)
    ''' before copying blocks.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            TempletFileName = "概算附件附表_砂石料工序单价分析表_1.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns True when all blocks were written, False when the inner loop threw; an exception
    ''' outside that loop is shown to the user and yields the default False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Try
            ' The connection stays locked for the whole run and is released in the outer Finally
            ' even on failure.
            _module.LockConnection()

            Dim strFiled() As String
            Dim intNumDigital() As Integer
            Dim numSheet As Integer
            Dim intRowheadEnd, intRowBottonBegin As Integer
            Dim intColcount, intPriceRowIndex As Integer
            Dim blnResult As Boolean

            Dim CellData(2) As Integer

            ' Clearing the cache here makes FillCellData reload memos once per report run.
            Me.dtMemo = Nothing
            ' With no stored options the user must set them first, after which loading is tried
            ' again; the result is cast to frm_option below.
            Dim objset As Object = Me.LoadOption()
            If objset Is Nothing Then
                SetReportFormat()
                objset = Me.LoadOption()
            End If


            Dim fomatSet As option_report.frm_option
            fomatSet = objset

            Dim Sheet1 As Short = 1

            Dim blnNeedEndTotal As Boolean = False
            blnNeedEndTotal = fomatSet.isEndTotal
            ' Only price items with pricesort 8 that have a matching fee sort are listed, in price
            ' code order, which is also the block order in the report.
            Dim strConAll As String = " SELECT  c.priceid,c.pricecode  ,c.feesortID,  c.name,c.unit ,c.price ,c.constructplan , c.unit as deunit   FROM   ItemFetchFeeSort A,  ProjPrice C  where   A.feesortid = c.feesortid  and c.pricesort=8 order by c.pricecode "

            Dim Pricetb As DataTable
            Pricetb = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strConAll).Tables(0)

            ' An empty selection from the dialog means every listed price is reported, as tested
            ' in the loop below.
            Dim selDlg As New frmReportPriceSel(Pricetb)
            selDlg.ShowDialog()
            Dim selectedPrice As ArrayList
            selectedPrice = selDlg._selected
            selDlg.Dispose()
            Dim pb As frmReportPB
            pb = New frmReportPB
            pb.Show()

            Dim intPriceCount As Integer = 1
            Dim PriceID As Integer
            Dim feeSortID As Integer
            Dim shtIndex As Short

            blnResult = True
            Try
                With cell
                    shtIndex = beginSheetIndex
                    ' Reads the template layout from the first sheet: head end row, body start
                    ' index, column count, and per-column field names and decimal digits, all
                    ' reused for every block.
                    ReportCommon.ReportGetTableProperty(cell, shtIndex, intRowheadEnd, intRowBottonBegin, intColcount, intPriceRowIndex, strFiled, intNumDigital, True)
                    pb.setPB(Pricetb.Rows.Count, 0)
                    Dim arrTotalCell As New ArrayList

                    Dim blnIsNeedSumHj As Boolean

                    Dim NmPriceRow As DataRow

                    blnIsNeedSumHj = True

                    Dim row As Integer
                    For Each NmPriceRow In Pricetb.Rows

                        ' When PBAdd returns True the loop stops and the blocks written so far are
                        ' kept.
                        If pb.PBAdd(1) Then Exit For

                        PriceID = CInt(NmPriceRow.Item("priceid"))
                        If selectedPrice.Count > 0 Then
                            If selectedPrice.IndexOf(PriceID) < 0 Then
                                Continue For
                            End If
                        End If


                        Dim tbGljQty As DataTable
                        Dim tbPCode As DataTable
                        feeSortID = CInt(NmPriceRow.Item("FeesortId"))

                        Dim htCodeName As New Hashtable
                        Dim prludls As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                        prludls.TheModule = _module
                        prludls.FeeSortID = feeSortID

                        ' Fills tbGljQty with the summary lines, tbPCode with the detail lines and
                        ' htCodeName with the type key for each summary line name.
                        prludls.GenPriceReportTable(PriceID, tbGljQty, tbPCode, htCodeName)

                        ' Row -1 asks for a whole new block to be copied; numSheet is then used as
                        ' the block index for all row offsets below.
                        ReportCommon.InsertCopy(cell, shtIndex, numSheet, -1, intRowheadEnd, intRowBottonBegin, intPriceRowIndex, intColcount, True)
                        '头部底部的填充

                        Call ReportFillHeadBottonOther(_module, cell, shtIndex, NmPriceRow, numSheet * intRowheadEnd + 1, numSheet * intRowheadEnd + intPriceRowIndex, numSheet * intRowheadEnd + intPriceRowIndex + intRowBottonBegin, (numSheet + 1) * intRowheadEnd)
                        ' Block k starts at row k*intRowheadEnd+1; for example with intRowheadEnd
                        ' 40, intPriceRowIndex 6, intRowBottonBegin 30 and numSheet 2, the head
                        ' spans 81 to 86, the bottom starts at 116 and the block ends at 120. The
                        ' report's own placeholders are replaced by the preceding call before this
                        ' common fill runs.
                        ReportCommon.ReportFillHeadBotton(_module, cell, shtIndex, NmPriceRow, numSheet * intRowheadEnd + 1, numSheet * intRowheadEnd + intPriceRowIndex, numSheet * intRowheadEnd + intPriceRowIndex + intRowBottonBegin, (numSheet + 1) * intRowheadEnd)

                        ' Body rows start at the price row of this block and are cleared below so
                        ' only generated lines remain.
                        row = numSheet * intRowheadEnd + intPriceRowIndex

                        cell.ClearArea(1, row, intColcount, row + intRowBottonBegin - 1, shtIndex, 1)

                        Dim dr As DataRow
                        For Each dr In tbGljQty.Rows
                            ' Rows flagged as hidden write nothing, neither a summary line nor
                            ' detail lines.
                            If dr("ISSHOW") = True Then

                                Dim GljTypeSort As String
                                ' The type key decides both whether the summary line is printed
                                ' and which detail lines follow it.
                                GljTypeSort = htCodeName.Item(dr.Item("name"))
                                Select Case GljTypeSort
                                    Case FetchFeeType.SemiPrice.ToString() '其它基础单价
                                    Case Else
                                        ' Summary lines of the SemiPrice type are not printed
                                        ' themselves; only their detail lines appear.
                                        ReportCommon.InsertCopy(cell, shtIndex, numSheet, row, intRowheadEnd, intRowBottonBegin, intPriceRowIndex, intColcount, False)
                                        ReportCommon.FillCellData(cell, shtIndex, dr, row, intColcount, strFiled, intNumDigital)
                                        row = row + 1
                                End Select

                                Dim arrUserCode() As String = Nothing
                                ' For SemiPrice the user codes are stored space-separated on the
                                ' summary row and are handed out in order to the detail rows
                                ' below.
                                If GljTypeSort = FetchFeeType.SemiPrice.ToString() Then
                                    arrUserCode = CStr(dr("UserCode")).Split(" "c)
                                End If

                                ' An empty key or the OtherConstantFees type has no detail lines;
                                ' otherwise the key is used as a list inside an IN filter.
                                If Not (GljTypeSort = "") And Not (GljTypeSort = FetchFeeType.OtherConstantFees.ToString()) Then
                                    tbPCode.DefaultView.RowFilter = "GljSort in (" & GljTypeSort & ")"
                                    Dim intIdx As Integer
                                    For intIdx = 0 To tbPCode.DefaultView.Count - 1
                                        ' The length check stops at the last code when there are
                                        ' fewer codes than detail rows; extra rows keep their own
                                        ' UserCode.
                                        If GljTypeSort = FetchFeeType.SemiPrice.ToString() AndAlso intIdx < arrUserCode.Length Then
                                            tbPCode.DefaultView(intIdx).Row("UserCode") = arrUserCode(intIdx)
                                        End If
                                        ReportCommon.InsertCopy(cell, shtIndex, numSheet, row, intRowheadEnd, intRowBottonBegin, intPriceRowIndex, intColcount, False)
                                        ' Keeps the unit and amount column indexes from the last
                                        ' filled detail row for the clean-up pass in Finally.
                                        CellData = FillCellData(cell, shtIndex, tbPCode.DefaultView(intIdx).Row, row, intColcount, strFiled, intNumDigital, PriceID)
                                        row = row + 1
                                    Next
                                End If

                            End If
                        Next

                        ' With the end total option, the total is moved to the last body row, but
                        ' only when the generated rows have not already reached it.
                        If blnNeedEndTotal = True Then
                            '材料单价汇总........................................
                            If (row <= numSheet * intRowheadEnd + intPriceRowIndex + intRowBottonBegin - 1) Then
                                Dim iCol, I, j As Integer
                                Dim jj As Double
                                ' Falls back to the column count if no field is named TOTAL
                                ' (brackets and case ignored).
                                iCol = cell.GetCols(shtIndex)

                                For I = 0 To strFiled.Length - 1
                                    If Not strFiled(I) Is Nothing Then
                                        If strFiled(I).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then '只从单价的第几列小计取值（如第3列）
                                            iCol = I
                                            Exit For
                                        End If
                                    End If
                                Next

                                jj = 0

                                ' Scans upward from the row above the last body row for the first
                                ' label in column 2 that is a total label, spaces ignored; its
                                ' value is taken and that row is cleared.
                                For j = numSheet * intRowheadEnd + intPriceRowIndex + intRowBottonBegin - 2 To numSheet * intRowheadEnd + intPriceRowIndex Step -1
                                    If cell.GetCellString(2, j, shtIndex).Replace(" ", "").Equals("合计") Or _
                                        cell.GetCellString(2, j, shtIndex).Replace(" ", "").Equals("单价合计") Or _
                                        cell.GetCellString(2, j, shtIndex).Replace(" ", "").Equals("建筑工程单价") Or _
                                    cell.GetCellString(2, j, shtIndex).Replace(" ", "").Equals("安装工程单价") Then
                                        jj = cell.GetCellDouble(iCol, j, shtIndex)
                                        cell.ClearArea(0, j, cell.GetCols(shtIndex), j, shtIndex, 1)
                                        Exit For
                                    End If
                                Next
                                ' If no total label was found, 0 is written as the total.
                                cell.SetCellDouble(iCol, numSheet * intRowheadEnd + intPriceRowIndex + intRowBottonBegin - 1, shtIndex, jj)
                                cell.SetCellString(2, numSheet * intRowheadEnd + intPriceRowIndex + intRowBottonBegin - 1, shtIndex, "合计")
                            End If
                        End If

                        ' Moves past the last written row; row is recomputed from the block start
                        ' for the next price.
                        row = row + 1

                    Next
                End With
            Catch ex As Exception
                ' The progress form is closed here as well as after Finally, so a failure still
                ' removes it.
                blnResult = False
                pb.Close()
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Finally
                Try
                    Dim intRow As Integer
                    With cell
                        ' On sheet 0, an amount of exactly 100 is blanked where the unit cell is
                        ' empty or holds the yuan unit; until FillCellData has run, CellData holds
                        ' 0 for both columns.
                        For intRow = 0 To .GetRows(0)
                            If (.GetCellString(CellData(0), intRow, 0).Trim().Equals("") Or .GetCellString(CellData(0), intRow, 0).Trim().Equals("元")) And .GetCellDouble(CellData(1), intRow, 0) = 100 Then
                                .SetCellString(CellData(1), intRow, 0, "")
                            End If
                        Next intRow
                    End With
                Catch ex As Exception

                End Try
            End Try
            pb.Close()
            pb = Nothing
            ' Once at least one block was copied, the first intRowheadEnd rows of sheet 0, the
            ' first block's rows, are deleted.
            If numSheet > 0 Then
                cell.DeleteRow(1, intRowheadEnd, 0)
            End If
            Return blnResult
        Catch ex As Exception
            ' Errors outside the block loop are only shown; the function then returns its default
            ' False.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        Finally
            _module.UnLockConnection()
        End Try
    End Function

    ''' <summary>
    ''' Replaces the report's own placeholders in head and bottom cells of one block: {deunit} from
    ''' the price row, {DECODE} and {DECODEANDNUM} from the rations linked to the price. Any error
    ''' is swallowed, leaving the rest of the block as it was.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, _
        ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, _
        ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Dim row As Integer
        Try

            Dim col As Integer, s As String
            With cell
                ' Rows from RowHeadEnd+1 up to RowBottonBegin-1 are the body, so the loop jumps
                ' over them to the bottom rows.
                For row = RowHeadBegin To RowBottonEnd
                    If row = RowHeadEnd + 1 Then
                        row = RowBottonBegin
                    End If

                    ' Column 0 and the last column are never scanned.
                    For col = 1 To .GetCols(curSheet) - 1
                        s = .GetCellString(col, row, curSheet) & ""
                        Dim OldStr, tmes As String
                        OldStr = s
                        ' Only the first {…} pair in a cell is handled, and only when the opening
                        ' brace comes first.
                        If InStr(s, "{") > 0 And InStr(s, "}") > 0 And (InStr(s, "{") < InStr(s, "}")) Then
                            tmes = s.Substring(InStr(s, "{") - 1, InStr(s, "}") - InStr(s, "{") + 1)
                            If tmes.ToUpper = "{deunit}".ToUpper Then
                                ' The column name is the token without braces; matching the token
                                ' ignores case.
                                s = Replace(s, tmes, CStr(dtRow(tmes.Substring(1, tmes.Length - 2))))
                            ElseIf tmes.ToUpper = "{DECODE}" Then
                                Dim strTmp As String
                                ' Ration codes of the price are joined with commas; the leading
                                ' comma is stripped afterwards.
                                strTmp = "select A.rationcode , B.amount " & " from ProjRation A, ProjPriceAndRation B " & " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dim tbGljycl As DataTable
                                tbGljycl = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strTmp).Tables(0)
                                Dim dr As DataRow
                                Dim assortCode, strCodeName As String
                                strCodeName = ""
                                For Each dr In tbGljycl.Rows
                                    assortCode = Trim(dr(0))
                                    strCodeName = strCodeName & "," & assortCode
                                Next
                                If strCodeName.Length > 0 Then strCodeName = VB.Right(strCodeName, strCodeName.Length - 1)
                                s = Replace(s, tmes, strCodeName)
                            ElseIf tmes.ToUpper = "{DECODEANDNUM}" Then
                                Dim strTmp As String
                                strTmp = "select A.rationcode , B.amount " & " from ProjRation A, ProjPriceAndRation B " & " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dim tbGljycl As DataTable
                                tbGljycl = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strTmp).Tables(0)
                                Dim dr As DataRow
                                Dim assortCode, strCodeName As String
                                strCodeName = ""
                                For Each dr In tbGljycl.Rows
                                    assortCode = Trim(dr(0))
                                    ' Each entry is code*amount, for example rations A1 with
                                    ' amount 2 and B2 with amount 0.5 give A1*2,B2*0.5.
                                    strCodeName = strCodeName & "," & assortCode & "*" & Val(Trim(dr(1) & ""))
                                Next
                                If strCodeName.Length > 0 Then strCodeName = VB.Right(strCodeName, strCodeName.Length - 1)
                                s = Replace(s, tmes, strCodeName)
                            End If
                        End If
                        ' A cell is only rewritten when its text changed.
                        If Not (OldStr = s) Then
                            .SetCellString(col, row, curSheet, s)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Writes one detail row into curRow using the template field names, and returns the unit
    ''' column in element 0 and the amount column in element 1, with -1 for either one absent.
    ''' Errors are swallowed, so a failing column ends the row early.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, _
    ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()

        Dim CellInfo(2) As Integer
        CellInfo(0) = -1 '单位编号所在列序号
        CellInfo(1) = -1 '数量 所在列序号
        Try
            Dim I As Integer, strCol As String, CellContent As String
            With cell
                For I = 1 To ColCount
                    ' Field names are stored with one wrapping character on each side, so a name
                    ' like [unit] becomes unit; names of two characters or fewer are skipped.
                    If strFiled(I).Length > 2 Then
                        strCol = strFiled(I).Substring(1, strFiled(I).Length - 2)
                        If strCol = "unit" Then '单位所在列
                            CellInfo(0) = I
                        End If
                        If strCol = "amount" Then '定额工程定额数量所在列
                            CellInfo(1) = I
                        End If
                        If strCol = "memo" Then '备注所在列
                            ' The memo query covers every price at once and runs only once per
                            ' report.
                            If dtMemo Is Nothing Then
                                Dim strSql As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B ," & " (select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine  union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C" & " where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)
                            End If
                            ' Quotes in the name are doubled so the filter string stays valid;
                            ' only the first matching memo is written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(I, curRow, curSheet, CType(dtMemo.DefaultView(0).Row("memo"), String))
                            End If
                        ElseIf DtRow.Table.Columns.Contains(strCol) AndAlso Not (DtRow(strCol) Is DBNull.Value) Then
                            ' Numeric fields with a digit setting are written as numbers only when
                            ' greater than zero, so zero and negative values leave the cell
                            ' untouched.
                            If IsNumeric(DtRow(strCol)) And intNumDigital(I) > 0 Then
                                Dim dec As Decimal
                                If DtRow(strCol) > 0 Then
                                    dec = CType(DtRow(strCol), Decimal)
                                    Dim Digit_f As String
                                    Digit_f = New String("0"c, intNumDigital(I))
                                    ' Rounds through formatting, for example 12.3456 with 2 digits
                                    ' gives #.00 and 12.35.
                                    dec = CDec(Format(dec, "#." & Digit_f))
                                    .SetCellDouble(I, curRow, curSheet, dec)
                                End If
                            Else
                                ' Non-numeric fields, and numeric fields with no digit setting,
                                ' are written as text.
                                CellContent = DtRow(strCol)
                                .SetCellString(I, curRow, curSheet, CellContent)
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception

        End Try
        Return CellInfo
    End Function

    ''' <summary>
    ''' Makes the framework offer the format options for this report.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows the options dialog, builds a frm_option from it and saves it when nothing was stored
    ''' yet or it differs from the stored one; returns True only when saved.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim objSave As Object
        Dim blnNeedSaveEndTotal As Boolean
        Dim formotSet As option_report.frm_option
        Dim objset As Object = Me.LoadOption

        Dim tmpOptionForm As New frmReportProjPrice
        With tmpOptionForm
            ' On first use the dialog cannot be cancelled, the check box is locked and end total
            ' defaults to off, so some options are always stored.
            If objset Is Nothing Then
                .blnReport = True
                .CheckBox1.Enabled = False
                .btnCancel.Enabled = False
                .IsendTotal = False
            End If
            .loadSet()
            .ShowDialog()
            ' The options are taken from the form after ShowDialog returns, whichever way it was
            ' closed.
            formotSet = New option_report.frm_option
            formotSet.report = .blnReport
            formotSet.dblprice = .dblPriceNum
            formotSet.isEndTotal = .IsendTotal
            objSave = formotSet
        End With
        tmpOptionForm.Dispose()

        ' Comparison relies on frm_option's Equals; if it compares references, every call saves.
        If objset Is Nothing OrElse Not objset.Equals(objSave) Then
            Me.SaveOption(objSave)
            blnNeedSaveEndTotal = True
        End If
        Return blnNeedSaveEndTotal
    End Function

End Class

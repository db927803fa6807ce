' Builds a per-price unit-price analysis report into a cell-grid control, one page block per
' selected price. WriteWorkSheet loads the saved options, running SetReportFormat first when none
' exist. It then reads the price list from the PR_Report_ProjPrice procedure and lets the user
' choose prices. For each chosen price it copies a page block, fills header and footer
' placeholders through ReportFillHeadBottonOther and ReportCommon, and writes detail and core rows
' through FillCellData. The module connection stays locked for the whole write and is unlocked in
' the outer Finally.
Imports ZalbeRex.PrjModule

Imports ZalbeRex

Imports ZalbeRex.DataAccess

Imports ZalbeRex.DataAccess.PrjReport

Imports VbLibrary.DataLayer
Imports ZalbeRex.Dialog.EngineePrice
Public Class ReportProjPrice_11
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase


    ''' <summary>
    ''' Memo lookup cache shared across FillCellData calls. It is loaded on the first "memo" column
    ''' for all prices at once, and WriteWorkSheet resets it so each run reads fresh data.
    ''' </summary>
    Dim dtMemo As DataTable = Nothing
    Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String

        Get

            Return "3.12、安装工程单价分析表(格式2)"

        End Get

    End Property
    '概算附件附表
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_安装工程单价分析表_2.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns True once every chosen price is written and the progress form is closed. An error
    ''' inside the fill loop returns False. An error outside it shows a message and falls out of the
    ''' Try, so the function ends with the Boolean default, False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean


        Try
            Me._module.LockConnection()
            Dim intRowsPerPage, intFirstPageHead, intPageRows, intColsPerPage, intHeadCount As Integer
            ' Receives the unit and amount column indexes from the last FillCellData call, which
            ' the inner Finally uses. It stays all zeros if FillCellData never runs.
            Dim intArrPerPage(2) As Integer
            Dim strArrHead() As String
            Dim intArrWidth() As Integer
            Dim intCurSheet, intSheet As Short
            Dim arrCols As ArrayList

            dtMemo = Nothing
            ' With no saved option, SetReportFormat shows the options dialog and saves the result.
            ' On that first use it always saves, so the second LoadOption returns an object.
            Dim optObj As Object = LoadOption()
            If optObj Is Nothing Then
                Me.SetReportFormat()
                optObj = LoadOption()
            End If
            Dim opt As option_report.frm_option = optObj
            ' intCurSheet stays 0 unless the option's report flag is set. For example, a set flag
            ' gives "exec PR_Report_ProjPrice 1,'',2".
            If opt.report Then
                intCurSheet = 1
            End If
            Dim blnEndTotal As Boolean = False
            blnEndTotal = opt.isEndTotal

            Dim tabHZ As DataTable

            Dim strSql As String = " exec PR_Report_ProjPrice  " & intCurSheet & ",'',2"

            tabHZ = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSql).Tables(0)

            Dim optSel As frmReportPriceSel
            optSel = New frmReportPriceSel(tabHZ)
            optSel.ShowDialog()

            ' An empty selection means no filtering: the check further down prints every price
            ' row.
            arrCols = optSel._selected
            optSel.Dispose()

            Dim frm_pb_local As frmReportPB
            frm_pb_local = New frmReportPB
            frm_pb_local.Show()
            Dim intFeesortId, i As Integer

            Dim j As Integer = 1
            Try
                With cell
                    'Get Format
                    intSheet = beginSheetIndex
                    ' Reads the template layout from the sheet: rows per page block, header rows,
                    ' data rows, column count, and per-column field names and digit counts. Every
                    ' row offset below is computed from these values.
                    Call ReportCommon.ReportGetTableProperty(cell, intSheet, intRowsPerPage, intPageRows, intColsPerPage, intFirstPageHead, strArrHead, intArrWidth, True)
                    frm_pb_local.setPB(tabHZ.Rows.Count, 0)
                    Dim xiaoshu As Boolean = False
                    ' A stored "0" or "1" decides whether percentage rows are rewritten. Any other
                    ' value asks the user once and saves the answer, so later runs skip the
                    ' question.
                    Dim opSt As String = Me.GeteOptionAddPar
                    If opSt = "0" Then
                        xiaoshu = False
                    ElseIf opSt = "1" Then
                        xiaoshu = True
                    Else
                        If MessageBox.Show("费率部分显示取费基础?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                            opSt = "1"
                            xiaoshu = True
                        Else
                            opSt = "0"
                            xiaoshu = False
                        End If
                        Me.SaveOptionAddPar(opSt)
                    End If

                    Dim drR As DataRow
                    For Each drR In tabHZ.Rows


                        ' When PBAdd returns True, the remaining prices are not written.
                        If frm_pb_local.PBAdd(1) = True Then
                            Exit For
                        End If

                        Dim priceId As Integer = drR("priceid")
                        If arrCols.Count > 0 Then
                            If arrCols.IndexOf(priceId) < 0 Then
                                Continue For
                            End If
                        End If
                        Dim htSortName As New Hashtable


                        Dim dsPA_dtl As DataTable
                        Dim dsPA_core As DataTable
                        intFeesortId = drR("FeesortId")
                        Dim PrjPrice_lib As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                        PrjPrice_lib.TheModule = Me._module
                        PrjPrice_lib.FeeSortID = intFeesortId
                        ' The loop below reads dsPA_dtl, dsPA_core and htSortName right after this
                        ' call, so the call must fill all three for this price.
                        PrjPrice_lib.GenPriceReportTable(priceId, dsPA_dtl, dsPA_core, htSortName)


                        ' Passing -1 as the row inserts a whole new page block for this price.
                        ' That block starts at intHeadCount * intRowsPerPage. For example, with 30
                        ' rows per block, 5 header rows, 20 data rows and intHeadCount 1, the
                        ' header is rows 31–35, the data starts at row 35 and the footer is rows
                        ' 55–60.
                        Call ReportCommon.InsertCopy(cell, intSheet, intHeadCount, -1, intRowsPerPage, intPageRows, intFirstPageHead, intColsPerPage, True)
                        ' The local placeholders ({deunit}, {DECODE}, {DECODEANDNUM}) are replaced
                        ' before the shared filler runs. The shared filler therefore only sees the
                        ' placeholders that remain.
                        ReportProjPrice_11.ReportFillHeadBottonOther(Me._module, cell, intSheet, drR, intHeadCount * intRowsPerPage + 1, intHeadCount * intRowsPerPage + intFirstPageHead, intHeadCount * intRowsPerPage + intFirstPageHead + intPageRows, (intHeadCount + 1) * intRowsPerPage)
                        Call ReportCommon.ReportFillHeadBotton(Me._module, cell, intSheet, drR, intHeadCount * intRowsPerPage + 1, intHeadCount * intRowsPerPage + intFirstPageHead, intHeadCount * intRowsPerPage + intFirstPageHead + intPageRows, (intHeadCount + 1) * intRowsPerPage)


                        Dim intcurRowBegin As Integer = intHeadCount * intRowsPerPage + intFirstPageHead
                        ' Clears the block's data rows so nothing from the copied template stays
                        ' under the new rows.
                        .ClearArea(1, intcurRowBegin, intColsPerPage, intcurRowBegin + intPageRows - 1, intSheet, 1)
                        'filldata

                        Dim drDel As DataRow
                        For Each drDel In dsPA_dtl.Rows
                            ' For "%" rows, amount becomes total divided by amount times 100, and
                            ' price takes the old amount. For example, amount 200 and total 10
                            ' give amount 5 and price 200. An amount of 0 leaves amount at 0 and
                            ' avoids the division.
                            If xiaoshu Then
                                If drDel("unit") = "%" Then
                                    Dim jianji As Object = drDel("amount")
                                    Dim zongji As Object = drDel("total")
                                    If jianji <> 0 Then
                                        drDel("amount") = (zongji / jianji) * 100
                                        drDel("price") = jianji
                                    Else
                                        drDel("amount") = 0
                                        drDel("price") = jianji
                                    End If
                                End If
                            End If

                            If drDel("ISSHOW") = True Then

                                ' A name missing from htSortName yields Nothing, which VB string
                                ' comparison treats as equal to "". Such rows therefore land in
                                ' the no-core-rows case below.
                                Dim xsort As String = htSortName(drDel("name"))

                                ' SemiPrice rows print no line of their own. Every other shown row
                                ' gets its own line before its core rows.
                                Select Case xsort

                                    Case ZalbeRex.Static.FetchFeeType.SemiPrice.ToString

                                    Case Else
                                        Call ReportCommon.InsertCopy(cell, intSheet, intHeadCount, intcurRowBegin, intRowsPerPage, intPageRows, intFirstPageHead, intColsPerPage, False)
                                        Call ReportCommon.FillCellData(cell, intSheet, drDel, intcurRowBegin, intColsPerPage, strArrHead, intArrWidth)
                                        intcurRowBegin = intcurRowBegin + 1
                                End Select
                                Dim strSortName_arr() As String = Nothing
                                Select Case xsort
                                    Case ZalbeRex.Static.FetchFeeType.SemiPrice.ToString
                                        strSortName_arr = CStr(drDel("UserCode")).Split(" "c)
                                End Select

                                Select Case xsort
                                    Case ZalbeRex.Static.FetchFeeType.OtherConstantFees.ToString, ""

                                    Case Else

                                        ' xsort is placed directly inside the IN list, so it must
                                        ' be valid filter text for the GljSort column.
                                        dsPA_core.DefaultView.RowFilter = "GljSort in (" & xsort & ")"
                                        For i = 0 To dsPA_core.DefaultView.Count - 1
                                            Select Case xsort
                                                Case ZalbeRex.Static.FetchFeeType.SemiPrice.ToString
                                                    ' Codes from the split UserCode are assigned in
                                                    ' order to the filtered core rows. Core rows beyond
                                                    ' the number of codes keep their own UserCode.
                                                    If i < strSortName_arr.Length Then
                                                        dsPA_core.DefaultView.Item(i).Row("UserCode") = strSortName_arr(i)
                                                    End If
                                            End Select
                                            Call ReportCommon.InsertCopy(cell, intSheet, intHeadCount, intcurRowBegin, intRowsPerPage, intPageRows, intFirstPageHead, intColsPerPage, False)
                                            ' Each call overwrites intArrPerPage, so only the last
                                            ' core row's column indexes reach the Finally cleanup.
                                            intArrPerPage = FillCellData(cell, intSheet, dsPA_core.DefaultView.Item(i).Row, intcurRowBegin, intColsPerPage, strArrHead, intArrWidth, priceId)
                                            intcurRowBegin = intcurRowBegin + 1
                                        Next i
                                End Select


                            End If
                        Next drDel

                        If blnEndTotal Then

                            ' The total row is moved only when the data did not run past the
                            ' block's last data row.
                            If intcurRowBegin <= intHeadCount * intRowsPerPage + intFirstPageHead + intPageRows - 1 Then
                                ' intAmout defaults to the column count and becomes the index of
                                ' the [TOTAL] header if one exists. strArrHead is indexed by
                                ' column, as in FillCellData.
                                Dim intAmout As Integer = .GetCols(intSheet)
                                For kk As Integer = 0 To strArrHead.Length - 1
                                    If Not strArrHead(kk) Is Nothing Then
                                        If strArrHead(kk).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                                            intAmout = kk
                                            Exit For
                                        End If
                                    End If
                                Next kk
                                Dim strTmp As String = "合计"
                                Dim shuzhi As Double = 0
                                ' Scans upward from the second-to-last data row for a row whose
                                ' column-2 text, with spaces removed, is one of the four total
                                ' labels. It takes that row's value and clears the row. If no row
                                ' matches, the last data row gets the label 合计 and the value 0.
                                For kk As Integer = intHeadCount * intRowsPerPage + intFirstPageHead + intPageRows - 2 To intHeadCount * intRowsPerPage + intFirstPageHead Step -1
                                    strTmp = .GetCellString(2, kk, intSheet).Replace(" ", "")

                                    If strTmp.Equals("合计") Or strTmp.Equals("单价合计") Or strTmp.Equals("建筑工程单价") Or strTmp.Equals("安装工程单价") Then
                                        shuzhi = .GetCellDouble(intAmout, kk, intSheet)
                                        .ClearArea(0, kk, .GetCols(intSheet), kk, intSheet, 1)
                                        Exit For
                                    Else
                                        strTmp = "合计"
                                    End If
                                Next
                                .SetCellDouble(intAmout, intHeadCount * intRowsPerPage + intFirstPageHead + intPageRows - 1, intSheet, shuzhi)
                                .SetCellString(2, intHeadCount * intRowsPerPage + intFirstPageHead + intPageRows - 1, intSheet, strTmp)
                            End If
                        End If
                        intcurRowBegin = intcurRowBegin + 1

                    Next
                End With
            Catch ex As Exception
                ' Closing the form here and returning False still runs the Finally below and then
                ' the outer Finally that unlocks the connection.
                frm_pb_local.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                Try
                    With cell
                        ' Works on sheet 0 using the last unit/amount indexes. Where the unit cell
                        ' is blank or 元 and the amount is exactly 100, the amount text is cleared.
                        ' Errors in this pass are ignored.
                        For intr As Integer = 0 To .GetRows(0)
                            If (.GetCellString(intArrPerPage(0), intr, 0).Trim.Equals("") Or .GetCellString(intArrPerPage(0), intr, 0).Trim.Equals("元")) And .GetCellDouble(intArrPerPage(1), intr, 0) = 100 Then
                                .SetCellString(intArrPerPage(1), intr, 0, "")
                            End If
                        Next
                    End With
                Catch ex As Exception

                End Try
            End Try


            frm_pb_local.Close()
            frm_pb_local = Nothing
            ' Once any page block exists, the first intRowsPerPage rows of sheet 0 are deleted.
            If intHeadCount > 0 Then
                cell.DeleteRow(1, intRowsPerPage, 0)
            End If

            Dim blnReturn As Boolean = True
            ' The function returns True only from here; an error returns False.
            Return blnReturn
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me._module.UnLockConnection()
        End Try

    End Function
#Region "SetReportFormat"
    ''' <summary>
    ''' True tells callers this report has a format step, SetReportFormat.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' On first use, with no saved option, the dialog opens with the report flag set, cancel
    ''' disabled and end totals off. The fee-base question is always asked and saved. The option
    ''' object is saved only when none existed or it differs from the saved one, and True is
    ''' returned only in that case.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

        Dim frm_opt As frmReportProjPrice
        Dim strOpt As String
        Dim Opt1 As Object = LoadOption()
        frm_opt = New frmReportProjPrice
        With frm_opt
            If Opt1 Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False
                .IsendTotal = False
            End If
            .loadSet()

            .ShowDialog()
        End With

        Dim opt As New option_report.frm_option
        opt.report = frm_opt.blnReport
        opt.dblprice = frm_opt.dblPriceNum
        opt.isEndTotal = frm_opt.IsendTotal
        frm_opt.Dispose()
        Dim Opt2 As Object = opt

        strOpt = "0"
        If MessageBox.Show("费率部分显示取费基础?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            strOpt = "1"
        End If
        Me.SaveOptionAddPar(strOpt)
        If Opt1 Is Nothing OrElse Not Opt1.Equals(Opt2) Then
            Me.SaveOption(Opt2)
            Return True
        End If
        Return False
    End Function
#End Region

    ''' <summary>
    ''' Shared and without a return value. Cells are rewritten only when their text changed, and any
    ''' error stops the pass silently.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, _
        ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try

            Dim r1, curField As Integer
            Dim strCellBegin As String
            Dim strCellOld As String              'Cell原有内容

            Dim strField As String

            With cell
                For r1 = RowHeadBegin To RowBottonEnd

                    ' Skips the data rows between header and footer. For example, with header rows
                    ' 31–35 and footer rows 55–60, r1 jumps from 36 to 55.
                    If r1 = RowHeadEnd + 1 Then r1 = RowBottonBegin

                    For curField = 1 To .GetCols(curSheet) - 1
                        strCellOld = .GetCellString(curField, r1, curSheet) & ""
                        strCellBegin = strCellOld
                        ' Only the first brace pair in a cell is handled. InStr is 1-based and
                        ' Substring 0-based, hence the -1. For example, "A{deunit}B" gives
                        ' positions 2 and 9, and Substring(1, 8) returns "{deunit}".
                        If InStr(strCellOld, "{") > 0 And InStr(strCellOld, "}") > 0 And InStr(strCellOld, "{") < InStr(strCellOld, "}") Then
                            strField = strCellOld.Substring(InStr(strCellOld, "{") - 1, InStr(strCellOld, "}") - InStr(strCellOld, "{") + 1)
                            ' {deunit}, {DECODE} and {DECODEANDNUM} match in any case. {deunit}
                            ' takes the dtRow column named between the braces.
                            If strField.ToUpper = "{deunit}".ToUpper Then
                                strCellOld = Replace(strCellOld, strField, dtRow(strField.Substring(1, strField.Length - 2)))
                            ElseIf strField.ToUpper = "{DECODE}" Then
                                ' Joins the ration codes of this price with a leading comma, which
                                ' is trimmed off below. For example, codes A1 and B2 give ",A1,B2"
                                ' and then "A1,B2". No rations leave an empty string.
                                Dim sqlDecode As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dim tabDecode As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlDecode).Tables(0)
                                Dim strDeEach As String, strDecode As String = ""
                                For Each rowDe As DataRow In tabDecode.Rows
                                    strDeEach = Trim(rowDe(0))
                                    strDecode = strDecode & "," & strDeEach
                                Next
                                If strDecode.Length > 0 Then
                                    strDecode = Right(strDecode, strDecode.Length - 1)
                                End If
                                strCellOld = Replace(strCellOld, strField, strDecode)
                            ElseIf strField.ToUpper = "{DECODEANDNUM}" Then
                                Dim sqlDecode As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dim tabDecode As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlDecode).Tables(0)
                                Dim strDecode As String = ""
                                For Each rowDe As DataRow In tabDecode.Rows
                                    Dim strDeEach As String = Trim(rowDe(0))
                                    ' Val turns a blank or non-numeric amount into 0. For example,
                                    ' A1 with amount 2 and B2 with amount 0.5 give "A1*2,B2*0.5".
                                    strDecode = strDecode & "," & strDeEach & "*" & Val(Trim(rowDe(1) & ""))
                                Next
                                If strDecode.Length > 0 Then
                                    strDecode = Right(strDecode, strDecode.Length - 1)
                                End If
                                strCellOld = Replace(strCellOld, strField, strDecode)
                            End If
                        End If
                        If strCellBegin <> strCellOld Then
                            .SetCellString(curField, r1, curSheet, strCellOld)
                        End If
                    Next

                Next
            End With

        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' Writes one data row. Header names are wrapped in one character on each side, such as
    ''' "[amount]", and those characters are stripped. The returned array holds the unit column, the
    ''' amount column and an unused third slot. The first two are -1 when the header is absent, and
    ''' the third is 0.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, _
    ByVal curSheet As Integer, _
    ByVal DtRow As DataRow, _
    ByVal curRow As Integer, _
    ByVal ColCount As Integer, _
    ByVal strFiled() As String, _
    ByVal intNumDigital() As Integer, _
    ByVal PriceID As Integer) As Integer()
        Dim curField As Integer
        Dim strField As String
        Dim result_Array() As Integer
        ReDim result_Array(2)
        result_Array(0) = -1
        result_Array(1) = -1

        ' A header naming a column DtRow lacks is skipped. An exception skips the remaining
        ' columns, and the indexes found so far are still returned.
        Try
            With cell
                For curField = 1 To ColCount
                    ' At least three characters are needed so a field name remains after stripping
                    ' the wrapping characters.
                    If strFiled(curField).Length > 2 Then
                        strField = strFiled(curField).Substring(1, strFiled(curField).Length - 2)

                        If strField = "unit" Then
                            result_Array(0) = curField
                        End If
                        If strField = "amount" Then
                            result_Array(1) = curField
                        End If
                        If strField = "memo" Then
                            If dtMemo Is Nothing Then
                                ' Gathers every non-blank ration-detail memo with its price id,
                                ' joined to item names from the manual, material, machine, assort
                                ' and pricesort-4 price tables by gljcode.
                                Dim sql As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  ," _
                                                                    & " ProjPriceAndRation B , (select gljcode,name from PriceManual  union select gljcode,name from priceMaterial " _
                                                                    & " union select gljcode,name from pricemachine " _
                                                                    & " union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C where a.rationid=b.rationid " _
                                                                             & " and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, sql).Tables(0)
                            End If
                            ' Single quotes in the name are doubled to keep the filter text valid.
                            ' Only the first matching memo is written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ")" & " and name='" & CStr(DtRow("name") & "").Replace("'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(curField, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                            End If

                        Else
                            If DtRow.Table.Columns.Contains(strField) AndAlso Not (DtRow(strField) Is DBNull.Value) Then
                                ' Numeric values in columns with a digit count are written only
                                ' when positive, rounded through Format. For example, 3.14159 with
                                ' 2 digits becomes "3.14" and then 3.14. Zero or negative values
                                ' leave the cell empty. Non-numeric values and columns without
                                ' digits are written as text.
                                If IsNumeric(DtRow(strField)) And intNumDigital(curField) > 0 Then
                                    If DtRow(strField) > 0 Then
                                        Dim decNumber As Decimal = DtRow(strField)
                                        Dim strAddStr As String = StrDup(intNumDigital(curField), "0")
                                        decNumber = Format(decNumber, "#." & strAddStr)
                                        .SetCellDouble(curField, curRow, curSheet, decNumber)
                                    End If
                                Else
                                    Dim strValue As String
                                    strValue = DtRow(strField)
                                    .SetCellString(curField, curRow, curSheet, strValue)
                                End If
                            End If
                        End If

                    End If

                Next
            End With


        Catch ex As Exception

        End Try
        Return result_Array
    End Function
End Class

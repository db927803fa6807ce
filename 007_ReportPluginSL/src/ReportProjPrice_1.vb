' Builds the installation-work unit price analysis report in a cell-based spreadsheet control.
' WriteWorkSheet reads the option set saved by SetReportFormat, running that dialog first when
' none exists. It then fetches the price list from a stored procedure and lets the user pick
' prices. For each chosen price it copies a template page block, fills the block's header and
' footer, and writes one body row per resource line and per nested sub-item resource.
' ReportFillHeadBottonOther fills extra header placeholders, and FillCellData writes one row and
' reports which columns hold unit and amount. The dtMemo field caches memo text across
' FillCellData calls and is cleared at the start of each WriteWorkSheet run.
Imports System.Windows.Forms
Imports ZalbeRex.Dialog.EngineePrice
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports VbLibrary.DataLayer
Imports ZalbeRex.PrjModule
Imports ZalbeRex.Static

Public Class ReportProjPrice_1
    Inherits ReportBase
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub


    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.12、安装工程单价分析表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_安装工程单价分析表_1.cll"
        End Get
    End Property
    ''' <summary>
    ''' Memo cache shared by all FillCellData calls of one run: Nothing until the first "memo"
    ''' column is met, then reused and only re-filtered.
    ''' </summary>
    Private dtMemo As DataTable

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            ' Locked before anything else and released in the outer Finally, so the lock also
            ' covers the time the dialogs below are open, and an exception still unlocks.
            _Module.LockConnection()

            Dim inti, intj, intRow As Integer
            Dim intr As Short
            Dim CurSheet, k As Integer
            Dim intC(2) As Integer
            Dim intSheet As Short
            Dim Fields() As String
            Dim intNumDigital() As Integer
            Dim lngRows, intBodyRows, intColCount, intHeadRows As Integer
            Dim PriceID As Integer
            Dim dtPrice, dtGljs As DataTable
            Dim lngCount As Integer
            Dim frmPB As frmReportPB

            dtMemo = Nothing
            Dim report As option_report.frm_option
            ' LoadOption gives Nothing until an option set has been saved. SetReportFormat saves
            ' one whenever none existed, so the second load yields the object cast to frm_option
            ' below.
            Dim m As Object = LoadOption()
            If m Is Nothing Then
                SetReportFormat()
                m = LoadOption()
            End If
            report = m


            ' intr stays 0 unless the report flag is set; it becomes the first argument of the
            ' stored procedure.
            If report.report Then
                intr = 1
            End If
            Dim blnIsEndTotal As Boolean = False
            blnIsEndTotal = report.isEndTotal

            Dim strSql As String = " exec PR_Report_ProjPrice  " & intr & ",'',2"

            Dim dt As DataTable
            ' One row per price, read for priceid and FeesortId and passed whole to the header
            ' fillers; its row count also sizes the progress bar.
            dt = SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, strSql).Tables(0)
            Dim frmSelDlg As New frmReportPriceSel(dt)
            frmSelDlg.ShowDialog()
            ' An empty selection means no filter, so every price is printed (see the check inside
            ' the loop).
            Dim selPriceIDs As ArrayList = frmSelDlg._selected
            frmSelDlg.Dispose()

            frmPB = New frmReportPB
            frmPB.Show()


            CurSheet = 1
            Dim blnFilled As Boolean = True

            Try
                With cell
                    intSheet = beginSheetIndex
                    ' Reads the template layout: lngRows is the height of one page block,
                    ' intHeadRows and intBodyRows split it, and Fields and intNumDigital give each
                    ' column's bracketed field name and decimal places.
                    ReportCommon.ReportGetTableProperty(cell, intSheet, lngRows, intBodyRows, intColCount, intHeadRows, Fields, intNumDigital, True)

                    Call frmPB.setPB(dt.Rows.Count, 0)

                    Dim blnShowAll As Boolean = False
                    Dim strAddPar As String
                    strAddPar = GeteOptionAddPar()
                    ' The saved extra parameter decides whether percentage rows show their fee
                    ' base. Any value other than "0" or "1" makes the user choose, and the answer
                    ' is stored so later runs do not ask again.
                    If strAddPar = "0" Then
                        blnShowAll = False
                    ElseIf strAddPar = "1" Then
                        blnShowAll = True
                    Else
                        If MessageBox.Show("费率部分显示取费基础?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                            strAddPar = "1"
                            blnShowAll = True
                        Else
                            strAddPar = "0"
                            blnShowAll = False
                        End If
                        SaveOptionAddPar(strAddPar)
                    End If
                    For Each drParent As DataRow In dt.Rows


                        ' PBAdd advances the progress bar; a True result ends the loop early,
                        ' keeping the pages already written.
                        If frmPB.PBAdd(1) Then
                            Exit For
                        End If
                        PriceID = drParent("priceid")


                        If selPriceIDs.Count > 0 Then
                            If selPriceIDs.IndexOf(PriceID) < 0 Then
                                Continue For
                            End If
                        End If

                        Dim dicPriceId As New Hashtable
                        Dim intCurrPriceCor As Integer = drParent("FeesortId")

                        Dim priceBaj As New PriceAbalyseReport
                        priceBaj.TheModule = _Module
                        priceBaj.FeeSortID = intCurrPriceCor
                        ' dtPrice and dtGljs are read after this call, so it has to supply them;
                        ' dicPriceId maps a line name to the sort id used to pick sub-item rows.
                        ' The same variables are reused for every price.
                        priceBaj.GenPriceReportTable(PriceID, dtPrice, dtGljs, dicPriceId)


                        ' k is handed to InsertCopy and changed nowhere else here, so the block
                        ' offset k * lngRows comes from that call. Example: k = 1, lngRows = 20,
                        ' intHeadRows = 4, intBodyRows = 14 fills header rows 21 to 24 and footer
                        ' rows 38 to 40, clears rows 24 to 37, and starts writing at row 24.
                        ReportCommon.InsertCopy(cell, intSheet, k, -1, lngRows, intBodyRows, intHeadRows, intColCount, True)
                        ReportFillHeadBottonOther(_Module, cell, intSheet, drParent, k * lngRows + 1, k * lngRows + intHeadRows, k * lngRows + intHeadRows + intBodyRows, (k + 1) * lngRows)
                        ReportCommon.ReportFillHeadBotton(_Module, cell, intSheet, drParent, k * lngRows + 1, k * lngRows + intHeadRows, k * lngRows + intHeadRows + intBodyRows, (k + 1) * lngRows)
                        lngCount = k * lngRows + intHeadRows
                        cell.ClearArea(1, lngCount, intColCount, lngCount + intBodyRows - 1, intSheet, 1)

                        For Each drchild As DataRow In dtPrice.Rows
                            '输出人材机
                            If blnShowAll Then
                                ' A percentage line is rewritten to show its base in amount and
                                ' its rate in price. Example: amount 5 and total 12 become amount
                                ' 12 / 5 * 100 = 240 and price 5. A zero rate gives amount 0 and
                                ' price 0.
                                If drchild("unit") = "%" Then
                                    Dim objAmount As Object = drchild("amount")
                                    Dim objTotal As Object = drchild("total")
                                    If objAmount <> 0 Then
                                        drchild("amount") = objTotal / objAmount * 100
                                        drchild("price") = objAmount
                                    Else
                                        drchild("amount") = 0
                                        drchild("price") = objAmount
                                    End If
                                End If
                            End If

                            ' Only lines flagged ISSHOW print anything. A name that dicPriceId
                            ' lacks gives Nothing, which falls to Case Else and still prints the
                            ' line itself.
                            If drchild("ISSHOW") = True Then
                                Dim strSortID As String = dicPriceId(drchild("name"))
                                '通常人材机
                                Select Case strSortID
                                    ' A SemiPrice line prints no row of its own; only its sub-item
                                    ' rows below appear.
                                    Case FetchFeeType.SemiPrice.ToString
                                    Case Else
                                        ReportCommon.InsertCopy(cell, intSheet, k, lngCount, lngRows, intBodyRows, intHeadRows, intColCount, False)
                                        ReportCommon.FillCellData(cell, intSheet, drchild, lngCount, intColCount, Fields, intNumDigital)
                                        lngCount = lngCount + 1
                                End Select

                                Dim strSplit() As String = Nothing
                                Select Case strSortID
                                    Case FetchFeeType.SemiPrice.ToString
                                        Dim tmpA As String = drchild("UserCode")
                                        ' The space-separated codes are handed out by position to
                                        ' the filtered sub-item rows, so the first code goes to
                                        ' the first row. Rows beyond the code count keep their own
                                        ' UserCode.
                                        strSplit = tmpA.Split(" ")
                                    Case Else
                                End Select

                                '其他定额子目人材机
                                If strSortID <> "" And Not strSortID = FetchFeeType.OtherConstantFees.ToString Then
                                    '获取定额子目中人材机总数
                                    dtGljs.DefaultView.RowFilter = "GljSort in (" & strSortID & ")"

                                    For inti = 0 To dtGljs.DefaultView.Count - 1
                                        Select Case strSortID
                                            Case FetchFeeType.SemiPrice.ToString
                                                If inti < strSplit.Length Then
                                                    dtGljs.DefaultView(inti).Row("UserCode") = strSplit(inti)
                                                End If
                                            Case Else
                                        End Select
                                        ReportCommon.InsertCopy(cell, intSheet, k, lngCount, lngRows, intBodyRows, intHeadRows, intColCount, False)
                                        ' intC keeps the unit and amount columns from the latest
                                        ' sub-item row written; the Finally sweep below reads
                                        ' them.
                                        intC = FillCellData(cell, intSheet, dtGljs.DefaultView(inti).Row, lngCount, intColCount, Fields, intNumDigital, PriceID)
                                        lngCount = lngCount + 1
                                    Next
                                End If
                            End If
                        Next

                        If blnIsEndTotal Then
                            ' The closing total is moved only while the written rows leave the
                            ' block's last body row free.
                            If lngCount <= k * lngRows + intHeadRows + intBodyRows - 1 Then
                                Dim intCols As Integer = cell.GetCols(intSheet)
                                ' The TOTAL field's index becomes the value column; without such a
                                ' field intCols keeps the sheet's column count.
                                For intj = 0 To Fields.Length - 1
                                    If Fields(intj) IsNot Nothing AndAlso Fields(intj).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                                        intCols = intj
                                        Exit For
                                    End If
                                Next

                                Dim dblTotal As Double = 0
                                Dim strCodeName As String = "合计"

                                ' Scans upward from the second-to-last body row for the first row
                                ' whose column 2 text, spaces removed, is one of the total labels.
                                ' It takes that row's value and label and clears the row.
                                For intRow = k * lngRows + intHeadRows + intBodyRows - 2 To k * lngRows + intHeadRows Step -1

                                    strCodeName = cell.GetCellString(2, intRow, intSheet).Replace(" ", "")
                                    If strCodeName.Equals("合计") Or strCodeName.Equals("单价合计") Or strCodeName.Equals("建筑工程单价") Or strCodeName.Equals("安装工程单价") Then
                                        dblTotal = cell.GetCellDouble(intCols, intRow, intSheet)
                                        cell.ClearArea(0, intRow, cell.GetCols(intSheet), intRow, intSheet, 1)
                                        Exit For
                                    Else
                                        strCodeName = "合计"
                                    End If
                                Next
                                ' The found total, or 0 under the label "合计" when no total row
                                ' exists, is written to the block's last body row, so the total
                                ' ends at the bottom of the block.
                                cell.SetCellDouble(intCols, k * lngRows + intHeadRows + intBodyRows - 1, intSheet, dblTotal)
                                cell.SetCellString(2, k * lngRows + intHeadRows + intBodyRows - 1, intSheet, strCodeName)
                            End If
                        End If

                        lngCount = lngCount + 1
                    Next
                End With

            Catch ex As Exception
                blnFilled = False
                frmPB.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Try
                    With cell
                        ' Runs even after an error. On sheet 0, a row whose unit cell is blank or
                        ' "元" and whose amount is exactly 100 has its amount blanked. If no
                        ' sub-item row was written, intC still holds zeros, so column 0 is tested.
                        ' Errors in the sweep are ignored.
                        For inti = 0 To .GetRows(0)
                            If (.GetCellString(intC(0), inti, 0).Trim.Equals("") Or .GetCellString(intC(0), inti, 0).Trim.Equals("元")) And .GetCellDouble(intC(1), inti, 0) = 100 Then
                                .SetCellString(intC(1), inti, 0, "")
                            End If
                        Next
                    End With
                Catch ex As Exception

                End Try
            End Try

            frmPB.Close()
            frmPB = Nothing
            ' When k is above 0, the first lngRows rows of sheet 0 are removed.
            If k > 0 Then
                cell.DeleteRow(1, lngRows, 0)
            End If

            ' False when the inner fill raised an error. An error outside it reaches the outer
            ' Catch, and the function then returns its default, False.
            Return blnFilled
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _Module.UnLockConnection()
        End Try
    End Function


    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows the format dialog and the fee-base question every time. The fee-base answer is always
    ''' saved, but the option set only when it is new or differs from the stored one, and only then
    ''' does the method return True.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim blnOk As Boolean

        Dim reportTemp As Object = LoadOption()
        Dim ofrm As New frmReportProjPrice

        '保存报表参数
        Dim report As Object
        Dim report1 As option_report.frm_option

        With ofrm
            ' On first use the dialog starts from defaults with Cancel disabled.
            If reportTemp Is Nothing Then
                '如果从来没有保存过则赋初值
                .blnReport = True
                .btnCancel.Enabled = False
                .IsendTotal = False

            End If
            .loadSet()
            .ShowDialog()

            ' The option object is rebuilt from the dialog's properties whichever way the dialog
            ' closed.
            report1 = New option_report.frm_option
            report1.report = ofrm.blnReport
            report1.dblprice = ofrm.dblPriceNum
            report1.isEndTotal = ofrm.IsendTotal
            report = report1
            .Dispose()
        End With


        Dim strAddPar As String = "0"
        If MessageBox.Show("费率部分显示取费基础?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            strAddPar = "1"
        End If
        SaveOptionAddPar(strAddPar)


        If Not reportTemp Is Nothing Then
            ' Equals decides whether anything changed; an unchanged set is not saved and blnOk
            ' stays False.
            If Not reportTemp.Equals(report) Then
                SaveOption(report)
                blnOk = True
            End If
        Else
            SaveOption(report)
            blnOk = True
        End If
        Return blnOk
    End Function
    ''' <summary>
    ''' Fills {deunit}, {DECODE} and {DECODEANDNUM} in header and footer rows only, and only the
    ''' first brace pair per cell. All three match in any case. Errors are swallowed.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try
            Dim ii, jj As Integer
            Dim tmp As String
            With cell
                ' Walks header rows and then footer rows. When ii passes the last header row it
                ' jumps to RowBottonBegin, so body rows are never touched; column 0 is never read.
                For ii = RowHeadBegin To RowBottonEnd
                    '跳过表体
                    If ii = RowHeadEnd + 1 Then ii = RowBottonBegin
                    For jj = 1 To .GetCols(curSheet) - 1
                        tmp = .GetCellString(jj, ii, curSheet) & ""
                        Dim tmpF1 As String = tmp
                        ' InStr is 1-based, hence the -1 for Substring. Example: "单位:{deunit}" has
                        ' "{" at 4 and "}" at 11, so filed = Substring(3, 8) = "{deunit}".
                        If InStr(tmp, "{") > 0 And InStr(tmp, "}") > 0 And InStr(tmp, "{") < InStr(tmp, "}") Then
                            Dim filed As String = tmp.Substring(InStr(tmp, "{") - 1, InStr(tmp, "}") - InStr(tmp, "{") + 1)
                            If filed.ToUpper = "{deunit}".ToUpper Then
                                ' The column name is the text between the braces exactly as typed
                                ' in the template, so the row needs a column of that name.
                                tmp = Replace(tmp, filed, dtRow(filed.Substring(1, filed.Length - 2)))
                            ElseIf filed.ToUpper = "{DECODE}" Then
                                ' Every ration linked to the price is listed as its trimmed code,
                                ' joined by commas; the leading comma is cut off below, and no
                                ' rations gives an empty string.
                                Dim strsql As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                Dim dt As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strsql).Tables(0)
                                Dim strtemp As String = ""
                                Dim strtemp2 As String
                                For Each drItem As DataRow In dt.Rows
                                    strtemp2 = Trim(drItem(0))
                                    strtemp = strtemp & "," & strtemp2
                                Next
                                If strtemp.Length > 0 Then
                                    strtemp = Microsoft.VisualBasic.Right(strtemp, strtemp.Length - 1)
                                End If
                                tmp = Replace(tmp, filed, strtemp)

                            ElseIf filed.ToUpper = "{DECODEANDNUM}" Then
                                ' Same join, but each entry is code*amount, with Val reading the
                                ' amount's numeric part. Example: code A1 with amount 2.5 gives
                                ' "A1*2.5".
                                Dim strsql As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                Dim dt As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strsql).Tables(0)
                                Dim strtemp As String = ""
                                Dim strtemp2 As String
                                For Each drItem As DataRow In dt.Rows
                                    strtemp2 = Trim(drItem(0))
                                    strtemp = strtemp & "," & strtemp2 & "*" & Val(Trim(drItem(1) & ""))
                                Next
                                If strtemp.Length > 0 Then
                                    strtemp = Microsoft.VisualBasic.Right(strtemp, strtemp.Length - 1)
                                End If
                                tmp = Replace(tmp, filed, strtemp)
                            End If
                        End If

                        ' A cell is written back only when a placeholder was replaced.
                        If tmpF1 <> tmp Then
                            .SetCellString(jj, ii, curSheet, tmp)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Field names arrive bracketed, such as "[name]", and entries of 2 characters or fewer are
    ''' skipped. strFiled and intNumDigital need indexes up to ColCount. Returns {unit column,
    ''' amount column, 0}, with -1 when a column is absent. A field DtRow lacks is skipped; an
    ''' error leaves a partly filled row.
    ''' </summary>
    Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()
        Dim strFiledNoZK As String
        ' Index 2 is never set here, so callers always receive 0 in that slot.
        Dim CurrField() As Integer = {-1, -1, 0}
        '小数点后保留几位
        Dim dblValue As Decimal
        Dim strValue As String


        Try
            With cell
                Dim inti As Integer
                For inti = 1 To ColCount
                    If strFiled(inti).Length > 2 Then
                        strFiledNoZK = strFiled(inti).Substring(1, strFiled(inti).Length - 2)

                        If strFiledNoZK = "unit" Then
                            CurrField(0) = inti
                        End If

                        If strFiledNoZK = "amount" Then
                            CurrField(1) = inti
                        End If

                        If strFiledNoZK = "memo" Then
                            ' Loads every non-blank memo with its price id and resource name in
                            ' one query; later calls in the same run only re-filter this table.
                            If dtMemo Is Nothing Then
                                Dim str As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B " & _
                                  ", (select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine  " & _
                                  " union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C where a.rationid=b.rationid  " & _
                                  " and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"

                                dtMemo = SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, str).Tables(0)

                            End If
                            ' Matches on price id and the row's name, doubling single quotes so a
                            ' name containing one stays a valid filter. The first match is
                            ' written, and with none the cell is left as it is.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(inti, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                            End If

                            Continue For
                        End If

                        If Not DtRow.Table.Columns.Contains(strFiledNoZK) OrElse DtRow(strFiledNoZK) Is System.DBNull.Value Then
                            Continue For
                        End If

                        ' Numeric values in columns with decimal places are written only when
                        ' positive, so zero or negative values leave the cell empty. Example:
                        ' 3.14159 with 2 places formats through "#.00" to "3.14" and is stored as
                        ' the number 3.14.
                        If IsNumeric(DtRow(strFiledNoZK)) And intNumDigital(inti) > 0 Then
                            If DtRow(strFiledNoZK) > 0 Then
                                dblValue = DtRow(strFiledNoZK)
                                Dim strlong As String
                                strlong = New String("0", intNumDigital(inti))
                                dblValue = Format(dblValue, "#." & strlong)
                                .SetCellDouble(inti, curRow, curSheet, dblValue)
                            End If
                        Else
                            ' Text values, and numbers in columns with no decimal places, are
                            ' written as strings.
                            strValue = DtRow(strFiledNoZK)
                            .SetCellString(inti, curRow, curSheet, strValue)
                        End If

                    End If
                Next
            End With


        Catch ex As Exception

        End Try

        Return CurrField
    End Function

End Class

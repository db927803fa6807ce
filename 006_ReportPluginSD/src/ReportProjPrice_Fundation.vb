' Builds the building-works unit price analysis report in a Cell spreadsheet control, with one
' template block for each chosen project price. WriteWorkSheet loads the saved report option,
' running SetReportFormat first if none is saved. It then gets the price list from a stored
' procedure plus the pricesort 4 rows of ProjPrice, and lets the user pick prices. For each picked
' price it copies the template block, fills head and bottom placeholders through
' ReportFillHeadBottonOther and the shared helper, writes detail rows through FillCellData, and
' moves the total row to the block's last data line. dtMemo caches memo text across FillCellData
' calls within one run, and the database connection stays locked for the whole run.
Imports ZalbeRex.Dialog
Imports ZalbeRex.Dialog.EngineePrice
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports System.Runtime.InteropServices
Imports VbLibrary.DataLayer
Imports VbLibrary
Imports ZalbeRex
Imports ZalbeRex.DataAccess

Public Class ReportProjPrice_Fundation
    Inherits ReportBase

    ''' <summary>
    ''' Memo rows for every price, loaded by FillCellData on the first memo column it meets and
    ''' reused for the rest of the run; WriteWorkSheet resets it to Nothing so each run reads fresh
    ''' data.
    ''' </summary>
    Dim dtMemo As DataTable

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
    Protected Overloads Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_建筑工程单价分析表_1.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when the whole sheet is written; any exception is shown in a message box
    ''' and the function then returns False, its default. The connection lock taken first is
    ''' released in the outer Finally on every path.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Try
            _module.LockConnection()

            Dim fileName() As String
            Dim rowCount As Integer
            Dim intPriceNum() As Integer  ' 保存每个子表中的工料机数量
            Dim intTotalRow As Integer
            Dim intTotalNum As Integer
            Dim sheetType As Short

            ' Unit and amount column indexes from the most recent FillCellData call; used after
            ' the loop to blank amounts of 100 on rows with no unit.
            Dim num(2) As Integer

            dtMemo = Nothing

            Dim row As DataRow

            Dim obj As Object
            Dim fmr As option_report.frm_option

            ' When no option is saved yet, the format dialog is shown once so that a saved option
            ' exists before it is read again.
            obj = LoadOption()
            If obj Is Nothing Then
                SetReportFormat()
                obj = LoadOption()
            End If
            fmr = obj
            ' sheetType stays 0 unless the report flag is set; it is passed as the first stored
            ' procedure argument.
            If fmr.report Then
                sheetType = 1
            End If

            Dim sql As String = " exec PR_Report_ProjPrice  " & sheetType & ",'',1"
            Dim dt1 As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)

            Dim strSql As String


            strSql = "SELECT c.pricecode as pricecode , " & _
                             " c.priceid,c.feesortID, " & _
                             "''as code, " & _
                             "c.name," & _
                             "c.unit ," & _
                             "0 as amount," & _
                             "c.price ," & _
                              "c.constructplan , " & _
                             "c.unit as deunit   " & _
                  "FROM   ItemFetchFeeSort A,  ProjPrice C  " & _
                  "where   A.feesortid = c.feesortid  and c.pricesort=4 order by c.pricecode "

            ' ImportRow copies values into dt1's schema by column name, so these rows join the
            ' procedure's rows in the selection list; columns dt1 lacks are dropped.
            Dim dt As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)
            For j As Integer = 0 To dt.Rows.Count - 1
                dt1.ImportRow(dt.Rows(j))
            Next
            Dim frmSel As New frmReportPriceSel(dt1)
            frmSel.ShowDialog()
            ' An empty selection means every price is reported; otherwise only priceIDs in the
            ' list are kept.
            Dim selected As ArrayList = frmSel._selected
            frmSel.Dispose()

            Dim frmPB As New frmReportPB

            frmPB.Show()
            Dim j1 As Integer = 1

            Dim subCount As Integer

            Try
                Dim priceID As Integer
                Dim subBeginRow As Integer
                Dim subToatalNum As Integer
                Dim curSheet As Short
                Dim dataPos As Integer

                curSheet = beginSheetIndex

                ' Reads the template layout from the sheet: rows per block (rowCount), header rows
                ' (intTotalNum), data rows (intTotalRow), used columns (dataPos), the bound field
                ' name of each column and its decimal digits.
                ReportCommon.ReportGetTableProperty(cell, curSheet, rowCount, intTotalRow, dataPos, intTotalNum, fileName, intPriceNum, True)

                frmPB.setPB(dt1.Rows.Count, 0)

                For Each row In dt1.Rows
                    ' PBAdd returning True stops the loop early; blocks already written stay on
                    ' the sheet.
                    If frmPB.PBAdd(1) = True Then Exit For

                    priceID = row.Item("priceid")
                    If selected.Count > 0 Then '有按扩工艺选择工程量
                        If selected.IndexOf(priceID) < 0 Then
                            Continue For
                        End If
                    End If
                    Dim hsKey_FeeSortCodeNames As New Hashtable
                    Dim FeeSortID As Integer = row.Item("FeesortId")
                    Dim newPriceReport As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                    newPriceReport.TheModule = _module
                    newPriceReport.FeeSortID = FeeSortID
                    Dim dtPrice As DataTable
                    Dim dtSub As DataTable
                    ' Fills dtPrice with the cost lines of this price, dtSub with its resource
                    ' rows and the hashtable with a fee sort code per cost line name.
                    newPriceReport.GenPriceReportTable(priceID, dtPrice, dtSub, hsKey_FeeSortCodeNames)

                    ReportCommon.InsertCopy(cell, curSheet, subCount, -1, rowCount, intTotalRow, intTotalNum, dataPos, True)

                    ' Block offsets come from subCount: with rowCount 40 and intTotalNum 5, block
                    ' index 2 has header rows 81 to 85, its data area starts at row 85 for
                    ' intTotalRow rows, and its bottom ends at row 120.
                    ReportFillHeadBottonOther(_module, cell, curSheet, row, subCount * rowCount + 1, subCount * rowCount + intTotalNum, subCount * rowCount + intTotalNum + intTotalRow, (subCount + 1) * rowCount)
                    ReportCommon.ReportFillHeadBotton(_module, cell, curSheet, row, subCount * rowCount + 1, subCount * rowCount + intTotalNum, subCount * rowCount + intTotalNum + intTotalRow, (subCount + 1) * rowCount)
                    subBeginRow = subCount * rowCount + intTotalNum
                    ' Empties columns 1 to dataPos of the data area before detail lines are
                    ' written into it, one row at a time from subBeginRow.
                    cell.ClearArea(1, subBeginRow, dataPos, subBeginRow + intTotalRow - 1, curSheet, 1)

                    '填写明细
                    For Each Rowx As DataRow In dtPrice.Rows
                        If Rowx.Item("ISSHOW") = True Then
                            ' An amount of exactly 100 is written as 0; the change is made in
                            ' dtPrice itself.
                            If Rowx.Item("AMOUNT") = 100 Then
                                Rowx.Item("AMOUNT") = 0
                            End If
                            ' A name missing from the hashtable yields Nothing, which VB string
                            ' comparison treats as equal to "", so that line gets no resource rows
                            ' below.
                            Dim strFeeSortCode As String = hsKey_FeeSortCodeNames.Item(Rowx.Item("name"))

                            Select Case strFeeSortCode
                                ' Semi-finished price lines get no row of their own; only their
                                ' resource rows are written below.
                                Case ZalbeRex.Static.FetchFeeType.SemiPrice.ToString  '查询另一个表

                                Case Else
                                    ReportCommon.InsertCopy(cell, curSheet, subCount, subBeginRow, rowCount, intTotalRow, intTotalNum, dataPos, False)
                                    ReportCommon.FillCellData(cell, curSheet, Rowx, subBeginRow, dataPos, fileName, intPriceNum)
                                    subBeginRow = subBeginRow + 1
                            End Select

                            Dim subUserCodes() As String = Nothing
                            If strFeeSortCode = ZalbeRex.Static.FetchFeeType.SemiPrice.ToString Then
                                ' The space-separated user codes are assigned in order to the
                                ' filtered resource rows; rows beyond the number of codes keep
                                ' their own UserCode.
                                subUserCodes = CStr(Rowx.Item("UserCode")).Split(New Char() {" "c})
                            End If

                            If strFeeSortCode <> "" And strFeeSortCode <> ZalbeRex.Static.FetchFeeType.OtherConstantFees.ToString Then
                                ' The fee sort code is inserted unquoted into an IN (...) filter
                                ' on GljSort; OtherConstantFees lines list no resource rows.
                                dtSub.DefaultView.RowFilter = "GljSort in (" & strFeeSortCode & ")"
                                For i1 As Integer = 0 To dtSub.DefaultView.Count - 1
                                    If strFeeSortCode = ZalbeRex.Static.FetchFeeType.SemiPrice.ToString Then
                                        If i1 < subUserCodes.Length Then dtSub.DefaultView(i1).Row.Item("UserCode") = subUserCodes(i1)
                                    End If
                                    ReportCommon.InsertCopy(cell, curSheet, subCount, subBeginRow, rowCount, intTotalRow, intTotalNum, dataPos, False)
                                    num = FillCellData(cell, curSheet, dtSub.DefaultView(i1).Row, subBeginRow, dataPos, fileName, intPriceNum, priceID)
                                    subBeginRow = subBeginRow + 1
                                Next
                            End If
                        End If
                    Next
                    ' Runs only when the detail lines did not pass the block's last data row,
                    ' which is where the total is placed.
                    If subBeginRow <= subCount * rowCount + intTotalNum + intTotalRow - 1 Then
                        ' Defaults to the column count and is replaced by the index of the column
                        ' bound to TOTAL, compared without brackets and ignoring case.
                        subToatalNum = cell.GetCols(curSheet)

                        For i1 As Integer = 0 To fileName.Length - 1
                            If Not (fileName(i1) Is Nothing) AndAlso fileName(i1).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                                subToatalNum = i1
                                Exit For
                            End If
                        Next
                        Dim dblTotal As Double = 0
                        ' Scans up from the second-to-last data row for a 合计 or 单价合计 label in
                        ' column 2, takes its total and clears that row, so the total appears
                        ' once, on the block's last data row. If no label is found the total
                        ' written is 0.
                        For j1 = subCount * rowCount + intTotalNum + intTotalRow - 2 To subCount * rowCount + intTotalNum Step -1
                            If cell.GetCellString(2, j1, curSheet).Replace(" ", "").Equals("合计") Or cell.GetCellString(2, j1, curSheet).Replace(" ", "").Equals("单价合计") Then
                                dblTotal = cell.GetCellDouble(subToatalNum, j1, curSheet)
                                cell.ClearArea(0, j1, cell.GetCols(curSheet), j1, curSheet, 1)
                                Exit For
                            End If
                        Next
                        cell.SetCellDouble(subToatalNum, subCount * rowCount + intTotalNum + intTotalRow - 1, curSheet, dblTotal)
                        cell.SetCellString(2, subCount * rowCount + intTotalNum + intTotalRow - 1, curSheet, "合计")
                    End If
                    subBeginRow = subBeginRow + 1


                Next


                ' Runs over every row of the sheet once all blocks are filled, using the unit and
                ' amount columns from the last resource row written.
                For i2 As Integer = 0 To cell.GetRows(curSheet)
                    '当费率为0时，不显
                    If cell.GetCellString(num(0), i2, curSheet).Trim.Equals("") And cell.GetCellDouble(num(1), i2, curSheet) = 100.0 Then
                        cell.SetCellString(num(1), i2, curSheet, "")
                    End If

                Next

            Catch ex As Exception
                ' Closes the progress form before the exception reaches the outer handler, which
                ' shows it.
                frmPB.Close()
                Throw
            Finally
            End Try


            ' Once at least one block was written, the first rowCount rows of sheet 0 are deleted.
            If subCount > 0 Then
                cell.DeleteRow(1, rowCount, 0)
            End If

            WriteWorkSheet = True
            frmPB.Close()
            frmPB = Nothing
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
    ''' Shows the option dialog and stores the chosen report flag. With nothing saved yet, the flag
    ''' starts True and Cancel is disabled, so an option is always produced. Returns True only when
    ''' the new option is saved, that is when none existed or it differs by Equals from the saved
    ''' one.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

        Dim frm As option_report.frm_option
        Dim obj, obj0 As Object
        obj0 = LoadOption()
        Dim frmRP As New frmReportProjPrice

        With frmRP
            If obj0 Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False
            End If
            .loadSet()
            .ShowDialog()
            frm = New option_report.frm_option
            frm.report = frmRP.blnReport
            obj = frm
            .Dispose()
        End With
        If (obj0 Is Nothing) OrElse (Not obj0.Equals(obj)) Then
            SaveOption(obj)
            SetReportFormat = True
        End If
    End Function

    ''' <summary>
    ''' Fills the header and bottom rows of one block, skipping the data area. In each cell it
    ''' replaces the first {…} placeholder found when that placeholder is {deunit}, {DECODE} or
    ''' {DECODEANDNUM}; other cell text is left unchanged. Errors are rethrown to WriteWorkSheet.
    ''' </summary>
    Shared Function ReportFillHeadBottonOther(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)


        Try
            Dim FRow As Integer
            Dim FCol As Integer
            Dim strItem As String
            Dim strOldVal As String
            Dim straItem As String
            For FRow = RowHeadBegin To RowBottonEnd
                ' Jumping to RowBottonBegin after the header skips the data rows between the two
                ' areas.
                If FRow = RowHeadEnd + 1 Then
                    FRow = RowBottonBegin
                End If
                For FCol = 1 To cell.GetCols(curSheet) - 1
                    strItem = cell.GetCellString(FCol, CInt(FRow), CInt(curSheet)) + ""
                    strOldVal = strItem
                    If InStr(strItem, "{", CompareMethod.Binary) > 0 And InStr(strItem, "}", CompareMethod.Binary) > 0 And InStr(strItem, "{", CompareMethod.Binary) < InStr(strItem, "}", CompareMethod.Binary) Then
                        ' Takes the first { through the first } inclusive; only this one
                        ' placeholder per cell is handled, but Replace then swaps every copy of
                        ' it.
                        straItem = strItem.Substring(InStr(strItem, "{", CompareMethod.Binary) - 1, InStr(strItem, "}", CompareMethod.Binary) - InStr(strItem, "{", CompareMethod.Binary) + 1)
                        If straItem.ToUpper = "{deunit}".ToUpper Then
                            ' The braces are stripped to get the column name, so {deunit} reads
                            ' the row's deunit value.
                            strItem = Replace(strItem, straItem, dtRow.Item(straItem.Substring(1, straItem.Length - 2)), 1, -1, vbBinaryCompare)
                        ElseIf straItem.ToUpper = "{DECODE}" Then
                            ' Lists the ration codes linked to this price, joined by commas: codes
                            ' A1 and B2 give ",A1,B2", and then the leading comma is dropped to
                            ' give "A1,B2".
                            Dim Sql As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                                " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                            Dim dtProjRationCode As DataTable
                            Dim RationCode As String = ""
                            dtProjRationCode = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, Sql).Tables(0)
                            Dim dr As DataRow
                            For Each dr In dtProjRationCode.Rows
                                Dim temp As String = Trim(dr(0))
                                RationCode = RationCode & "," & temp
                            Next
                            If RationCode.Length > 0 Then
                                RationCode = Microsoft.VisualBasic.Right(RationCode, RationCode.Length - 1)
                            End If
                            strItem = Replace(strItem, straItem, RationCode, 1, -1, vbBinaryCompare)
                        ElseIf straItem.ToUpper = "{DECODEANDNUM}" Then
                            Dim Sql As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                                " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                            Dim dtProjRation As DataTable
                            Dim RationCode As String = ""

                            dtProjRation = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, Sql).Tables(0)
                            Dim dr As DataRow
                            For Each dr In dtProjRation.Rows
                                Dim rationcode0 As String = Trim(dr(0))
                                ' Each code carries its amount after an asterisk, for example
                                ' "A1*2,B2*0.5"; Val turns an empty amount into 0.
                                RationCode = RationCode & "," & rationcode0 & "*" & Val(Trim(dr(1) & ""))
                            Next
                            If RationCode.Length > 0 Then
                                RationCode = Microsoft.VisualBasic.Right(RationCode, RationCode.Length - 1)
                            End If
                            strItem = Replace(strItem, straItem, RationCode, 1, -1, vbBinaryCompare)
                        End If
                    End If
                    ' Writes back only the cells that changed.
                    If Not (strOldVal = strItem) Then
                        cell.SetCellString(FCol, CInt(FRow), CInt(curSheet), strItem)
                    End If


                Next

            Next
        Catch ex As Exception
            Throw
        End Try


    End Function

    ''' <summary>
    ''' Writes one resource row into columns 1 to ColCount using the bound field names in strFiled,
    ''' whose first and last characters (the brackets) are stripped off. Returns an array whose
    ''' first two items are the columns bound to unit and amount, or -1 when absent.
    ''' </summary>
    Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, _
            ByVal curRow As Integer, _
            ByVal ColCount As Integer, ByVal strFiled() As String, _
            ByVal intNumDigital() As Integer, _
            ByVal PriceID As Integer) As Integer()
        Dim TempInt(2) As Integer
        TempInt(0) = -1
        TempInt(1) = -1
        Try
            Dim tempField As String
            Dim TempDeci As Decimal
            Dim TempText As String
            Dim intCol As Integer
            Dim Sql As String
            With cell
                For intCol = 1 To ColCount
                    If strFiled(intCol).Length > 2 Then
                        tempField = strFiled(intCol).Substring(1, strFiled(intCol).Length - 2)
                        If tempField = "unit" Then
                            TempInt(0) = intCol
                        End If
                        If tempField = "amount" Then
                            TempInt(1) = intCol
                        End If

                        If tempField = "memo" Then '处理说明


                            ' Loaded once per WriteWorkSheet run with every non-blank memo, keyed
                            ' by price and resource name.
                            If dtMemo Is Nothing Then
                                Sql = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A " & _
                                    " , ProjPriceAndRation B " & _
                                     ", (select gljcode,name from PriceManual " & _
                                     " union select gljcode,name from priceMaterial " & _
                                     " union select gljcode,name from pricemachine " & _
                                     " union select  gljcode,name from priceassort " & _
                                     "union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C " & _
                                     "where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"

                                dtMemo = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, Sql).Tables(0)
                            End If
                            ' Matches by price and resource name, doubling single quotes so that a
                            ' name containing one stays a valid filter literal; only the first
                            ' match is written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & (DtRow("name") & "").Replace("'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(intCol, curRow, curSheet, dtMemo.DefaultView(0).Row.Item("memo"))
                            End If
                        Else
                            ' Fields the row lacks, or that hold DBNull, leave the cell untouched.
                            If DtRow.Table.Columns.Contains(tempField) AndAlso Not DtRow.Item(tempField) Is DBNull.Value Then
                                ' Numeric values on columns with a digit count are written as
                                ' numbers and only when positive, so zero and negative values
                                ' leave the cell blank.
                                If IsNumeric(DtRow.Item(tempField)) And intNumDigital(intCol) > 0 Then
                                    If DtRow.Item(tempField) > 0 Then
                                        TempDeci = DtRow.Item(tempField)
                                        Dim sNum As String = New String("0"c, intNumDigital(intCol))
                                        ' Rounds through the format string: with 2 digits the
                                        ' pattern is "#.00", so 3.14159 becomes 3.14.
                                        TempDeci = Format(TempDeci, "#." & sNum)
                                        .SetCellDouble(intCol, curRow, curSheet, TempDeci)
                                    End If
                                Else

                                    TempText = CStr(DtRow.Item(tempField))

                                    .SetCellString(intCol, curRow, curSheet, TempText)
                                End If
                            End If

                        End If


                    End If

                Next

            End With
        Catch ex As Exception
            Throw
        End Try
        Return TempInt
    End Function
   
End Class

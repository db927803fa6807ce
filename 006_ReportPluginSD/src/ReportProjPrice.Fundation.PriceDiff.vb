' Builds the construction-work unit-price analysis report with price differences, writing one
' copied template block per selected project price into a Cell worksheet. WriteWorkSheet reads the
' saved option, which SetReportFormat creates and saves first when none exists. It then queries
' the prices and lets the user pick some. For each price it fills the block's header and footer,
' then its fee, material and price-difference rows, and moves the total to the block's last row.
' FillCellData writes one data row and reports where the unit and amount columns are. It shares a
' lazily loaded memo table with WriteWorkSheet, which resets that table on each run.
Imports ZalbeRex
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports AxCELL50Lib
Imports System.Windows.Forms
Imports ZalbeRex.Dialog.EngineePrice
Imports ZalbeRex.Static
Imports VbLibrary

''' <summary>
''' Report class with fixed name, category and template file; the row layout is read from the
''' template sheet at run time.
''' </summary>
Public Class ReportProjPrice_Fundation_PriceDiff
    Inherits ReportBase
    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overloads Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.11_1、建筑工程单价分析表(价差)"
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property ReportSortName() As String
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
    ''' Memo rows for all prices, loaded on first use by FillCellData and cleared at the start of
    ''' each WriteWorkSheet run, so one query serves the whole report.
    ''' </summary>
    Dim dtMemo As DataTable
    ''' <summary>
    ''' Returns True on success and False when the inner loop fails. When the outer block catches an
    ''' error it shows the message and returns the default False; the connection lock is released in
    ''' every case.
    ''' </summary>
    Public Overloads Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            ' The connection is held locked for the whole report and released in the outer
            ' Finally.
            _module.LockConnection()
            ' Receives the unit and amount column indexes from the last material row written; they
            ' are used after the loop to blank placeholder amounts.
            Dim arAmountVal() As Integer = New Integer(2) {}
            dtMemo = Nothing
            Dim obj As Object = MyBase.LoadOption()
            ' With no saved option yet, the format dialog runs first so the cast below has a value
            ' to work on.
            If obj Is Nothing Then
                SetReportFormat()
                obj = MyBase.LoadOption()
            End If
            Dim oSetup As option_report.frm_DiffPrice_Yunnan = CType(obj, option_report.frm_DiffPrice_Yunnan)
            Dim ckbRz As Short
            Dim ckbNorz As Short
            ' o1 holds bit flags from the format dialog: 1 for the first check box, 2 for the
            ' second, 3 for both.
            Select Case oSetup.o1
                Case 1
                    ckbNorz = 1
                Case 2
                    ckbRz = 1
                Case 3
                    ckbNorz = 1
                    ckbRz = 1
            End Select
            Dim strPriceDiffFee As String = oSetup.Setup & ""
            ' Setup holds '&'-separated entries, each '|'-separated: field 0 is a fee name and
            ' field 2 is a '*'-separated list of codes. For example "F1|x|A*B&F2|y|" gives two
            ' entries.
            Dim strPriceDifftem() As String = strPriceDiffFee.Split("&"c)
            Dim sql As String = " exec PR_Report_ProjPrice  " & ckbNorz & ",'',1"
            ' The first result set of the price procedure lists the prices; the rows added next
            ' are appended with the same columns.
            Dim dtTemp2 As DataTable = DataLayer.SqlHelper.ExecuteDataset(_module.Connection, System.Data.CommandType.Text, sql).Tables(0)
            '*****************添加组装主材*********************2009-08-31

            Dim cmdProject1 As String = "SELECT c.pricecode as pricecode ,  c.priceid,c.feesortID, ''as code, c.name,c.unit ,0 as amount,c.price ,c.constructplan , c.unit as deunit " & _
                        "  FROM   ItemFetchFeeSort A,  ProjPrice C  where   A.feesortid = c.feesortid  and c.pricesort=4 order by c.pricecode "
            ' Assembled main-material prices (pricesort 4) are appended so they can also be
            ' selected and reported.
            Dim dt As DataTable = DataLayer.SqlHelper.ExecuteDataset(_module.Connection, System.Data.CommandType.Text, cmdProject1).Tables(0)
            For k As Integer = 0 To dt.Rows.Count - 1
                dtTemp2.ImportRow(dt.Rows(k))
            Next
            '********************************************
            Dim frm As frmReportPriceSel = New frmReportPriceSel(dtTemp2)
            frm.ShowDialog()
            ' Price ids chosen in the dialog; an empty list means every price is reported.
            Dim colList As ArrayList = frm._selected
            frm.Dispose()


            Dim frmRes As Boolean = True

            Dim i As Integer
            Dim book As AxCELL50Lib.AxCell
            Dim sheet As Short
            Dim dtPrice, dtMaterial As DataTable
            Dim intNumDigital() As Integer
            Dim bar As System.Windows.Forms.Form
            Dim lgCount As Integer
            Dim lbeginRow, lbeginRowSoucrce, lColCount, lrowHeadCount, lrowFootCount As Integer
            Dim strSortTmp() As String
            Dim curRow As Integer
            bar = New frmReportPB
            bar.Show()
            curRow = 1
            Try
                book = cell
                sheet = CType(beginSheetIndex, Short)

                ' Reads the template layout: the block height, the data-row count, the column
                ' count, the header row count, the field name per column and the decimal digits
                ' per column.
                ReportCommon.ReportGetTableProperty(cell, sheet, lbeginRowSoucrce, lbeginRow, lColCount, lrowHeadCount, strSortTmp, intNumDigital, True)
                CType(bar, frmReportPB).setPB(dtTemp2.Rows.Count, 0)


                For Each dr1 As DataRow In dtTemp2.Rows
                    ' PBAdd returning True stops the loop early, leaving the blocks already
                    ' written.
                    If CType(bar, frmReportPB).PBAdd(1) Then Exit For


                    Dim pid As Integer = CType(dr1.Item("priceid"), System.Int32)
                    If colList.Count > 0 Then
                        If colList.IndexOf(pid) < 0 Then
                            Continue For
                        End If
                    End If


                    ' Price-difference detail rows for this price; they are filtered by code
                    ' further down.
                    Dim _table As DataTable = DataLayer.SqlHelper.ExecuteDataset(_module.Connection, System.Data.CommandType.Text, "PR_Report_PricefeeDiff " + pid.ToString).Tables(0)
                    Dim rec As Hashtable = New Hashtable

                    Dim sort As Integer = CType(dr1.Item("FeesortId"), Int32)
                    Dim PriceAbalyse As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                    PriceAbalyse.TheModule = _module
                    PriceAbalyse.FeeSortID = sort

                    ' Fills the fee table, the material table and the map from fee name to
                    ' material category used below.
                    PriceAbalyse.GenPriceReportTable(pid, dtPrice, dtMaterial, rec)


                    ' Copies the template block for this price; the row arithmetic below places
                    ' block n at rows n*lbeginRowSoucrce+1 through (n+1)*lbeginRowSoucrce.
                    ReportCommon.InsertCopy(cell, sheet, lgCount, -1, lbeginRowSoucrce, lbeginRow, lrowHeadCount, lColCount, True)
                    ReportFillHeadBottonOther(_module, cell, sheet, dr1, lgCount * lbeginRowSoucrce + 1, lgCount * lbeginRowSoucrce + lrowHeadCount, lgCount * lbeginRowSoucrce + lrowHeadCount + lbeginRow, (lgCount + 1) * lbeginRowSoucrce)
                    ReportCommon.ReportFillHeadBotton(_module, cell, sheet, dr1, lgCount * lbeginRowSoucrce + 1, lgCount * lbeginRowSoucrce + lrowHeadCount, lgCount * lbeginRowSoucrce + lrowHeadCount + lbeginRow, (lgCount + 1) * lbeginRowSoucrce)


                    ' First data row of the current block, which is the row right after its header
                    ' rows.
                    curRow = lgCount * lbeginRowSoucrce + lrowHeadCount
                    book.ClearArea(1, curRow, lColCount, (curRow + lbeginRow - 1), sheet, 1)

                    '**********总价列号，设定初始的换位置的列号
                    Dim TotalColNo As Integer = book.GetCols(sheet)
                    ' The total column defaults to the sheet's column count and is replaced by the
                    ' index of the field named [TOTAL] if the template has one.
                    For rowSort As Integer = 0 To strSortTmp.Length - 1
                        If Not (strSortTmp(rowSort) Is Nothing) Then
                            If strSortTmp(rowSort).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                                TotalColNo = rowSort
                                Exit For
                            End If
                        End If
                    Next

                    '********************设置总价列的函数
                    '3、换位子
                    For Each drNext As DataRow In dtPrice.Rows
                        ' Only visible fee rows are written; an AMOUNT of exactly 100 is cleared
                        ' to 0 before output.
                        If drNext("ISSHOW") = True Then
                            If drNext("AMOUNT") = 100 Then
                                drNext("AMOUNT") = 0
                            End If

                            Dim strname As String = CType(drNext.Item("name"), String)

                            Dim OrderType As String = CType(drNext.Item("calbase"), String)
                            ' The map value is a material category list, a SemiPrice or
                            ' OtherConstantFees marker, or empty.
                            Dim IsJUCAI As String = CType(rec.Item(strname), String)


                            ' Semi-finished fee rows get no line of their own; only their
                            ' component materials are listed.
                            If IsJUCAI <> FetchFeeType.SemiPrice.ToString Then
                                ReportCommon.InsertCopy(cell, sheet, lgCount, curRow, lbeginRowSoucrce, lbeginRow, lrowHeadCount, lColCount, False)
                                ReportCommon.FillCellData(cell, sheet, drNext, curRow, lColCount, strSortTmp, intNumDigital)
                                curRow = curRow + 1
                            End If

                            Dim strTemp() As String = Nothing
                            If IsJUCAI = FetchFeeType.SemiPrice.ToString Then
                                ' For semi-finished items, UserCode holds space-separated codes
                                ' that are assigned to the filtered material rows in order, as far
                                ' as there are codes.
                                Dim strTempl As String = CType(drNext.Item("UserCode"), String)
                                strTemp = strTempl.Split(" "c)
                            End If
                            ' An empty category or OtherConstantFees writes no material rows.
                            ' Otherwise the value is used directly as an IN list, for example
                            ' "1,2" gives "GljSort in (1,2)".
                            If (IsJUCAI <> "") And (IsJUCAI <> FetchFeeType.OtherConstantFees.ToString()) Then
                                dtMaterial.DefaultView.RowFilter = "GljSort in (" & IsJUCAI & ")"
                                For Row As Integer = 0 To dtMaterial.DefaultView.Count - 1

                                    If IsJUCAI = FetchFeeType.SemiPrice.ToString AndAlso Row < strTemp.Length Then
                                        dtMaterial.DefaultView(Row).Row("UserCode") = strTemp(Row)
                                    End If

                                    ReportCommon.InsertCopy(cell, sheet, lgCount, curRow, lbeginRowSoucrce, lbeginRow, lrowHeadCount, lColCount, False)
                                    arAmountVal = FillCellData(cell, sheet, dtMaterial.DefaultView(Row).Row, curRow, lColCount, strSortTmp, intNumDigital, pid)
                                    curRow = curRow + 1
                                Next

                            End If

                            ' Fees whose calculation base is the price-difference marker get their
                            ' detail rows from the setup entries whose first field equals the fee
                            ' name.
                            If OrderType = "{价差}" Then


                                For j As Integer = 0 To strPriceDifftem.Length - 1
                                    Dim strTemp_all() As String = strPriceDifftem(j).Split("|"c)
                                    Dim strgljcode As String = strTemp_all(0)
                                    Dim totalPric As Double = 0
                                    If strgljcode = strname Then
                                        Dim strcode As String = strTemp_all(2)

                                        If strcode <> "" Then
                                            Dim codesort() As String = strcode.Split("*"c)
                                            Dim filter As String = ""
                                            For ii As Integer = 0 To codesort.Length - 1
                                                filter = filter + "'" + codesort(ii) + "',"
                                            Next
                                            ' Codes "A*B" become "gljcode in ('A','B','')"; the
                                            ' trailing empty literal closes the trailing comma.
                                            filter = "gljcode in (" + filter + "'')"
                                            _table.DefaultView.RowFilter = filter
                                            For Row As Integer = 0 To _table.DefaultView.Count - 1


                                                ReportCommon.InsertCopy(cell, sheet, lgCount, curRow, lbeginRowSoucrce, lbeginRow, lrowHeadCount, lColCount, False)
                                                FillCellData(cell, sheet, _table.DefaultView(Row).Row, curRow, lColCount, strSortTmp, intNumDigital, pid)
                                                curRow = curRow + 1
                                                ' Sums the total column of the written difference
                                                ' rows; for example totals 1.5 and 2 give 3.5.
                                                totalPric = totalPric + CType(_table.DefaultView(Row).Row.Item("total"), Double)

                                            Next

                                            ' Searches upward from the current row for the fee's
                                            ' own line, matched by the text in column 2, and
                                            ' writes the summed difference into its total column.
                                            For ii As Integer = curRow To 0 Step -1
                                                Dim strCellText As String = book.GetCellString(2, ii, sheet)
                                                If strCellText.Equals(strname) Then
                                                    book.SetCellDouble(TotalColNo, ii, sheet, totalPric)
                                                    Exit For
                                                End If
                                            Next
                                        End If

                                    End If
                                Next

                            End If

                        End If
                    Next

                    ' Runs only while the rows written still fit inside the block's data area.
                    If curRow <= lgCount * lbeginRowSoucrce + lrowHeadCount + lbeginRow - 1 Then
                        Dim sumprice As Double = 0
                        ' Searches the data rows upward for a total line labelled 合计 or 单价合计,
                        ' keeps its value and clears that row; the value and the label are then
                        ' rewritten on the block's last data row, so the total always sits at the
                        ' bottom.
                        For ii As Integer = lgCount * lbeginRowSoucrce + lrowHeadCount + lbeginRow - 2 To lgCount * lbeginRowSoucrce + lrowHeadCount Step -1

                            Dim strtemp As String = book.GetCellString(2, ii, sheet)

                            If strtemp.Replace(" ", "").Equals("合计") Or strtemp.Replace(" ", "").Equals("单价合计") Then
                                sumprice = book.GetCellDouble(TotalColNo, ii, sheet)
                                book.ClearArea(0, ii, book.GetCols(sheet), ii, sheet, 1)
                                Exit For
                            End If
                        Next
                        book.SetCellDouble(TotalColNo, lgCount * lbeginRowSoucrce + lrowHeadCount + lbeginRow - 1, sheet, sumprice)
                        book.SetCellString(2, lgCount * lbeginRowSoucrce + lrowHeadCount + lbeginRow - 1, sheet, "合计")
                    End If

                    ' Advances past the block; the next iteration sets curRow again from lgCount.
                    curRow = curRow + 1

                Next

                ' Clears amount cells showing 100 on rows whose unit cell is blank, using the
                ' column indexes returned by the last FillCellData call.
                For rowIndex As Integer = 0 To book.GetRows(sheet)
                    If book.GetCellString(arAmountVal(0), rowIndex, sheet).Trim().Equals("") And book.GetCellDouble(arAmountVal(1), rowIndex, sheet) = 100 Then
                        book.SetCellString(arAmountVal(1), rowIndex, sheet, "")
                    End If
                Next
                book = Nothing
            Catch ex As Exception
                bar.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
            End Try
            ' Once at least one block has been copied, deletes the leading template rows, which
            ' were the source for every copy.
            If (lgCount > CType(0, Integer)) Then
                cell.DeleteRow(1, lbeginRowSoucrce, 0)
            End If
            frmRes = True
            bar.Close()
            bar = Nothing
            Return frmRes
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try
    End Function

    '设置报表格式
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows the option dialog, pre-set from the saved option, and saves a new option when there
    ''' was none or it differs. Returns whether it saved.
    ''' </summary>
    Public Overloads Overrides Function SetReportFormat() As Boolean
        Dim obj As Object = MyBase.LoadOption()
        Dim frm As frmReportProjPrice = New frmReportProjPrice()
        Dim objNew As Object
        Dim change As Boolean = False
        Dim strPriceDiffFee As [String] = ""
        With frm
            If obj Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False
                ._strPriceDiffFee = ""
            Else
                Dim oSetup As option_report.frm_DiffPrice_Yunnan = CType(obj, option_report.frm_DiffPrice_Yunnan)
                ' Maps the stored flags back to the dialog: 1 sets the report flag, 2 the unit
                ' flag, 3 both, and any other value the report flag.
                Select Case oSetup.o1
                    Case 1
                        .blnReport = True
                    Case 2
                        .blnDEunit = True
                    Case 3
                        .blnReport = True
                        .blnDEunit = True
                    Case Else
                        .blnReport = True
                End Select
                ._strPriceDiffFee = oSetup.Setup
            End If
            .sql = _module.Connection
            .blnisShowDiff = True
            .loadSet()
            .ShowDialog()
            Dim ot As option_report.frm_DiffPrice_Yunnan = New option_report.frm_DiffPrice_Yunnan()
            ot.o1 = 0
            ' Rebuilds the flags from the check boxes: the first adds 1 and the second adds 2, so
            ' both checked give 3 and neither gives 0.
            If .CheckBox1.Checked Then
                ot.o1 = 1
            End If
            If .CheckBox2.Checked Then
                ot.o1 = (ot.o1 + 2)
            End If
            ot.Setup = ._strPriceDiffFee
            objNew = ot
            .Dispose()
        End With

        If obj Is Nothing OrElse Not obj.Equals(objNew) Then
            MyBase.SaveOption(objNew)
            change = True
        End If

        Return change
    End Function
    ''' <summary>
    ''' Replaces placeholders in the header rows and the footer rows of one block, skipping the data
    ''' rows between them. Only the first {...} in each cell is handled, and errors are swallowed.
    ''' No value is assigned, so it returns Nothing.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer) As Object
        Try
            With cell
                For j As Integer = RowHeadBegin To RowBottonEnd
                    ' Jumping the loop variable skips the data rows, so only the header and footer
                    ' ranges are scanned.
                    If j = RowHeadEnd + 1 Then
                        j = RowBottonBegin
                    End If
                    For i As Integer = 1 To .GetCols(curSheet) - 1
                        Dim strTemp As String = .GetCellString(i, j, curSheet) & ""
                        Dim strTempOld As String = strTemp
                        ' Acts only when a '{' comes before a '}'; tmp is the span from the first
                        ' '{' to the first '}', braces included.
                        If (InStr(strTemp, "{", CompareMethod.Binary) > 0 And InStr(strTemp, "}", CompareMethod.Binary) > 0 And InStr(strTemp, "{", CompareMethod.Binary) < InStr(strTemp, "}", CompareMethod.Binary)) Then
                            Dim tmp As String = strTemp.Substring(InStr(strTemp, "{", CompareMethod.Binary) - 1, InStr(strTemp, "}", CompareMethod.Binary) - InStr(strTemp, "{", CompareMethod.Binary) + 1)
                            ' {deunit}, {DECODE} and {DECODEANDNUM} match in any case.
                            If tmp.ToUpper = "{deunit}".ToUpper Then strTemp = Replace(strTemp, tmp, CStr(dtRow(tmp.Substring(1, tmp.Length - 2))))
                            ' Replaced by the comma-joined ration codes linked to the price, for
                            ' example "R1,R2"; a price with no rations gives an empty string.
                            If tmp.ToUpper = "{DECODE}".ToUpper Then
                                Dim s As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                    " where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                Dim dt As DataTable = DataLayer.SqlHelper.ExecuteDataset(item.Connection, System.Data.CommandType.Text, s).Tables(0)
                                Dim drtmp As DataRow
                                Dim rations As String
                                Dim strration As String = ""
                                For Each drtmp In dt.Rows
                                    rations = Trim(CStr(drtmp(0)))
                                    strration = strration & "," & rations
                                Next
                                If strration.Length > 0 Then strration = Microsoft.VisualBasic.Right(strration, strration.Length - 1)
                                strTemp = Replace(strTemp, tmp, strration)
                            End If
                            ' Like {DECODE} but each code carries its amount. Rations R1 with
                            ' amount 2 and R2 with amount 0.5 give "R1*2,R2*0.5".
                            If tmp.ToUpper = "{DECODEANDNUM}" Then
                                Dim s As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                    " where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                Dim dt As DataTable = DataLayer.SqlHelper.ExecuteDataset(item.Connection, System.Data.CommandType.Text, s).Tables(0)
                                Dim drtmp As DataRow
                                Dim rations As String
                                Dim strration As String = ""
                                For Each drtmp In dt.Rows
                                    rations = Trim(CStr(drtmp(0)))
                                    strration = strration & "," & rations & "*" & Val((Trim(drtmp(1) & "")))
                                Next
                                If strration.Length > 0 Then strration = Microsoft.VisualBasic.Right(strration, strration.Length - 1)
                                strTemp = Replace(strTemp, tmp, strration)
                            End If
                        End If

                        ' Writes back only cells that changed.
                        If Not strTempOld.Equals(strTemp) Then
                            .SetCellString(i, j, curSheet, strTemp)
                        End If

                    Next
                Next
            End With
        Catch ex As Exception

        End Try
    End Function
    '将dtrow数据填入报表
    Public Function FillCellData(ByVal cell As AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, _
    ByVal curRow As Integer, ByVal ColCount As Integer, _
    ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()

        ' Three slots: slot 0 is the unit column and slot 1 the amount column, both -1 when the
        ' template lacks them.
        Dim ind(2) As Integer
        ind(0) = -1
        ind(1) = -1

        Try
            With cell
                For colIndex As Integer = 1 To ColCount
                    ' Template fields look like "[name]"; the first and last characters are
                    ' stripped to get the column name, and entries of two characters or fewer are
                    ' skipped.
                    If strFiled(colIndex).Length > 2 Then
                        Dim strFile As String = strFiled(colIndex).Substring(1, strFiled(colIndex).Length - 2)
                        If strFile = "unit" Then
                            ind(0) = colIndex
                        End If
                        If strFile = "amount" Then
                            ind(1) = colIndex
                        End If
                        If strFile = "memo" Then
                            If dtMemo Is Nothing Then
                                Dim strMemo As String = "select b.priceID,a.gljcode,c.name,a.memo " & _
                                           "from ProjRationDetail A  , ProjPriceAndRation B , (select gljcode,name from PriceManual  " & _
                                           "union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine  " & _
                                           "union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C " & _
                                           "where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strMemo).Tables(0)
                            End If
                            ' Names are matched with single quotes doubled so that a quote in a
                            ' name does not break the filter; only the first match is written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & CStr(DtRow.Item("name") & "").Replace("'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(colIndex, curRow, curSheet, CStr(dtMemo.DefaultView.Item(0).Row.Item("memo")))
                            End If
                        Else
                            ' Fields missing from the row, or DBNull, leave the cell untouched.
                            If DtRow.Table.Columns.Contains(strFile) AndAlso DtRow.Item(strFile) IsNot DBNull.Value Then

                                ' Numbers with a digit setting are written as doubles rounded to
                                ' that many places, and only when positive. For example 3.14159
                                ' with 2 digits gives 3.14, while a zero or negative value leaves
                                ' the cell blank.
                                If IsNumeric(DtRow.Item(strFile)) And intNumDigital(colIndex) > 0 Then
                                    If DtRow.Item(strFile) > 0 Then
                                        Dim dcValue As Decimal = CType(DtRow.Item(strFile), Decimal)
                                        Dim strFmt As String = New String("0"c, intNumDigital(colIndex))
                                        dcValue = CType(Format(dcValue, "#." + strFmt), Decimal)
                                        .SetCellDouble(colIndex, curRow, curSheet, Convert.ToDouble(dcValue))
                                    End If
                                Else
                                    ' Non-numeric values, or columns set to zero digits, are
                                    ' written as text.
                                    Dim strTemp As String = CStr(DtRow.Item(strFile))



                                    .SetCellString(colIndex, curRow, curSheet, strTemp)
                                End If
                            End If
                        End If

                    End If
                Next
            End With
        Catch ex As Exception

        End Try
        ' Errors in the loop are swallowed, so the indexes found up to that point are still
        ' returned.
        Return ind
    End Function

End Class

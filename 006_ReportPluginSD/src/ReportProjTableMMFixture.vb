' Fills worksheets of an AxCell spreadsheet control for two reports that derive from ReportBase,
' each reading its layout from the sheet and writing database rows into it. For each report,
' WriteWorkSheet locks the module connection and runs its queries. It then reads the sheet's
' column-to-field map and table bounds through ReportCommon, inserts extra rows when the data
' outgrow the template, and writes each value cell by cell. The connection is unlocked in a
' Finally block. SetReportFormat shows an option dialog and persists the choice through
' SaveOption; the fixture report reads that saved option before querying and calls SetReportFormat
' itself when none is saved yet. The shared helpers FillCellData and getDeCodeNum write one row by
' the same field rules and build a comma-joined list of ration codes for a price row.
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports ZalbeRex.DataAccess.PrjReport.ReportClass

''' <summary>
''' Writes the table for sort 3 of ProjTableSort, taking its detail rows from
''' PR_Report_ProjTableFixture with a flag chosen by the saved frm_FBGS option.
''' </summary>
Public Class ReportProjTableMMFixture
	Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

	Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
		MyBase.New(theModule)
       End Sub

       Protected Overrides ReadOnly Property ReportName() As String
           Get
               Return "1.07、金属结构设备及装工程概算表"
           End Get
       End Property

       Public Overrides ReadOnly Property ReportSortName() As String
           Get
               Return "1、概算表"
           End Get
       End Property
	Protected Overrides ReadOnly Property TempletFileName() As String
		Get
			Return "概算表_金属结构设备及装工程概算表.cll"
		End Get
	End Property

	Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
		Try
			' Held until the outer Finally releases it, so every query below and the cell writes
			' run while the connection is locked, even when an exception escapes the inner Try.
			Me._module.LockConnection()
               Dim Dt As DataTable
               Dim DtDecode As DataTable
			Dim i_fbgs As option_report.frm_FBGS
			i_fbgs = CType(Me.LoadOption(), option_report.frm_FBGS)
			' With no saved option yet, SetReportFormat shows the dialog and saves a new frm_FBGS,
			' so the second LoadOption is expected to return it.
			If i_fbgs Is Nothing Then
				Me.SetReportFormat()
				i_fbgs = CType(Me.LoadOption(), option_report.frm_FBGS)
			End If
			' CInt turns True into -1 and False into 0, so only the non-zero test below matters.
			Dim i_pr As Integer = CInt(i_fbgs.NotShowEndCode)
			Dim frmpb As New frmReportPB
               Dim strSQl As String
               ' Only sort 3 is read; each row returned drives one pass of the fill loop, and its
               ' sortID filters the detail rows.
               strSQl = "SELECT sortID, sortcode,sortname ,SortTotal,SortFixtureTotal  FROM ProjTableSort where sortid=3 "
               Dt = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSQl).Tables(0)
			' Second argument 1 is the default; a set NotShowEndCode switches it to 0.
			strSQl = "exec PR_Report_ProjTableFixture 3,1"
			If i_pr <> 0 Then
				strSQl = "exec PR_Report_ProjTableFixture 3,0"
			End If
			DtDecode = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSQl).Tables(0)
			' Shown only after both queries have run, so the progress form covers the fill alone.
			frmpb.Show()

			Dim blnOK As Boolean
			Try
				With cell
					.ReDraw()
					.Refresh()

					Dim PrintBottomTitle As Integer
					Dim PrintBottomTitleLine As Integer
					.PrintGetBottomTitle(PrintBottomTitle, PrintBottomTitleLine)
                       Dim j As Short
					Dim curcol As Integer
					Dim curLine As Integer
					Dim EndCol As Integer
					Dim EndRow As Integer
					Dim strFiled() As String
                       Dim intNumDigital() As Integer

					j = CType((beginSheetIndex), Short)

                       ' First call, with False, fills the field map, digit counts and bounds, and
                       ' leaves in curLine the value kept in curRow as the row where writing
                       ' starts.
                       ReportCommon.ReportGetTableProperty(cell, j, EndCol, EndRow, curcol, curLine, strFiled, intNumDigital, False)

                       Dim curRow As Integer
                       Dim k As Integer 'sortid
                       curRow = curLine
                       k = 1
                       curLine = 0
                       ' curLine is reset to 0 and set again by this second call with True; later
                       ' code uses this second value as the insert position, the clear position
                       ' and the base of serial numbers.
                       ReportCommon.ReportGetTableProperty(cell, j, EndCol, EndRow, curcol, curLine, strFiled, intNumDigital, True)
                       ' False here, whereas ReportMainFoundation passes a flag read from
                       ' ITEMSETUP.
                       ReportCommon.ReportSetGysOrGs(Me._module, cell, j, curcol, curLine, False)

                       ' Progress range is the number of sort rows, one step each.
                       frmpb.setPB(Dt.Rows.Count, 0)
                       Dim dtR As DataRow
                       Dim iSortid As Integer

                       For Each dtR In Dt.Rows
                           ' Leaves the loop when PBAdd returns True, keeping whatever rows were
                           ' already written.
                           If frmpb.PBAdd(1) Then Exit For
                           iSortid = CType(dtR("Sortid"), Integer)
                           ' Called once per sort row, over lines curLine to curLine + EndRow and
                           ' columns up to EndCol.
                           ReportCommon.ReportFillHeadBotton(Me._module, cell, j, Nothing, 1, curLine, curLine + EndRow, EndCol)
                           ' EndRow is taken as the template's data capacity; rows are added when
                           ' the whole detail table, not just this sort's filtered rows, outgrows
                           ' it.
                           If DtDecode.Rows.Count > EndRow Then
                               Try
                                   Dim q As Integer
                                   Dim m As Integer
                                   Dim n As Integer
                                   ' Math.DivRem returns the quotient in m and puts the remainder
                                   ' in q. With EndRow 20 and 45 rows, m is 2 and q is 5, so 40
                                   ' rows are inserted for 60 in all; with 40 rows, q is 0 and 20
                                   ' are inserted for exactly 40.
                                   m = Math.DivRem(DtDecode.Rows.Count, EndRow, q)
                                   If q = 0 Then
                                       n = (DtDecode.Rows.Count - EndRow)
                                   Else
                                       n = (EndRow * m)
                                   End If
                                   ' Inserted after curLine; a failure here only shows the stack
                                   ' trace, and filling goes on with the template's own rows.
                                   .InsertRow(curLine + 1, n, CType((j), Short))
                               Catch ex As Exception
                                   MessageBox.Show(ex.StackTrace)
                               End Try
                           End If

                           .ClearArea(1, curLine, curcol, EndCol, CType((j), Short), 1)
                           Dim ii As Integer
                           Dim drv As DataRowView

                           ' The same DefaultView is reused, so each pass replaces the previous
                           ' sort's filter.
                           DtDecode.DefaultView.RowFilter = "sortID =" + CType((iSortid), String)
                           For ii = 0 To DtDecode.DefaultView.Count - 1
                               drv = DtDecode.DefaultView.Item(ii)
                               Dim col As DataRow
                               col = drv.Row
                               Dim jj As Integer

                               ' Columns run from 1 to one less than the sheet's column count;
                               ' strFiled and intNumDigital are indexed by the same column number.
                               For jj = 1 To .GetCols(CType((j), Short)) - 1
                                   ' A template field of "[1]" in column 1 asks for a serial
                                   ' number, computed as curRow - curLine + 1 instead of read from
                                   ' data.
                                   If (strFiled(1) & "" = "[1]" And jj = 1) Then '序号
                                       .SetCellString(1, curRow, CType((j), Short), CType((curRow - curLine + 1), String))
                                   ElseIf Len(strFiled(jj)) > 2 Then
                                       Dim strField As String
                                       strField = strFiled(jj).Substring(1, strFiled(jj).Length - 2)
                                       ' DBNull values write nothing to the cell.
                                       If col(strField) Is DBNull.Value = False Then
                                           ' Values go in as numbers only when they are numeric
                                           ' and the column has a digit count above zero;
                                           ' everything else, including numbers in zero-digit
                                           ' columns, is written as text.
                                           If CType(IsNumeric(col(strField)) And (intNumDigital(jj) > 0), Boolean) Then
                                               ' Zero and negative amounts are skipped, so the cell
                                               ' stays empty.
                                               If col(strField) > 0 Then
                                                   Dim tmp As Decimal
                                                   tmp = CType(col(strField), Decimal)
                                                   Dim strzero As String = New String("0"c, intNumDigital(jj))
                                                   ' Format rounds to the column's digit count, e.g.
                                                   ' 12.345 with 2 digits uses "#.00" and yields 12.35,
                                                   ' which is parsed back to Decimal before writing.
                                                   tmp = CType(Format(tmp, "#." + strzero), Decimal)
                                                   .SetCellDouble(jj, curRow, CType((j), Short), tmp)
                                               End If
                                           Else
                                               Dim strTemp As String
                                               strTemp = CType(col(strField), String)
                                               strTemp = CType(col(strField), String)
                                               ' In the code column, a text value that compares
                                               ' between "a" and "z", such as "abc", is blanked,
                                               ' while a code such as "1.1" compares below "a" and
                                               ' is kept.
                                               If strField.ToLower.Equals("code") And (strTemp >= "a") And (strTemp <= "z") Then
                                                   strTemp = ""
                                               End If
                                               .SetCellString(jj, curRow, CType((j), Short), strTemp)
                                           End If
                                       End If
                                   End If
                               Next jj
                               ' curRow is not reset between sort rows, so rows of later sorts
                               ' follow on below earlier ones.
                               curRow = curRow + 1
                           Next ii
                       Next dtR
				End With
				' Reached only when the whole fill loop finishes without an exception.
				blnOK = True

			Catch ex As Exception
				' Any error while filling is shown once the progress form is closed, and returns
				' False.
				blnOK = False
				' Closing here lets the error box appear after the progress form goes away; the
				' form is closed again below on both paths.
				frmpb.Close()
				MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Finally

			End Try
			frmpb.Close()
			frmpb = Nothing
			' False when any fill error was caught in the inner block.
			Return blnOK

		Catch ex As Exception
			MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
			' Errors from the option load or the queries land here and return False without a
			' fill.
			Return False
		Finally
			' Runs on success, on a caught error and after either Return, releasing the lock taken
			' at the top.
			Me._module.UnLockConnection()
           End Try
       End Function

	''' <summary>
	''' Writes one data row into curRow for columns 1 to ColCount by the same bracketed-field rules
	''' as the fill loops, except that "[DECODE]" and "[DECODEANDNUM]" cells get the ration list
	''' from getDeCodeNum and code values are not blanked. Any exception ends the row silently, and
	''' the function returns Nothing since it has no Return.
	''' </summary>
	Public Shared Function FillCellData(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer) As Object
		Try
               Dim strfield As String
			With cell
				For i As Integer = 1 To ColCount
                       If strFiled(i).Length > 2 Then
                           ' Checked before the generic case, since these keys name no DtRow
                           ' column.
                           If strFiled(i) = "[DECODEANDNUM]" Or (strFiled(i) = "[DECODE]") Then
                               Dim str As String
                               str = getDeCodeNum(item, DtRow, strFiled(i))
                               .SetCellString(i, curRow, CType(curSheet, Short), str)
                           Else
                               strfield = strFiled(i).Substring(1, strFiled(i).Length - 2)
                               If DtRow(strfield) Is DBNull.Value = False Then
                                   If CType(IsNumeric(DtRow(strfield)) And (intNumDigital(i) > 0), Boolean) Then
                                       If DtRow(strfield) > 0 Then
                                           Dim tmp As Decimal
                                           tmp = CType(DtRow(strfield), Decimal)
                                           Dim strzero As String = New String("0"c, intNumDigital(i))
                                           ' Rounded as in WriteWorkSheet, then passed to the cell
                                           ' as Double.
                                           tmp = CType(Format(tmp, "#." & strzero), Decimal)
                                           .SetCellDouble(i, curRow, CType(curSheet, Short), CType(tmp, Double))
                                       End If
                                   Else
                                       Dim str As String
                                       str = CType(DtRow(strfield), String)
                                       .SetCellString(i, curRow, CType(curSheet, Short), str)
                                   End If
                               End If
                           End If
                       End If
				Next i
			End With
		Catch ex As Exception
		End Try
       End Function

	''' <summary>
	''' Builds a comma-separated list of ration codes linked to dtRow's priceId through
	''' ProjPriceAndRation; "[DECODEANDNUM]" adds each amount after a "*". The key is matched
	''' without regard to case; any other key returns Nothing, and any exception, including one from
	''' a row without a priceId column, returns an empty string.
	''' </summary>
	Public Shared Function getDeCodeNum(ByVal item As ZalbeRex.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
		Try
               Dim str As String = Nothing
               Dim str1 As String
               If strKey.ToUpper = "[DECODE]" Then
                   Dim sqlstr As String
                   ' The price id is passed as a parameter, not concatenated into the SQL text.
                   sqlstr = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=@priceId"
                   Dim dt As DataTable
                   dt = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlstr, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                   Dim dtr As DataRow
                   For Each dtr In dt.Rows
                       str1 = CType(Trim(dtr(0)), String)
                       ' Codes longer than two characters lose a leading non-digit, and a second
                       ' one if the next character is also not a digit, so "AB12" becomes "12" and
                       ' "A123" becomes "123"; codes of two characters or fewer stay as read.
                       If (str1.Length > 2) AndAlso (CType(Left(str1, 1), String) = "0") = False And (CType(Left(str1, 1), String) = "1") = False And (CType(Left(str1, 1), String) = "2") = False And (CType(Left(str1, 1), String) = "3") = False And (CType(Left(str1, 1), String) = "4") = False And (CType(Left(str1, 1), String) = "5") = False And (CType(Left(str1, 1), String) = "6") = False And (CType(Left(str1, 1), String) = "7") = False And CType(Left(str1, 1), String) <> "8" And CType(Left(str1, 1), String) <> "9" Then
                           str1 = Right(str1, str1.Length - 1)
                           If CType(Left(str1, 1), String) = "0" = False And CType(Left(str1, 1), String) = "1" = False And CType(Left(str1, 1), String) = "2" = False And CType(Left(str1, 1), String) = "3" = False And CType(Left(str1, 1), String) = "4" = False And CType(Left(str1, 1), String) = "5" = False And CType(Left(str1, 1), String) = "6" = False And CType(Left(str1, 1), String) = "7" = False And CType(Left(str1, 1), String) = "8" = False And CType(Left(str1, 1), String) = "9" = False Then
                               str1 = Right(str1, str1.Length - 1)
                           End If
                       End If
                       ' Each code is prefixed by a comma, and the first comma is cut off after
                       ' the loop.
                       str = str & "," & str1
                   Next
                   ' With no matching rows str is still Nothing, so this Length check throws and
                   ' the Catch returns an empty string.
                   If str.Length > 0 Then
                       str = Right(str, str.Length - 1)
                   End If
               ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                   Dim sqlstr As String
                   sqlstr = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=@priceId"
                   Dim dt As DataTable
                   dt = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlstr, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                   Dim dtr As DataRow
                   For Each dtr In dt.Rows
                       str1 = CType(Trim(dtr(0)), String)
                       If (str1.Length > 2) AndAlso (CType(Left(str1, 1), String) = "0") = False And (CType(Left(str1, 1), String) = "1") = False And (CType(Left(str1, 1), String) = "2") = False And (CType(Left(str1, 1), String) = "3") = False And (CType(Left(str1, 1), String) = "4") = False And (CType(Left(str1, 1), String) = "5") = False And (CType(Left(str1, 1), String) = "6") = False And (CType(Left(str1, 1), String) = "7") = False And CType(Left(str1, 1), String) <> "8" And CType(Left(str1, 1), String) <> "9" Then
                           str1 = Right(str1, str1.Length - 1)
                           If CType(Left(str1, 1), String) = "0" = False And CType(Left(str1, 1), String) = "1" = False And CType(Left(str1, 1), String) = "2" = False And CType(Left(str1, 1), String) = "3" = False And CType(Left(str1, 1), String) = "4" = False And CType(Left(str1, 1), String) = "5" = False And CType(Left(str1, 1), String) = "6" = False And CType(Left(str1, 1), String) = "7" = False And CType(Left(str1, 1), String) = "8" = False And CType(Left(str1, 1), String) = "9" = False Then
                               str1 = Right(str1, str1.Length - 1)
                           End If
                       End If
                       ' Val reads the leading number of the amount and gives 0 for an empty or
                       ' non-numeric one, e.g. code "A123" with amount 2.5 adds "123*2.5".
                       str = str & "," & str1 & "*" & CType(Val(Trim(CType(dtr(1) & "", String))), String)
                   Next

                   If str.Length > 0 Then
                       str = Right(str, str.Length - 1)
                   End If
               End If


               Return str

           Catch ex As Exception
               Return ""
           End Try
       End Function

       Public Overrides ReadOnly Property NeedSetFormat() As Boolean
           Get
               ' True, unlike ReportMainFoundation, whose table takes no option.
               Return True
           End Get
       End Property
       ''' <summary>
       ''' Shows frmFbGS preloaded with the saved NotShowEndCode, or with NotPrintSonCode off when
       ''' nothing is saved, then builds a new frm_FBGS from the dialog's value. It saves and
       ''' returns True when no option existed or the new one differs by Equals, and returns False
       ''' when nothing changed. WriteWorkSheet relies on it to create the option on first use.
       ''' </summary>
       Public Overrides Function SetReportFormat() As Boolean
           Dim o As Object
           o = LoadOption()
           Dim dlg As New frmFbGS
           If o Is Nothing Then
               dlg.NotPrintSonCode = False
           Else
               With CType(o, option_report.frm_FBGS)
                   dlg.loadSet(.NotShowEndCode)
               End With
           End If
           dlg.ShowDialog()
           Dim optNew As New option_report.frm_FBGS
           optNew.NotShowEndCode = dlg.NotPrintSonCode
           ' Disposed only after its value has been copied into optNew.
           dlg.Dispose()
           Dim oNew As Object
           oNew = optNew
           ' OrElse keeps Equals from being called on Nothing.
           If o Is Nothing OrElse (o.Equals(oNew) = False) Then
               SaveOption(oNew)
               Return True
           Else
               Return False
           End If

       End Function
End Class
   ''' <summary>
   ''' Writes the main-structure table from the rows of PR_Report_ForMainFoundation in one pass,
   ''' with no sort grouping and no saved option read before filling.
   ''' </summary>
   Public Class ReportMainFoundation
       Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

       Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
           MyBase.New(theModule)

       End Sub
       Protected Overrides ReadOnly Property ReportName() As String
           Get
               Return "1.02、枢纽建筑物概算表"
           End Get
       End Property

       Public Overrides ReadOnly Property ReportSortName() As String
           Get
               Return "1、概算表"
           End Get
       End Property

       Protected Overrides ReadOnly Property TempletFileName() As String
           Get
               Return "概算表_枢纽建筑物概算表.cll"
           End Get
       End Property

       Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

           Try
               Me._module.LockConnection()
               Dim intRationSort As Integer
               ' Only the first ITEMSETUP row is read; a RATIONSORT of 100 turns on the flag
               ' passed to ReportSetGysOrGs below. An empty table throws here and lands in the
               ' outer Catch.
               intRationSort = CType(VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, "SELECT RATIONSORT FROM ITEMSETUP").Tables(0).Rows(0)("rationsort"), Integer)

               Dim dt As DataTable
               ' Called as a stored procedure with no parameters; every row it returns is written.
               dt = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.StoredProcedure, "PR_Report_ForMainFoundation").Tables(0)
               Dim frmpb As New frmReportPB
               frmpb.Show()
               ' Shown and closed at once, so the form gives no progress during the fill.
               frmpb.Close()

               Try
                   With cell
                       .ReDraw()
                       .Refresh()
                       Dim PrintBottomTitle As Integer
                       Dim PrintBottomTitleLine As Integer
                       .PrintGetBottomTitle(PrintBottomTitle, PrintBottomTitleLine)

                       Dim j As Short
                       Dim curcol As Integer
                       Dim curLine As Integer
                       Dim EndCol As Integer
                       Dim EndRow As Integer
                       Dim strFiled() As String
                       Dim intNumDigital() As Integer

                       j = CType((beginSheetIndex), Short)

                       ReportCommon.ReportGetTableProperty(cell, j, EndCol, EndRow, curcol, curLine, strFiled, intNumDigital, False)
                       Dim curRow As Integer
                       curRow = curLine
                       Dim k As Integer 'sortid
					k = 1
                       curLine = 0

                       ReportCommon.ReportGetTableProperty(cell, j, EndCol, EndRow, curcol, curLine, strFiled, intNumDigital, True)
                       ' Header and footer are filled once, before any insert, whereas the fixture
                       ' report fills them per sort row.
                       ReportCommon.ReportFillHeadBotton(Me._module, cell, j, Nothing, 1, curLine, curLine + EndRow, EndCol)

                       ReportCommon.ReportSetGysOrGs(Me._module, cell, j, curcol, curLine, intRationSort = 100)
                       ' Same growth rule as the fixture report: quotient in r, remainder in q,
                       ' e.g. EndRow 15 and 31 rows give r 2, q 1 and 30 inserted rows.
                       If dt.Rows.Count > EndRow Then
                           Try
                               Dim q As Integer
                               Dim r As Integer
                               Dim ss As Integer
                               r = Math.DivRem(dt.Rows.Count, EndRow, q)
                               If q = 0 Then
                                   ss = (dt.Rows.Count - EndRow)
                               Else
                                   ss = (EndRow * r)
                               End If
                               .InsertRow(curLine + 1, ss, CType((j), Short))
                           Catch ex As Exception
                               MessageBox.Show(ex.StackTrace)
                           End Try
                       End If

                       .ClearArea(1, curLine, curcol, EndCol, CType((j), Short), 1)
                       Dim dtR As DataRow
                       Dim intSno As Integer '序号
                       For Each dtR In dt.Rows
                           Dim jj As Integer
                           For jj = 1 To .GetCols(CType((j), Short)) - 1
                               ' Serial number computed from curRow and curLine as in the fixture
                               ' report.
                               If (strFiled(1) & "" = "[1]" And jj = 1) Then '序号
                                   .SetCellString(1, curRow, CType((j), Short), CType((curRow - curLine + 1), String))
                               ElseIf Len(strFiled(jj)) > 2 Then
                                   Dim strField As String
                                   strField = strFiled(jj).Substring(1, strFiled(jj).Length - 2)
                                   If dtR(strField) Is DBNull.Value = False Then
                                       ' Same numeric rule as the fixture report; text values here
                                       ' are written as read, with no code blanking.
                                       If CType(IsNumeric(dtR(strField)) And (intNumDigital(jj) > 0), Boolean) Then
                                           If dtR(strField) > 0 Then
                                               Dim tmp As Decimal
                                               tmp = CType(dtR(strField), Decimal)
                                               Dim strzero As String = New String("0"c, intNumDigital(jj))
                                               tmp = CType(Format(tmp, "#." + strzero), Decimal)
                                               .SetCellDouble(jj, curRow, CType((j), Short), tmp)
                                           End If
                                       Else
                                           Dim strTemp As String
                                           strTemp = CType(dtR(strField), String)
                                           .SetCellString(jj, curRow, CType((j), Short), strTemp)
                                       End If


                                   End If
                               End If
                           Next jj
                           curRow = curRow + 1
                           intSno = intSno + 1

                       Next dtR
                   End With
                   ' Returning from inside the Try still runs the outer Finally, so the connection
                   ' is unlocked.
                   Return True

               Catch ex As Exception
                   ' A fixed message is shown here instead of the exception text, which only the
                   ' outer Catch displays.
                   MessageBox.Show("总概算表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                   Return False
               Finally

               End Try

           Catch ex As Exception
               MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
               Return False
           Finally
               Me._module.UnLockConnection()
           End Try
       End Function


       Public Overrides ReadOnly Property NeedSetFormat() As Boolean
           Get
               Return False
           End Get
       End Property
       ''' <summary>
       ''' Shows frmTableLevelSelect preloaded with the saved IsPrintPercentChangne and Level, or
       ''' with blnPrintSon off and Level 0 when nothing is saved. It saves a new frm_Table_Pars and
       ''' returns True only when none existed or Equals reports a change.
       ''' </summary>
       Public Overrides Function SetReportFormat() As Boolean
           Dim o As Object = Me.LoadOption
           Dim dlg As New frmTableLevelSelect

           If o Is Nothing Then
               dlg.blnPrintSon = False
               dlg.Level = 0
           Else
               With CType(o, option_report.frm_Table_Pars)
                   dlg.loadSet(.IsPrintPercentChangne, .Level)
               End With
           End If
           dlg.ShowDialog()

           Dim optNew As New option_report.frm_Table_Pars
           optNew.IsPrintPercentChangne = dlg.blnPrintSon
           optNew.Level = dlg.Level
           Dim oNew As Object
           oNew = optNew
           If o Is Nothing OrElse (o.Equals(oNew) = False) Then
               Me.SaveOption(oNew)
               Return True
           Else
               Return False
           End If

       End Function
End Class

' Builds one cost-estimate report sheet in a Cell control from project data held in SQL Server.
' WriteWorkSheet reads the saved report option, creating it through SetReportFormat's dialog if
' none exists, and runs a stored procedure for sort 3. It then fixes the currency unit in the
' template header, inserts enough rows and writes each result row into the grid. Column contents
' come from bracketed field names in the template, and getDeCodeNum expands the two code keys into
' lists of ration codes. getsummaterial is a separate query that totals materials through a
' session temp table.
Imports ZalbeRex
Imports ZalbeRex.DataAccess.PrjReport
Imports AxCELL50Lib
Imports VbLibrary

''' <summary>
''' Each instance is bound to one PrjModule, whose connection every query here uses.
''' </summary>
Public Class ReportProjTableMMFixture
    Inherits DataAccess.PrjReport.ReportClass.ReportBase

    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub

    ''' <summary>
    ''' Report title shown for this report.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.5、金属结构设备及装工程概算表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    ''' <summary>
    ''' Template file that the report base class opens into the Cell control before WriteWorkSheet
    ''' fills it.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_金属结构设备及装工程概算表.cll"
        End Get
    End Property
    ''' <summary>
    ''' Returns True once every row has been written; an error in the outer block shows a message
    ''' and falls through to the default False, and the connection lock is released in every case.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim pb As frmReportPB = Nothing
        Try
            ' Locked for the whole fill so that the several queries below run on the module's
            ' connection without interleaving; the Finally block is the only unlock.
            Me._module.LockConnection()
            Dim option_Rpt As option_report.frm_FBGS
            Dim theObj As Object
            theObj = MyBase.LoadOption()

            ' With no saved option, the format dialog is shown first so that there is always an
            ' option to read.
            If theObj Is Nothing Then
                SetReportFormat()
                theObj = MyBase.LoadOption()
            End If
            option_Rpt = CType(theObj, option_report.frm_FBGS)
            ' A nonzero NotShowEndCode selects the procedure's second argument 0, otherwise 1.
            Dim beginRC As Int32 = CInt(option_Rpt.NotShowEndCode)
            pb = New frmReportPB
            pb.Show()

            ' Sort rows drive the outer fill loop; with the filter on sortid 3 the loop runs once
            ' per matching row.
            Dim strsqlsub As String = "SELECT sortID, sortcode,sortname ,SortTotal,SortFixtureTotal  FROM ProjTableSort where sortid=3"
            Dim DtableSubItems As DataTable = DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strsqlsub).Tables(0)
            Dim strsql As String
            strsql = "exec PR_Report_ProjTableFixture 3,1"
            If beginRC <> 0 Then
                strsql = "exec PR_Report_ProjTableFixture 3,0"
            End If
            Dim dtable As DataTable = DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strsql).Tables(0)
            Dim blnRet As Boolean
            Try
                With cell
                    .ReDraw()
                    cell.Refresh()

                    Dim beginRow As Int32, endRow As Int32
                    Dim CurSheet As Int16
                    Dim TopTitleRows As Int32, BottomTitleRows As Int32
                    .PrintGetBottomTitle(beginRow, endRow)

                    CurSheet = beginSheetIndex
                    Dim intDataOffsetRow As Int32
                    Dim strTitle() As String
                    Dim arr_Numdigital() As Integer, CurRow As Int32
                    ' First pass with False reads the template layout, including strTitle
                    ' (bracketed field names per column) and arr_Numdigital (decimal places per
                    ' column).
                    ReportCommon.ReportGetTableProperty(cell, CurSheet, TopTitleRows, BottomTitleRows, CurRow, intDataOffsetRow, strTitle, arr_Numdigital, False)
                    Dim tmp As String = ""
                    For i As Integer = 1 To .GetCols(CurSheet) - 1
                        For j As Integer = intDataOffsetRow - 2 To intDataOffsetRow
                            tmp = .GetCellString(i, j, CurSheet)

                            ' The three header rows that end at the data offset row are searched.
                            If tmp.IndexOf("RMB") >= 0 Then
                                ' A calculation unit of 1, within a small tolerance for
                                ' floating-point error, means amounts are in yuan; any other unit
                                ' gets the ten-thousand-yuan label.
                                If Math.Abs(Me._module.m_PrjProperty.CalcluteUnit - 1) < 0.00001 Then
                                    'RMB元 
                                    tmp = tmp.Replace("RMB", "元")
                                Else
                                    'RMB万元 
                                    tmp = tmp.Replace("RMB", "万元")

                                End If
                                .SetCellString(i, j, CurSheet, tmp)
                            End If
                        Next
                    Next

                    ' The first data row is kept before the offset is reset, because the second
                    ' property pass reuses intDataOffsetRow as an output.
                    Dim DataStartRow As Int32 = intDataOffsetRow
                    intDataOffsetRow = 0

                    ReportCommon.ReportGetTableProperty(cell, CurSheet, TopTitleRows, BottomTitleRows, CurRow, intDataOffsetRow, strTitle, arr_Numdigital, True)
                    ReportCommon.ReportSetGysOrGs(Me._module, cell, CurSheet, CurRow, intDataOffsetRow)

                    ' The progress bar is sized to the sort rows; PBAdd returning True ends the
                    ' loop early, leaving rows already written in place.
                    pb.setPB(DtableSubItems.Rows.Count, 0)
                    For Each rowSub As DataRow In DtableSubItems.Rows
                        If pb.PBAdd(1) Then Exit For
                        Dim Codeid As Integer
                        Codeid = CInt(rowSub("Sortid"))
                        ReportCommon.ReportFillHeadBotton(Me._module, cell, CurSheet, Nothing, 1, intDataOffsetRow, intDataOffsetRow + BottomTitleRows, TopTitleRows)

                        ' Rows are inserted only when the results overflow the template's
                        ' BottomTitleRows block. For 25 rows and a block of 10, DivRem gives 2
                        ' remainder 5, so 20 rows are inserted; for 20 rows the remainder is 0 and
                        ' 20 - 10 = 10 rows are inserted.
                        If dtable.Rows.Count > BottomTitleRows Then
                            Try
                                Dim leaveRow, shareRow, copyRow As Integer
                                copyRow = 0
                                shareRow = 0
                                leaveRow = 0

                                shareRow = Math.DivRem(dtable.Rows.Count, BottomTitleRows, leaveRow)
                                If leaveRow = 0 Then
                                    copyRow = dtable.Rows.Count - BottomTitleRows
                                Else
                                    copyRow = BottomTitleRows * (shareRow)
                                End If
                                cell.InsertRow(intDataOffsetRow + 1, copyRow, CurSheet)

                            Catch ex As Exception
                                ' An insert failure only shows its stack trace, and filling goes
                                ' on with the rows that exist.
                                MessageBox.Show(ex.StackTrace)
                            End Try

                        End If
                        cell.ClearArea(1, intDataOffsetRow, CurRow, TopTitleRows, CurSheet, 1)

                        ''根据分部查找定额信息
                        dtable.DefaultView.RowFilter = "sortID =" & Codeid
                        For i As Integer = 0 To dtable.DefaultView.Count - 1
                            Dim dtRow As DataRow

                            dtRow = dtable.DefaultView(i).Row
                            For j As Integer = 1 To cell.GetCols(CurSheet) - 1
                                ' A "[1]" title in the first column asks for a running serial
                                ' number computed from the current row and the data offset.
                                If CStr(strTitle(1) & "") = "[1]" And j = 1 Then
                                    cell.SetCellString(1, DataStartRow, CurSheet, DataStartRow - intDataOffsetRow + 1)
                                ElseIf strTitle(j) = "[DECODEANDNUM]" Or strTitle(j) = "[DECODE]" Then
                                    Dim strValue As String
                                    strValue = getDeCodeNum(Me._module, dtRow, strTitle(j))
                                    cell.SetCellString(j, DataStartRow, CurSheet, strValue)
                                ElseIf Len(strTitle(j)) > 2 Then
                                    Dim key As String
                                    key = strTitle(j).Substring(1, strTitle(j).Length - 2)
                                    If dtRow(key) IsNot DBNull.Value Then
                                        ' Numeric fields with a digit count are written as numbers
                                        ' only when positive, so zero and negative values leave
                                        ' the cell blank.
                                        If IsNumeric(dtRow(key)) And arr_Numdigital(j) > 0 Then
                                            If dtRow(key) > 0 Then
                                                Dim dblValue As Decimal
                                                Dim strFormart As String
                                                dblValue = CDec(dtRow(key))
                                                strFormart = New String("0"c, arr_Numdigital(j))
                                                ' Rounds to the column's digits through a format
                                                ' string: with 2 digits, 3.456 becomes "3.46", which
                                                ' converts back to Decimal 3.46.
                                                dblValue = Format(dblValue, "#." & strFormart)
                                                cell.SetCellDouble(j, DataStartRow, CurSheet, dblValue)
                                            End If
                                        Else
                                            Dim strValue As String
                                            strValue = dtRow(key)
                                            strValue = CStr(dtRow(key))
                                            ' A code value that sorts between "a" and "z" by
                                            ' string comparison is written as blank.
                                            If key.ToLower.Equals("code") And strValue >= "a" And strValue <= "z" Then
                                                strValue = ""
                                            End If
                                            cell.SetCellString(j, DataStartRow, CurSheet, strValue)
                                        End If
                                    End If
                                End If
                            Next
                            ' Rows of every sort are written one after another from the first data
                            ' row.
                            DataStartRow = DataStartRow + 1
                        Next
                    Next
                End With
                blnRet = True
            Catch ex As Exception
                ' A failure while filling returns False, and the progress form is closed before the
                ' message.
                blnRet = False
                ' The progress form is closed here and again after the Try, so both the success
                ' and failure paths leave it closed.
                pb.Close()
                MessageBox.Show(ex.Message)
            End Try
            pb.Close()
            pb = Nothing
            Return blnRet
        Catch ex As Exception
            If pb IsNot Nothing Then pb.Close()
            MessageBox.Show(ex.Message)
        Finally
            Me._module.UnLockConnection()

        End Try
    End Function
    ''' <summary>
    ''' Returns material totals for sort 3, or Nothing when there are no priced rows or any step
    ''' fails.
    ''' </summary>
    Public Function getsummaterial() As DataTable
        Try
            Dim strSqlCreate As String
            Dim dtableResult As DataTable
            Dim DtableMaterial As DataTable
            Dim strsqlSum As String
            Dim strsqlSelect As String
            Dim dtableSQLHaveCurMaterial As DataTable
            Dim strSqlPriceMaterial As String
            strsqlSelect = "SELECT treeid FROM dbo.ProjTable WHERE sortid=3 AND priceid<>-1"
            DtableMaterial = DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strsqlSelect).Tables(0)
            If DtableMaterial.Rows.Count <= 0 Then
                Return Nothing
            End If

            ' A session temp table is visible only to the connection that created it, so create,
            ' inserts, query and drop all go through the same module connection.
            strSqlCreate = "CREATE TABLE #CreatTableMygodddTTT (gljcode varchar(20),unit varchar(20),price decimal(18,2),amount decimal(18,2),name varchar(50))"

            DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strSqlCreate)
            Dim k As Integer
            Dim i As Integer
            For k = 0 To DtableMaterial.Rows.Count - 1
                ' Runs the per-tree summary procedure once per tree id; columns 0 to 4 are read as
                ' code, unit, price, amount and name.
                dtableSQLHaveCurMaterial = DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, "exec PR_Report_TableSumGLj " & DtableMaterial.Rows(k)(0)).Tables(0)
                For i = 0 To dtableSQLHaveCurMaterial.Rows.Count - 1
                    ' Keeps only codes starting with "C" but not "CHNT", and skips rows whose unit
                    ' is "%" or "元".
                    If CStr(dtableSQLHaveCurMaterial.Rows(i)(0)).Trim.StartsWith("C") And Not CStr(dtableSQLHaveCurMaterial.Rows(i)(0)).Trim.StartsWith("CHNT") Then
                        If CStr(dtableSQLHaveCurMaterial.Rows(i)(1)).Trim.Equals("%") Or CStr(dtableSQLHaveCurMaterial.Rows(i)(1)).Trim.Equals("元") Then
                            Continue For
                        End If
                        strSqlPriceMaterial = "insert into #CreatTableMygodddTTT (gljcode,unit,price,amount,name)values('{0}','{1}',{2},{3},'{4}')"
                        ' Text values have single quotes doubled so they stay inside the SQL
                        ' literals; price and amount are inserted as written.
                        strSqlPriceMaterial = String.Format(strSqlPriceMaterial, CStr(dtableSQLHaveCurMaterial.Rows(i)(0)).Replace("'", "''"), CStr(dtableSQLHaveCurMaterial.Rows(i)(1)).Replace("'", "''"), dtableSQLHaveCurMaterial.Rows(i)(2), dtableSQLHaveCurMaterial.Rows(i)(3), CStr(dtableSQLHaveCurMaterial.Rows(i)(4) & "").Replace("'", "''"))
                        DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strSqlPriceMaterial)
                    End If
                Next
            Next
            ' Amounts are summed per code and name and joined to PriceMaterial rows with positive
            ' price and limitprice, pricing each code at limitprice - price. A code with price 8
            ' and limitprice 10 and summed amount 3 gives price 2 and total 6.
            strsqlSum = "SELECT a.gljcode ,a.name,sum(a.amount) as amount,b.price,b.unit,b.price*sum(a.amount) as total from #CreatTableMygodddTTT a,(select gljcode,unit,limitprice- price as price  from dbo.PriceMaterial where price>0 and limitprice>0) b  where a.gljcode =b.gljcode group by a.gljcode,a.name,b.price,b.unit"

            dtableResult = DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strsqlSum).Tables(0)
            Return dtableResult
        Catch ex As Exception
            Return Nothing
        Finally
            Try
                ' The drop runs whether or not the query succeeded, and any failure to drop is
                ' ignored.
                DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, "drop table #CreatTableMygodddTTT")
            Catch ex As Exception

            End Try
        End Try
    End Function
    ''' <summary>
    ''' Writes one data row into columns 1 to ColCount using the same title rules as WriteWorkSheet,
    ''' without the serial number or code blanking; errors are ignored and the declared return type
    ''' is Object, with no value ever set.
    ''' </summary>
    Shared Function FillCellData(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)
        Try
            With cell
                Dim j As Integer
                Dim key As String
                For j = 1 To ColCount
                    ' Titles of two characters or fewer leave the column untouched.
                    If strFiled(j).Length > 2 Then
                        If strFiled(j) = "[DECODEANDNUM]" Or strFiled(j) = "[DECODE]" Then
                            Dim strValue As String
                            strValue = getDeCodeNum(item, DtRow, strFiled(j))
                            .SetCellString(j, curRow, curSheet, strValue)
                        Else
                            key = strFiled(j).Substring(1, strFiled(j).Length - 2)
                            If DtRow(key) IsNot DBNull.Value Then
                                If IsNumeric(DtRow(key)) And intNumDigital(j) > 0 Then
                                    ' Only positive numbers are written, rounded to the column's
                                    ' digit count.
                                    If DtRow(key) > 0 Then
                                        Dim dblValue As Decimal
                                        Dim strFormart As String
                                        dblValue = DtRow(key)
                                        strFormart = New String("0"c, intNumDigital(j))
                                        dblValue = Format(dblValue, "#." & strFormart)
                                        .SetCellDouble(j, curRow, curSheet, dblValue)
                                    End If
                                Else
                                    Dim strValue As String
                                    strValue = CStr(DtRow(key))
                                    .SetCellString(j, curRow, curSheet, strValue)
                                End If
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Builds a comma list from the ration codes linked to the row's priceId: "[DECODE]" gives
    ''' codes only, "[DECODEANDNUM]" gives code*amount. Any other key returns Nothing, and with no
    ''' ration rows or on any error the result is an empty string.
    ''' </summary>
    Shared Function getDeCodeNum(ByVal item As ZalbeRex.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Try
            Dim strCodeNum As String
            Dim sTemp As String
            If strKey.ToUpper = "[DECODE]" Then
                Dim dtRation As DataTable
                Dim drRation As DataRow
                Dim strSelect As String
                strSelect = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                dtRation = DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSelect).Tables(0)
                For Each drRation In dtRation.Rows
                    sTemp = Trim(drRation(0))
                    ' Codes longer than two characters lose up to two leading non-digit
                    ' characters: "AB123" becomes "123", "A12" becomes "12", "ABC1" becomes "C1".
                    If sTemp.Length > 2 Then
                        If Left(sTemp, 1) <> "0" And Left(sTemp, 1) <> "1" And Left(sTemp, 1) <> "2" And Left(sTemp, 1) <> "3" And Left(sTemp, 1) <> "4" And Left(sTemp, 1) <> "5" And Left(sTemp, 1) <> "6" And Left(sTemp, 1) <> "7" And Left(sTemp, 1) <> "8" And Left(sTemp, 1) <> "9" Then
                            sTemp = Right(sTemp, sTemp.Length - 1)
                            If Left(sTemp, 1) <> "0" And Left(sTemp, 1) <> "1" And Left(sTemp, 1) <> "2" And Left(sTemp, 1) <> "3" And Left(sTemp, 1) <> "4" And Left(sTemp, 1) <> "5" And Left(sTemp, 1) <> "6" And Left(sTemp, 1) <> "7" And Left(sTemp, 1) <> "8" And Left(sTemp, 1) <> "9" Then
                                sTemp = Right(sTemp, sTemp.Length - 1)
                            End If
                        End If
                    End If
                    ' Each code is prefixed with a comma and the leading comma is removed after
                    ' the loop.
                    strCodeNum = strCodeNum & "," & sTemp
                Next
                ' Drops the single leading comma left by the loop.
                If strCodeNum.Length > 0 Then strCodeNum = Right(strCodeNum, strCodeNum.Length - 1)
            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                Dim dtRation As DataTable
                Dim drRation As DataRow
                Dim strSelect As String
                strSelect = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                dtRation = DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSelect).Tables(0)
                For Each drRation In dtRation.Rows
                    sTemp = Trim(drRation(0))
                    If sTemp.Length > 2 Then
                        If Left(sTemp, 1) <> "0" And Left(sTemp, 1) <> "1" And Left(sTemp, 1) <> "2" And Left(sTemp, 1) <> "3" And Left(sTemp, 1) <> "4" And Left(sTemp, 1) <> "5" And Left(sTemp, 1) <> "6" And Left(sTemp, 1) <> "7" And Left(sTemp, 1) <> "8" And Left(sTemp, 1) <> "9" Then
                            sTemp = Right(sTemp, sTemp.Length - 1)
                            If Left(sTemp, 1) <> "0" And Left(sTemp, 1) <> "1" And Left(sTemp, 1) <> "2" And Left(sTemp, 1) <> "3" And Left(sTemp, 1) <> "4" And Left(sTemp, 1) <> "5" And Left(sTemp, 1) <> "6" And Left(sTemp, 1) <> "7" And Left(sTemp, 1) <> "8" And Left(sTemp, 1) <> "9" Then
                                sTemp = Right(sTemp, sTemp.Length - 1)
                            End If
                        End If
                    End If
                    ' The amount goes through Val, so a blank amount becomes 0: code "12" with
                    ' amount 3.5 gives "12*3.5".
                    strCodeNum = strCodeNum & "," & sTemp & "*" & Val(Trim(drRation(1) & ""))
                Next
                If strCodeNum.Length > 0 Then strCodeNum = Right(strCodeNum, strCodeNum.Length - 1)
            End If
            Return strCodeNum
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' True makes the host offer the format dialog for this report.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Shows the option dialog and saves the result when no option existed or the new one is not
    ''' Equal to the saved one; returns True only when it saved.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim theObj As Object = MyBase.LoadOption()

        Dim frm As New frmFbGS
        Dim srp2 As Object
        With frm
            ' Without a saved option the dialog starts with NotPrintSonCode set to False;
            ' otherwise it is loaded from the saved NotShowEndCode.
            If theObj Is Nothing Then

                .NotPrintSonCode = False
            Else
                Dim srp As option_report.frm_FBGS

                srp = CType(theObj, option_report.frm_FBGS)

                .loadSet(srp.NotShowEndCode)
            End If
            .ShowDialog()

            Dim ret As New option_report.frm_FBGS
            ' The dialog's NotPrintSonCode becomes the option's NotShowEndCode, which
            ' WriteWorkSheet reads to pick the procedure argument.
            ret.NotShowEndCode = frm.NotPrintSonCode
            srp2 = ret
        End With
        frm.Dispose()

        If theObj Is Nothing OrElse theObj.Equals(srp2) = False Then
            MyBase.SaveOption(srp2)
            Return True
        Else

            Return False
        End If
    End Function

End Class

' Builds a multi-sheet comparison report in a Cell spreadsheet control, setting the current
' project database side by side with the comparison databases listed in the itemcompare table.
' WriteWorkSheet collects the databases and reads each one's project name. It then walks eight
' template sheets, widening each with one column block per database and writing the header labels.
' FillData then fills each sheet's rows from the DataTables that the stepGysItemCompare object
' returns. Data columns are bound through placeholder strings such as "[Total2]", whose numeric
' suffix is the database's index in gysDb; FillData resolves each placeholder to a DataTable
' column of the same name.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports ZalbeRex
Public Class ReportProjItemCompare
	Inherits ReportBase

	Public Sub New(ByVal theModule As PrjModule)
		MyBase.New(theModule)
	End Sub


	''' <summary>
	''' Title of the report, "2.9 scheme comparison report", filed under the "budget appendix
	''' tables" group named by ReportSortName.
	''' </summary>
	Protected Overrides ReadOnly Property ReportName() As String
		Get
			Return "2.9、方案比选报表"
		End Get
	End Property

	Public Overrides ReadOnly Property ReportSortName() As String
		Get
			Return "2、概算附表"
		End Get
	End Property

	''' <summary>
	''' Cell template file that supplies the eight sheets, their header rows and the field
	''' placeholders that WriteWorkSheet reads and extends.
	''' </summary>
	Protected Overrides ReadOnly Property TempletFileName() As String
		Get
            Return "概算附表_方案比选报表(水利).cll"
		End Get
	End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        ' Each row names one comparison database; the column is read by position as dt.Rows(i)(0).
        Dim strSQLdb As String = "Select databasename from itemcompare  "

        Dim dt As DataTable = _module.ExecuteDataset(CommandType.Text, strSQLdb).Tables(0)
        Dim i As Integer
        ' Iterates backwards so that removing a row never shifts the index of a row still to be
        ' checked.
        For i = dt.Rows.Count - 1 To 0 Step -1
            ' Counts the user tables (XTYPE='U') in that database over the foundation connection,
            ' not the module's connection. A database with one table or none is dropped from the
            ' comparison.
            If CInt(VbLibrary.DataLayer.SqlHelper.ExecuteScalar(VbLibrary.DataLayer.FoundationConnstr.ConnStr, CommandType.Text, String.Format("SELECT COUNT(*) FROM {0}..SYSOBJECTS WHERE XTYPE='U'", QuoteDbName(dt.Rows(i)(0))))) <= 1 Then
                dt.Rows.Remove(dt.Rows(i))
            End If
        Next

        ' Declaring gysDb with upper bound Rows.Count gives Count+1 slots. Slot 0 is the module's
        ' own database and slots 1..Count are the comparison databases, so a field suffix w always
        ' refers to gysDb(w).
        Dim gysDb(dt.Rows.Count) As String
        gysDb(0) = _module.Connection.Database
        Dim t As Integer
        For t = 0 To dt.Rows.Count - 1
            gysDb(t + 1) = CType(dt.Rows(t)(0), String)
        Next

        Dim step1 As New Dialog.stepGysItemCompare(gysDb, _module)
        Dim pp As New frmReportPB

        ' Holds one project name per gysDb entry, in the same order. If the query returns Nothing,
        ' concatenating with "" turns it into an empty name.
        Dim strGysName(gysDb.Length - 1) As String
        Dim j As Integer
        For j = 0 To strGysName.Length - 1
            strGysName(j) = CType(_module.ExecuteScalar(CommandType.Text, String.Format("SELECT ITEMName FROM {0}..Itemsetup", QuoteDbName(gysDb(j)))) & "", String)
        Next

        pp.Show()
        ' Eight progress steps, one for each sheet index 0 to 7 handled below.
        pp.setPB(8, 0)
        Try

            With cell
                Dim sheet As Int16 = CType(beginSheetIndex, Int16)
                Dim i1 As Integer
                For i1 = 0 To 7
                    ' When PBAdd returns True, control leaves the Try before the result is
                    ' assigned, so the function returns its default of False. The form is then
                    ' closed by the check after End Try.
                    If pp.PBAdd(1) Then Exit Try
                    Dim titleTop As Int16, titleBottom As Int16
                    .PrintGetBottomTitle(titleTop, titleBottom)
                    Dim beginCol As Integer = 1
                    .SetCurSheet(i1)
                    Dim rowBegin As Integer, intRowEnd As Integer, intColEnd As Integer, intcolbegin As Integer, strField() As String, intNumDigital() As Integer
                    If i1 = 0 Then
                        ' Reads the sheet's layout and its field and decimal-digit arrays from the
                        ' template. intcolbegin is used as the first data row: column labels go on
                        ' row intcolbegin-1 and database names on row intcolbegin-2.
                        ReportCommon.ReportGetTableProperty(cell, i1, rowBegin, intRowEnd, intColEnd, intcolbegin, strField, intNumDigital, True)
                        Dim intColLast As Integer = intcolbegin
                        ' Sheet 0 gets one Total column per database, headed by that database's
                        ' name, starting at column 3.
                        .InsertCol(4, strGysName.Length - 2, i1)
                        Dim intCount As Integer = strField.Length - 2
                        ' With N databases, the new upper bound is intCount+N. Slots
                        ' intCount..intCount+N-1 receive fields, and the final slot stays Nothing,
                        ' which FillData skips because it is too short.
                        ReDim Preserve strField(intCount + strGysName.Length)
                        ReDim Preserve intNumDigital(intCount + strGysName.Length)
                        strField(intCount) = "[Total]"
                        .SetCellString(3, intcolbegin - 1, i1, strGysName(0))
                        Dim w As Integer
                        For w = 1 To strGysName.Length - 1
                            .SetCellString(3 + w, intcolbegin - 1, i1, strGysName(w))
                            strField(intCount + w) = "[Total" & w.ToString & "]"
                            ' Every added column reuses the decimal places of the first database's
                            ' column.
                            intNumDigital(intCount + w) = intNumDigital(intCount)
                        Next
                        Dim dt0 As DataTable = step1.DtAllGys
                        FillData(cell, strField, intcolbegin, dt0, intRowEnd, i1, intColLast, intNumDigital)
                    ElseIf i1 = 1 Then
                        ReportCommon.ReportGetTableProperty(cell, i1, rowBegin, intRowEnd, intColEnd, intcolbegin, strField, intNumDigital, True)
                        Dim intColLast As Integer = intcolbegin
                        ' Sheet 1 uses a three-column block per database: construction cost,
                        ' equipment purchase cost and total. With N=3, six columns are inserted
                        ' and the name headers land at columns 3, 6 and 9.
                        .InsertCol(4, 3 * (strGysName.Length - 1), i1)
                        Dim intCount As Integer = strField.Length - 3
                        ReDim Preserve strField(intCount + strGysName.Length * 3)
                        ReDim Preserve intNumDigital(intCount + strGysName.Length * 3)
                        strField(intCount) = "[Total]"
                        strField(intCount + 1) = "[FixtureTotal]"
                        strField(intCount + 2) = "[AllFee]"
                        .SetCellString(3, intcolbegin - 2, i1, strGysName(0))
                        .SetCellString(3, intcolbegin - 1, i1, "建筑工程费")
                        .SetCellString(4, intcolbegin - 1, i1, "设备购置费")
                        .SetCellString(5, intcolbegin - 1, i1, "合计")
                        ' Merges the database name across its three sub-columns so that it spans
                        ' the block.
                        .MergeCells(3, intcolbegin - 2, 5, intcolbegin - 2)
                        Dim w As Integer
                        For w = 1 To strGysName.Length - 1
                            .SetCellString(3 + w * 3, intcolbegin - 2, i1, strGysName(w))
                            strField(intCount + 3 * w) = "[Total" & w.ToString & "]"
                            strField(intCount + 3 * w + 1) = "[FixtureTotal" & w.ToString & "]"
                            strField(intCount + 3 * w + 2) = "[AllFee" & w.ToString & "]"
                            intNumDigital(intCount + 3 * w) = intNumDigital(intCount)
                            intNumDigital(intCount + 3 * w + 1) = intNumDigital(intCount)
                            intNumDigital(intCount + 3 * w + 2) = intNumDigital(intCount)
                            .SetCellString(3 + 3 * w, intcolbegin - 1, i1, "建筑工程费")
                            .SetCellString(3 + 3 * w + 1, intcolbegin - 1, i1, "设备购置费")
                            .SetCellString(3 + 3 * w + 2, intcolbegin - 1, i1, "合计")
                            .MergeCells(3 + 3 * w, intcolbegin - 2, 3 + 3 * w + 2, intcolbegin - 2)
                        Next
                        Dim dt1 As DataTable = step1.DtGys
                        FillData(cell, strField, intcolbegin, dt1, intRowEnd, i1, intColLast, intNumDigital)
                    ElseIf i1 = 2 Or i1 = 3 Or i1 = 6 Or i1 = 7 Then
                        ReportCommon.ReportGetTableProperty(cell, i1, rowBegin, intRowEnd, intColEnd, intcolbegin, strField, intNumDigital, True)
                        Dim intColLast As Integer = intcolbegin
                        ' Sheets 2, 3, 6 and 7 use a block of quantity, unit price and total
                        ' starting at column 4. With N=2, the second database's block occupies
                        ' columns 7 to 9.
                        .InsertCol(5, 3 * (strGysName.Length - 1), i1)
                        Dim intCount As Integer = strField.Length - 3
                        ReDim Preserve strField(intCount + strGysName.Length * 3)
                        ReDim Preserve intNumDigital(intCount + strGysName.Length * 3)
                        strField(intCount) = "[Amount]"
                        strField(intCount + 1) = "[Price]"
                        strField(intCount + 2) = "[Total]"
                        .SetCellString(4, intcolbegin - 2, i1, strGysName(0))
                        .SetCellString(4, intcolbegin - 1, i1, "数量")
                        .SetCellString(5, intcolbegin - 1, i1, "单价")
                        .SetCellString(6, intcolbegin - 1, i1, "合计")
                        .MergeCells(4, intcolbegin - 2, 6, intcolbegin - 2)
                        Dim w As Integer
                        For w = 1 To strGysName.Length - 1
                            .SetCellString(4 + w * 3, intcolbegin - 2, i1, strGysName(w))
                            strField(intCount + 3 * w) = "[Amount" & w.ToString & "]"
                            strField(intCount + 3 * w + 1) = "[Price" & w.ToString & "]"
                            strField(intCount + 3 * w + 2) = "[Total" & w.ToString & "]"
                            intNumDigital(intCount + 3 * w) = intNumDigital(intCount)
                            intNumDigital(intCount + 3 * w + 1) = intNumDigital(intCount)
                            intNumDigital(intCount + 3 * w + 2) = intNumDigital(intCount)
                            .SetCellString(4 + 3 * w, intcolbegin - 1, i1, "数量")
                            .SetCellString(4 + 3 * w + 1, intcolbegin - 1, i1, "单价")
                            .SetCellString(4 + 3 * w + 2, intcolbegin - 1, i1, "合计")
                            .MergeCells(4 + 3 * w, intcolbegin - 2, 4 + 3 * w + 2, intcolbegin - 2)
                        Next

                        '建筑工程费
                        Dim intitemcode As Integer = 0
                        If i1 = 2 Then
                            intitemcode = 4
                        End If
                        '材料费
                        If i1 = 3 Then
                            intitemcode = 1
                        End If
                        '工程量清单
                        If i1 = 7 Then
                            intitemcode = 5
                        End If

                        Dim needSub As Boolean = False
                        If i1 = 7 Then
                            needSub = True
                        End If


                        Dim dt3 As DataTable = Nothing
                        ' Sheet 6 takes its rows from getItemdataPeople, so the item code (left at
                        ' 0) is not used there.
                        If i1 = 6 Then
                            dt3 = step1.getItemdataPeople
                        Else
                            dt3 = step1.GetData(intitemcode, needSub)
                        End If
                        FillData(cell, strField, intcolbegin, dt3, intRowEnd, i1, intColLast, intNumDigital)
                    ElseIf i1 = 4 Or i1 = 5 Then
                        '设备
                        ReportCommon.ReportGetTableProperty(cell, i1, rowBegin, intRowEnd, intColEnd, intcolbegin, strField, intNumDigital, True)
                        Dim intColLast As Integer = intcolbegin
                        ' Sheets 4 and 5 use a six-column block starting at column 4: quantity,
                        ' equipment fee, installation fee, their two totals, and a grand total.
                        ' With N=2, six columns are inserted and the second block spans columns 10
                        ' to 15.
                        .InsertCol(5, 6 * (strGysName.Length - 1), i1)
                        Dim intCount As Integer = strField.Length - 6
                        ReDim Preserve strField(intCount + strGysName.Length * 6)
                        ReDim Preserve intNumDigital(intCount + strGysName.Length * 6)
                        strField(intCount) = "[Amount]"
                        strField(intCount + 1) = "[Price]"
                        strField(intCount + 2) = "[FixturePrice]"
                        strField(intCount + 3) = "[Total]"
                        strField(intCount + 4) = "[FixtureTotal]"
                        strField(intCount + 5) = "[AllFee]"
                        .SetCellString(4, intcolbegin - 2, i1, strGysName(0))
                        .SetCellString(4, intcolbegin - 1, i1, "数量")
                        .SetCellString(5, intcolbegin - 1, i1, "设备费")
                        .SetCellString(6, intcolbegin - 1, i1, "安装费")
                        .SetCellString(7, intcolbegin - 1, i1, "设备费合计")
                        .SetCellString(8, intcolbegin - 1, i1, "安装费合计")
                        .SetCellString(9, intcolbegin - 1, i1, "合计")
                        .MergeCells(4, intcolbegin - 2, 9, intcolbegin - 2)
                        Dim w As Integer
                        For w = 1 To strGysName.Length - 1
                            .SetCellString(4 + w * 6, intcolbegin - 2, i1, strGysName(w))
                            strField(intCount + 6 * w) = "[Amount" & w.ToString & "]"
                            strField(intCount + 6 * w + 1) = "[Price" & w.ToString & "]"
                            strField(intCount + 6 * w + 2) = "[FixturePrice" & w.ToString & "]"
                            strField(intCount + 6 * w + 3) = "[Total" & w.ToString & "]"
                            strField(intCount + 6 * w + 4) = "[FixtureTotal" & w.ToString & "]"
                            strField(intCount + 6 * w + 5) = "[AllFee" & w.ToString & "]"
                            intNumDigital(intCount + 6 * w) = intNumDigital(intCount)
                            intNumDigital(intCount + 6 * w + 1) = intNumDigital(intCount)
                            intNumDigital(intCount + 6 * w + 2) = intNumDigital(intCount)
                            intNumDigital(intCount + 6 * w + 3) = intNumDigital(intCount)
                            intNumDigital(intCount + 6 * w + 4) = intNumDigital(intCount)
                            intNumDigital(intCount + 6 * w + 5) = intNumDigital(intCount)
                            .SetCellString(4 + 6 * w, intcolbegin - 1, i1, "数量")
                            .SetCellString(4 + 6 * w + 1, intcolbegin - 1, i1, "设备费")
                            .SetCellString(4 + 6 * w + 2, intcolbegin - 1, i1, "安装费")
                            .SetCellString(4 + 6 * w + 3, intcolbegin - 1, i1, "设备费合计")
                            .SetCellString(4 + 6 * w + 4, intcolbegin - 1, i1, "安装费合计")
                            .SetCellString(4 + 6 * w + 5, intcolbegin - 1, i1, "合计")
                            .MergeCells(4 + 6 * w, intcolbegin - 2, 4 + 6 * w + 5, intcolbegin - 2)
                        Next
                        ' Sheet 4 requests item code 2 and sheet 5 item code 3, each without
                        ' sub-items.
                        Dim intitemcode As Integer = 0
                        If i1 = 4 Then
                            intitemcode = 2
                        End If
                        If i1 = 5 Then
                            intitemcode = 3
                        End If

                        Dim dt2 As DataTable = step1.GetData(intitemcode, False)
                        FillData(cell, strField, intcolbegin, dt2, intRowEnd, i1, intColLast, intNumDigital)
                    End If
                Next
                ' Closing the form and clearing pp here keeps the check after End Try from closing
                ' it a second time.
                pp.Close()
                pp = Nothing
                WriteWorkSheet = True
            End With

        Catch ex As Exception
            ' Any failure while filling the sheets returns False and shows the message to the
            ' user. Errors raised before the Try, such as a failed database query, reach the
            ' caller instead.
            WriteWorkSheet = False
            pp.Close()
            pp = Nothing
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
        ' pp is still set only when the Try block was left by a cancel, so this closes the progress
        ' form then.
        If Not pp Is Nothing Then
            pp.Close()
            pp = Nothing
        End If
    End Function

    ''' <summary>
    ''' Wraps the name in square brackets and doubles any "]" inside it, following SQL Server
    ''' identifier quoting. For example, a]b becomes [a]]b]. A Nothing or empty name returns an
    ''' empty string.
    ''' </summary>
    Private Function QuoteDbName(ByVal dbName As Object) As String
        Dim name As String = dbName & ""
        If name = "" Then Return ""
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Writes one sheet row per DataTable row, starting at row CurRow. Column j is bound to
    ''' strFiled(j), so strFiled must have an entry for every column up to GetCols-1.
    ''' </summary>
    Private Sub FillData(ByVal cell As AxCELL50Lib.AxCell, ByVal strFiled() As String, ByVal RowBegin As Integer, _
                                ByVal dtMain As DataTable, ByVal RowTextCount As Integer, ByVal curSheet As Integer, _
                                ByVal CurRow As Integer, ByVal intNumDigital() As Integer)

        With cell
            ' Grows the sheet only when the data has more rows than the template's RowTextCount,
            ' inserting whole multiples of that count below the first data row.
            If dtMain.Rows.Count > RowTextCount Then
                Dim intRealNumber2 As Integer = 0
                Dim intRealNumber As Integer = 0
                Dim intCount As Integer = 0
                ' Example with RowTextCount 10: 25 rows gives quotient 2, remainder 5, so 20 rows
                ' are inserted (30 in total). 30 rows gives remainder 0, so 30-10 = 20 rows are
                ' inserted. 15 rows gives 10 inserted.
                intRealNumber = Math.DivRem(dtMain.Rows.Count, RowTextCount, intRealNumber2)
                If intRealNumber2 = 0 Then
                    intCount = dtMain.Rows.Count - RowTextCount
                Else  '有余数
                    intCount = RowTextCount * intRealNumber
                End If
                .InsertRow(RowBegin + 1, intCount, curSheet)
            End If

            Dim colName As String = ""
            Dim value As String = ""
            For Each dr As DataRow In dtMain.Rows
                For j As Integer = 1 To .GetCols(curSheet) - 1
                    ' A "[1]" placeholder in column 1 marks a serial-number column, filled with 1,
                    ' 2, 3… counted from RowBegin rather than from data.
                    If strFiled(1) & "" = "[1]" And j = 1 Then
                        .SetCellString(1, CurRow, curSheet, CurRow - RowBegin + 1)
                        Continue For
                    End If
                    ' Skips empty or Nothing placeholders and a bare "[]".
                    If (strFiled(j) & "").Length <= 2 Then Continue For
                    ' Strips the brackets, so "[Total2]" becomes the DataTable column name Total2.
                    ' A name missing from the table throws, which WriteWorkSheet's Catch reports.
                    colName = strFiled(j).Substring(1, strFiled(j).Length - 2)
                    Dim decTemp As Decimal
                    If Not dr(colName) Is DBNull.Value Then
                        ' Numbers are written as rounded doubles only when the column has decimal
                        ' places. Non-numeric values, and numbers in columns with zero digits, are
                        ' written as text.
                        If IsNumeric(dr(colName)) And intNumDigital(j) > 0 Then
                            ' Zero and negative amounts are left blank.
                            If dr(colName) > 0 Then
                                decTemp = dr(colName)
                                Dim format1 As String = New String("0"c, intNumDigital(j))
                                ' Rounds through a format string: with 2 digits the pattern is
                                ' "#.00", so 1234.567 becomes 1234.57.
                                decTemp = CDec(Format(decTemp, "#." & format1))
                                .SetCellDouble(j, CurRow, curSheet, CDbl(decTemp))
                            End If
                        Else
                            value = CStr(dr(colName))
                            .SetCellString(j, CurRow, curSheet, value)
                        End If
                    End If
                Next
                ' Advances to the next sheet row for the next DataTable row.
                CurRow += 1
            Next
        End With

    End Sub

    ''' <summary>
    ''' Always False for this report, since the layout is built entirely inside WriteWorkSheet.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean
        Try

        Catch ex As Exception

        End Try
    End Function


End Class

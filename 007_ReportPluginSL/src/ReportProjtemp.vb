' Fills a cell-sheet report template with the detail rows of project table sort 4. WriteWorkSheet
' loads the saved option, and shows the format dialog first if none is saved. It then reads the
' sort rows and the stored-procedure detail rows, grows the blank area of the template and writes
' each detail row column by column, following the field markers the template supplies.
' getDeCodeNum builds the ration-code text for the [DECODE] and [DECODEANDNUM] markers, and
' FillCellData applies the same marker rules to a single row. getsummaterial separately totals
' material price differences through a session temp table.
Imports System.Data.SqlClient
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports VbLibrary.DataLayer
Imports AxCELL50LIb
Imports option_report

Public Class ReportProjtemp
    Inherits ReportBase
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.6、施工临时工程概算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_施工临时工程概算表.cll"
        End Get
    End Property
    ''' <summary>
    ''' Writes only the sheet at beginSheetIndex. Returns True after the loop, including after a
    ''' cancel from the progress form. Returns False when the inner block throws. When the outer
    ''' block throws, the message is shown and the function falls through to the Boolean default,
    ''' which is also False.
    ''' </summary>
    Public Overloads Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            ' Paired with UnLockConnection in the outer Finally, so every exit path releases the
            ' connection, including the failure paths.
            _module.LockConnection()
            Dim curSheet As Short
            Dim strSql As String
            Dim dt As DataTable
            '装入数据
            Dim gdbh As Object
            gdbh = Me.LoadOption()

            ' With no saved option, SetReportFormat shows the dialog and saves one, so the second
            ' LoadOption is expected to return it.
            If gdbh Is Nothing Then
                SetReportFormat()
                gdbh = Me.LoadOption
            End If
            Dim frmfbgs As frm_FBGS
            frmfbgs = CType(gdbh, frm_FBGS)
            Dim intNotPrintSonCode As Integer
            ' A nonzero flag switches the stored procedure's second argument from 1 to 0.
            intNotPrintSonCode = CType(frmfbgs.NotShowEndCode, Integer)

            Dim frm As New frmReportPB()
            ' The outer fill loop runs once per row returned here, so normally once for sort 4.
            strSql = "SELECT sortID, sortcode,sortname ,SortTotal,SortFixtureTotal  FROM ProjTableSort where sortid=4 "
            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)

            Dim sql1 As String
            sql1 = "exec PR_Report_ProjTableFixture 4,1"
            If intNotPrintSonCode Then
                sql1 = "exec PR_Report_ProjTableFixture 4,0"
            End If
            Dim dtSheetFujian As DataTable
            dtSheetFujian = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql1).Tables(0)

            ' The progress form stays open during the fill and is closed in the inner Finally.
            frm.Show()
            Try
                With cell
                    Dim curRow As Integer
                    Dim curCol As Integer
                    .ReDraw()
                    .Refresh()

                    .PrintGetBottomTitle(curRow, curCol)
                    '== r 中 标题行的行数

                    Dim OrignalRowSum As Integer                       'Excel中已有行数
                    Dim rNum As Integer                              '空行行数

                    curSheet = CType(beginSheetIndex, Short)

                    Dim EndRowTotal As Integer                        '空白行前面的总行数
                    Dim ColCount As Integer

                    Dim strFiled() As String
                    Dim intNumDigital() As Integer
                    Dim intTempRow As Integer                           '模版行号
                    ' Returns through its ByRef arguments the template's row total, blank-row
                    ' count (rNum), end row, ColCount, the field markers and the decimal digits
                    ' per column. The ColCount from this first call serves both as the last row of
                    ' the unit scan and as the first data row.
                    ReportCommon.ReportGetTableProperty(cell, curSheet, OrignalRowSum, rNum, EndRowTotal, ColCount, strFiled, intNumDigital)
                    Dim SongSheji As String
                    SongSheji = ""
                    ' i is the column and j the row. Only the three rows ending at ColCount are
                    ' scanned. A "RMB" placeholder becomes "元" when CalcluteUnit is 1 within
                    ' 0.00001, and "万元" for any other value.
                    For i As Integer = 1 To .GetCols(curSheet) - 1
                        For j As Integer = ColCount - 2 To ColCount
                            SongSheji = .GetCellString(i, j, curSheet)
                            If SongSheji.IndexOf("RMB") >= 0 Then
                                If Math.Abs(_module.m_PrjProperty.CalcluteUnit - 1) < 0.00001 Then
                                    SongSheji = SongSheji.Replace("RMB", "元")
                                Else
                                    SongSheji = SongSheji.Replace("RMB", "万元")
                                End If
                                .SetCellString(i, j, curSheet, SongSheji)
                            End If
                        Next
                    Next
                    '准备模版行
                    intTempRow = ColCount
                    Dim RowTemplate As Integer = 1
                    ' Reset before the second call (with the extra True argument). The ColCount it
                    ' returns is what the rest of the method uses.
                    ColCount = 0

                    ReportCommon.ReportGetTableProperty(cell, curSheet, OrignalRowSum, rNum, EndRowTotal, ColCount, strFiled, intNumDigital, True)
                    ReportCommon.ReportSetGysOrGs(_module, cell, curSheet, EndRowTotal, ColCount)
                    ' The progress range is the number of sort rows. PBAdd returning True stops
                    ' the fill early.
                    frm.setPB(dt.Rows.Count, 0)
                    Dim sorcode As Integer
                    For Each row As DataRow In dt.Rows
                        If frm.PBAdd(1) Then
                            Exit For
                        End If
                        sorcode = CType(row("Sortid"), Integer)
                        ReportCommon.ReportFillHeadBotton(_module, cell, curSheet, Nothing, 1, ColCount, ColCount + rNum, OrignalRowSum)


                        '先设置底表格行数
                        Dim RowsToMode As Integer
                        Dim rouNum As Integer
                        Dim PingNum As Integer
                        ' Adds rows only when there are more detail rows than blank template rows.
                        ' For 25 rows and rNum 10: DivRem gives 2 remainder 5, so 20 rows are
                        ' inserted, for 30 blanks. For 20 rows: remainder 0, so 10 rows are
                        ' inserted, for exactly 20. rNum of 0 raises DivideByZeroException, whose
                        ' stack trace is shown while the fill goes on with no rows inserted.
                        If dtSheetFujian.Rows.Count > rNum Then
                            Try
                                rouNum = 0
                                PingNum = 0
                                RowsToMode = 0
                                PingNum = Math.DivRem(dtSheetFujian.Rows.Count, rNum, rouNum)
                                If rouNum = 0 Then
                                    RowsToMode = dtSheetFujian.Rows.Count - rNum
                                Else
                                    RowsToMode = rNum * PingNum
                                End If
                                ' Rows are inserted just below ColCount, inside the blank area, so
                                ' rows after it keep their layout.
                                .InsertRow((ColCount + 1), RowsToMode, curSheet)
                            Catch ex As Exception
                                MessageBox.Show(ex.StackTrace)
                            End Try
                        End If
                        ' Clears the template area before filling so no leftover content remains
                        ' between the data rows.
                        .ClearArea(1, ColCount, EndRowTotal, OrignalRowSum, curSheet, 1)

                        ' Limits the detail rows to the current sort id. Numbering and row
                        ' position still come from intTempRow across all sorts.
                        dtSheetFujian.DefaultView.RowFilter = "sortID =" & sorcode
                        Dim nint As Integer
                        Dim ItemRow As DataRow
                        For nint = 0 To dtSheetFujian.DefaultView.Count - 1
                            ItemRow = dtSheetFujian.DefaultView.Item(nint).Row
                            For i As Integer = 1 To .GetCols(curSheet) - 1

                                ' A "[1]" marker in column 1 writes a sequence number relative to
                                ' ColCount. For example, intTempRow 8 with ColCount 7 writes 2.
                                If strFiled(1) & "" = "[1]" And i = 1 Then
                                    .SetCellString(1, intTempRow, curSheet, intTempRow - ColCount + 1)
                                ElseIf strFiled(i) = "[DECODEANDNUM]" Or strFiled(i) = "[DECODE]" Then
                                    Dim bb As String
                                    bb = getDeCodeNum(_module, ItemRow, strFiled(i))
                                    .SetCellString(i, intTempRow, curSheet, bb)

                                ElseIf Len(strFiled(i)) > 2 Then
                                    Dim tmp As String
                                    Dim cellValue As String
                                    tmp = strFiled(i).Substring(1, strFiled(i).Length - 2)
                                    If Not ItemRow(tmp) Is DBNull.Value Then
                                        ' Numeric values in columns with a digit count are written
                                        ' only when positive, so zero and negative amounts leave
                                        ' the cell blank. With 2 digits the format is "#.00":
                                        ' 3.456 becomes "3.46", and 0.5 becomes ".50", which still
                                        ' parses back to 0.5.
                                        If IsNumeric(ItemRow(tmp)) And intNumDigital(i) > 0 Then
                                            If ItemRow(tmp) > 0 Then

                                                Dim res As Decimal = CType(ItemRow(tmp), Decimal)
                                                Dim tmpFormat As String
                                                tmpFormat = New String("0"c, intNumDigital(i))
                                                res = CType(Format(res, "#." + tmpFormat), Decimal)
                                                .SetCellDouble(i, intTempRow, curSheet, res)


                                            End If
                                        Else
                                            ' Numeric values in columns with no digit count fall
                                            ' through to here and are written as text.
                                            cellValue = CType(ItemRow(tmp), String)
                                            '防止code输入文字
                                            If (tmp.ToLower.Equals("code") And (cellValue >= "a" And cellValue <= "z")) Then
                                                cellValue = ""
                                            End If
                                            .SetCellString(i, intTempRow, curSheet, cellValue)
                                        End If
                                    End If
                                End If
                            Next
                            intTempRow = intTempRow + 1
                        Next
                    Next

                End With
                Return True
            Catch ex As Exception
                ' The Finally below closes the form again, so the form is closed on both paths.
                frm.Close()
                MessageBox.Show(ex.Message)
                Return False
            Finally
                '记得关闭的哦
                frm.Close()
                frm = Nothing
            End Try
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            _module.UnLockConnection()
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing when no row of sort 4 has a price id other than -1, and on any error. The
    ''' temp table exists only in the connection's session, so every call here depends on
    ''' _module.Connection staying open between them.
    ''' </summary>
    Public Function getsummaterial() As DataTable
        Try
            Dim ss As String
            ss = "SELECT treeid FROM dbo.ProjTable WHERE sortid=4 AND priceid<>-1"
            Dim priceiddt As DataTable
            priceiddt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, ss).Tables(0)
            If (priceiddt.Rows.Count <= 0) Then
                Return Nothing
            End If
            Dim dropTablesql As String
            dropTablesql = "CREATE TABLE #CreatTableMygodddTTT (gljcode varchar(20),unit varchar(20),price decimal(18,2),amount decimal(18,2),name varchar(50))"
            SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, dropTablesql)
            ' Each tree row's material summary is filtered. Only codes starting with "C" but not
            ' "CHNT" are kept, and rows whose unit is "%" or "元" are skipped.
            For i As Integer = 0 To priceiddt.Rows.Count - 1
                Dim newdt As DataTable
                newdt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "exec PR_Report_TableSumGLj @treeId", _
                    New SqlParameter("@treeId", priceiddt.Rows(i)(0))).Tables(0)
                For j As Integer = 0 To newdt.Rows.Count - 1
                    If CType(newdt.Rows(j)(0), String).Trim().StartsWith("C") And Not CType(newdt.Rows(j)(0), String).Trim().StartsWith("CHNT") Then
                        If CType(newdt.Rows(j)(1), String).Trim().Equals("%") Or CType(newdt.Rows(j)(1), String).Trim().Equals("元") Then
                            Continue For
                        End If
                        Dim insertsql As String = "insert into #CreatTableMygodddTTT (gljcode,unit,price,amount,name)values(@gljcode,@unit,@price,@amount,@name)"
                        SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, insertsql, _
                            New SqlParameter("@gljcode", newdt.Rows(j)(0)), _
                            New SqlParameter("@unit", newdt.Rows(j)(1)), _
                            New SqlParameter("@price", newdt.Rows(j)(2)), _
                            New SqlParameter("@amount", newdt.Rows(j)(3)), _
                            New SqlParameter("@name", newdt.Rows(j)(4)))
                    End If
                Next
            Next
            Dim ppss As String
            ' Sums the amounts per material and joins them to PriceMaterial rows with both prices
            ' positive, taking limitprice minus price as the unit difference. For example, C001
            ' with amounts 3 and 2, limitprice 10 and price 8 gives price 2, amount 5 and total
            ' 10. Materials with no matching price row are dropped.
            ppss = "SELECT a.gljcode ,a.name,sum(a.amount) as amount,b.price,b.unit,b.price*sum(a.amount) as total from #CreatTableMygodddTTT a,(select gljcode,unit,limitprice- price as price  from dbo.PriceMaterial where price>0 and limitprice>0) b  where a.gljcode =b.gljcode group by a.gljcode,a.name,b.price,b.unit"

            Return SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, ppss).Tables(0)
        Catch ex As Exception
            Return Nothing
        Finally
            ' The drop runs on every exit, including the early return before the table exists. Its
            ' failure is ignored so it cannot hide the result.
            Try
                SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, "drop table #CreatTableMygodddTTT")
            Catch ex As Exception
            End Try
        End Try

    End Function
    '/// <summary>
    '/// 填充一行的数据
    '/// </summary>
    '/// <param name="curRow">当前的行下标</param>
    Public Shared Function FillCellData(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50LIb.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer _
                                        , ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital As Integer())
        ' Uses the same marker rules as the detail loop in WriteWorkSheet, but for a single row,
        ' over columns 1 to ColCount. It skips markers of two characters or fewer, has no "[1]"
        ' numbering and no code check, and rethrows any error to the caller. The function sets no
        ' return value, so it returns Nothing.
        Try
            Dim tmp As String
            Dim res1 As String

            With cell
                For i As Integer = 1 To ColCount
                    If strFiled(i).Length > 2 Then
                        If strFiled(i) = "[DECODEANDNUM]" Or strFiled(i) = "[DECODE]" Then
                            Dim bb As String
                            bb = getDeCodeNum(item, DtRow, strFiled(i))
                            .SetCellString(i, curRow, curSheet, bb)

                        Else
                            tmp = strFiled(i).Substring(1, strFiled(i).Length - 2)
                            If Not DtRow(tmp) Is DBNull.Value Then
                                If IsNumeric(DtRow(tmp)) And intNumDigital(i) > 0 Then
                                    If DtRow(tmp) > 0 Then

                                        Dim res As Decimal = CType(DtRow(tmp), Decimal)
                                        Dim tmpFormat As String
                                        tmpFormat = New String("0"c, intNumDigital(i))
                                        res = CType(Format(res, "#." + tmpFormat), Decimal)
                                        .SetCellDouble(i, curRow, curSheet, res)


                                    End If
                                Else
                                    res1 = CType(DtRow(tmp), String)
                                    .SetCellString(i, curRow, curSheet, res1)
                                End If
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Joins, comma-separated, the ration codes linked to the row's priceId. Codes longer than 2
    ''' characters lose up to two leading non-digit characters: "AB123" becomes "123", "A-12"
    ''' becomes "12" and "AB1" becomes "1", while "X1" is kept. Any exception returns "".
    ''' </summary>
    Public Shared Function getDeCodeNum(ByVal item As ZalbeRex.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String

        Dim rateValue As String
        Dim value As String
        Try
            If strKey.ToUpper = "[DECODE]" Then

                Dim sql As String
                sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=@priceId"
                Dim dt As DataTable
                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                For Each row As DataRow In dt.Rows
                    value = Trim(row(0))
                    If value.Length > 2 Then
                        If Left(value, 1) <> "0" And Left(value, 1) <> "1" And Left(value, 1) <> "2" And Left(value, 1) <> "3" And Left(value, 1) <> "4" And Left(value, 1) <> "5" And Left(value, 1) <> "6" And Left(value, 1) <> "7" And Left(value, 1) <> "8" And Left(value, 1) <> "9" Then
                            value = Right(value, value.Length - 1)
                            If Left(value, 1) <> "0" And Left(value, 1) <> "1" And Left(value, 1) <> "2" And Left(value, 1) <> "3" And Left(value, 1) <> "4" And Left(value, 1) <> "5" And Left(value, 1) <> "6" And Left(value, 1) <> "7" And Left(value, 1) <> "8" And Left(value, 1) <> "9" Then
                                value = Right(value, value.Length - 1)
                            End If
                        End If
                    End If
                    ' rateValue starts as Nothing and the concatenation treats it as empty, so the
                    ' result always begins with a comma that is stripped below. When the query
                    ' returns no rows, rateValue is still Nothing at the Length check, and the
                    ' resulting exception makes the function return "".
                    rateValue = rateValue & "," & value
                Next
                If (rateValue.Length > 0) Then
                    rateValue = Right(rateValue, rateValue.Length - 1)
                End If

            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                Dim sql As String
                sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=@priceId"
                Dim dt As DataTable
                dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                For Each row As DataRow In dt.Rows
                    value = Trim(row(0))
                    If value.Length > 2 Then
                        If Left(value, 1) <> "0" And Left(value, 1) <> "1" And Left(value, 1) <> "2" And Left(value, 1) <> "3" And Left(value, 1) <> "4" And Left(value, 1) <> "5" And Left(value, 1) <> "6" And Left(value, 1) <> "7" And Left(value, 1) <> "8" And Left(value, 1) <> "9" Then
                            value = Right(value, value.Length - 1)
                            If Left(value, 1) <> "0" And Left(value, 1) <> "1" And Left(value, 1) <> "2" And Left(value, 1) <> "3" And Left(value, 1) <> "4" And Left(value, 1) <> "5" And Left(value, 1) <> "6" And Left(value, 1) <> "7" And Left(value, 1) <> "8" And Left(value, 1) <> "9" Then
                                value = Right(value, value.Length - 1)
                            End If
                        End If
                    End If
                    ' [DECODEANDNUM] appends the amount through Val, so "AB123" with amount 2.5
                    ' gives "123*2.5", and a null amount gives "*0".
                    rateValue = rateValue & "," & value & "*" & Val(Trim(row(1) & ""))
                Next
                If (rateValue.Length > 0) Then
                    rateValue = Right(rateValue, rateValue.Length - 1)
                End If

            End If
            ' A key that matches neither marker returns Nothing rather than "".
            Return rateValue
        Catch ex As Exception
            Return ""
        End Try

    End Function

#Region "格式"

    Public Overrides ReadOnly Property NeedSetFormat As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows the dialog preset with the saved flag, or with False when nothing is saved. It saves
    ''' and returns True when no option existed or the new object is not Equals to the loaded one,
    ''' and otherwise returns False without saving.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

        Dim v As Object = LoadOption()

        Dim frm As New ReportPluginSL.frmFbGS
        If v Is Nothing Then
            frm.NotPrintSonCode = False
        Else
            Dim s1 As frm_FBGS
            s1 = CType(v, frm_FBGS)
            frm.loadSet(s1.NotShowEndCode)
        End If
        frm.ShowDialog()

        Dim s As New option_report.frm_FBGS
        ' The flag is read before Dispose, because the dialog's state is not used after it is
        ' disposed.
        s.NotShowEndCode = frm.NotPrintSonCode
        frm.Dispose()
        Dim r As Object = s

        If v Is Nothing OrElse Not v.Equals(r) Then
            Me.SaveOption(r)
            Return True
        Else
            Return False
        End If
    End Function
#End Region
End Class

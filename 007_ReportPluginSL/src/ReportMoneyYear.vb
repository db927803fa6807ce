' Builds the yearly investment report on a cell-control sheet from ProjTableYear, with the depth
' of each cost branch limited by four stored levels. SetReportFormat edits those levels in a
' dialog and saves them as a report option. WriteWorkSheet loads the levels, calling
' SetReportFormat first when none are stored, and reads the year count. It then picks one of two
' queries by the project's RationSortID, adds one header column per year, and writes each result
' row cell by cell through the template's field mapping. The module connection stays locked
' throughout.
Imports VbLibrary
Imports VbLibrary.DataLayer
Imports ZalbeRex.DataAccess.PrjReport

Public Class ReportMoneyYear
    Inherits ReportClass.ReportBase
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.8、分年度投资表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_分年度投资表.cll"
        End Get
    End Property

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows the level dialog and stores its four levels. Returns True only when none were stored
    ''' before or the new setting differs by Equals. The dialog result is ignored; Cancel gives back
    ''' the levels it was loaded with.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim objValueSave As Object
        Dim needSave As Boolean
        ' Nothing when no format has been stored yet. A stored value is expected to be an
        ' option_report.frm_MoneyYear, and any other type makes the CType below throw.
        Dim objValue As Object = LoadOption()
        Dim frm As New frmMoneyYear


        ' With no stored setting all four levels start at 2. Otherwise o1 to o4 fill the
        ' foundation, people, depend and fix spin boxes and levels.
        If objValue Is Nothing Then
            frm.PeopleLevel = 2
            frm.foundationLevel = 2
            frm.DependLevel = 2
            frm.FixeLevel = 2
        Else
            With CType(objValue, option_report.frm_MoneyYear)
                frm.nupFoundation.Value = .o1
                frm.nupPeople.Value = .o2
                frm.nupdepend.Value = .o3
                frm.nupFix.Value = .o4
                frm.foundationLevel = .o1
                frm.PeopleLevel = .o2
                frm.DependLevel = .o3
                frm.FixeLevel = .o4
            End With
        End If


        frm.ShowDialog()

        ' The levels are read back from the form after ShowDialog and before Dispose, while its
        ' properties still exist.
        Dim objSave As New option_report.frm_MoneyYear
        objSave.o1 = frm.foundationLevel
        objSave.o2 = frm.PeopleLevel
        objSave.o3 = frm.DependLevel
        objSave.o4 = frm.FixeLevel
        objValueSave = objSave
        frm.Dispose()
        frm = Nothing
        ' OrElse skips Equals when nothing was loaded, so Equals is never called on Nothing.
        ' needSave stays False when the levels come back unchanged.
        If objValue Is Nothing OrElse objValue.Equals(objValueSave) = False Then
            SaveOption(objValueSave)
            needSave = True
        End If
        Return needSave
    End Function

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, _
                                                ByVal beginSheetIndex As Integer, _
                                                ByVal endSheetIndex As Integer) As Boolean
        Try
            ' The Finally below always releases this lock. Failures before drawing are reported
            ' by the outer Catch with a message, and the method returns False.
            _module.LockConnection()

            ' With no stored levels the dialog is shown first. SetReportFormat saves whenever none
            ' existed, so the second LoadOption finds a setting.
            Dim objValue As Object = LoadOption()
            If objValue Is Nothing Then
                SetReportFormat()
                objValue = LoadOption()
            End If


            ' This is assigned without a cast and relies on implicit conversion. A stored option
            ' of another type throws into the outer Catch.
            Dim objSetting As option_report.frm_MoneyYear = objValue

            Dim intfoundation As Integer = objSetting.o1
            Dim intpeople As Integer = objSetting.o2
            Dim intdepend As Integer = objSetting.o3
            Dim intFix As Integer = objSetting.o4

            ' The first row's YearSum sets the number of year columns. A missing row or a
            ' non-integer value falls back to 1 in the Catch below.
            Dim dt As DataTable = _
                SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, _
                "SELECT YearSum FROM ProjTableYearSetup").Tables(0)

            Dim Yearsum As Integer = 1
            Try
                Yearsum = CInt(dt.Rows(0)("YearSum"))
            Catch ex As Exception
                Yearsum = 1
            End Try
            Dim YpStr As String = ""
            ' For Yearsum = 3, YpStr ends as "[YP1],[YP2],[YP3]" once the trailing comma is
            ' removed. Yptemp then holds the three bracketed names later written into the header
            ' as field markers.
            For I As Integer = 1 To Yearsum
                YpStr = YpStr & "[YP" & I.ToString() & "],"
            Next
            ' A Yearsum of 0 or less leaves YpStr empty, so Remove throws and the outer Catch
            ' shows the exception's message.
            YpStr = YpStr.Remove(YpStr.Length - 1, 1)
            Dim Yptemp() As String
            Yptemp = YpStr.Split(CType(",", Char))
            Dim strSQL As String
            ' Both queries cut ProjTableYear rows by sortid group to a depth set by integer
            ' division: len(treecode)/4 <= 2 keeps codes of up to 11 characters. Rows with sortid
            ' 90 come through at any depth. Only when RationSortID is 85000 are PrjMoneyFinal rows
            ' with treeid 1 and 2 added, as sortid 1001 and 1002 with empty tree code and code.
            ' This places them last in the order by.
            If _module.m_PrjProperty.RationSortID = 85000 Then
                strSQL = _
                                        "Select sortid,treecode,code,name,Totalmoney, " & _
                                        YpStr & " " & _
                                        "from dbo.ProjTableYear " & _
                                        " where IsMoneyyear = 1 " & _
                                        " and  sortid in(1,2) and len(treecode)/4<={0}  " & _
                                        " union  " & _
                                        " Select sortid,treecode,code,name,Totalmoney, " & _
                                         YpStr & " " & _
                                        "  from dbo.ProjTableYear " & _
                                        " where IsMoneyyear = 1 " & _
                                        " and sortid in(3,4) and len(treecode)/4<={1} " & _
                                        " union  " & _
                                        " Select sortid,treecode,code,name,Totalmoney, " & _
                                         YpStr & " " & _
                                        "  from dbo.ProjTableYear " & _
                                        " where IsMoneyyear = 1 " & _
                                        " and sortid in(5,6) and len(treecode)/4<={2} " & _
                                        " union  " & _
                                        " Select sortid,treecode,code,name,Totalmoney, " & _
                                         YpStr & " " & _
                                        "  from dbo.ProjTableYear " & _
                                        " where IsMoneyyear = 1 " & _
                                        " and sortid =7 and len(treecode)/4<={3} " & _
                                         " union  " & _
                                        " Select sortid,treecode,code,name,Totalmoney, " & _
                                        YpStr & " " & _
                                        "  from dbo.ProjTableYear " & _
                                        " where IsMoneyyear = 1 " & _
                                        " and  sortid=90  " & _
                                        " union  " & _
                                        " select 1000+treeid as sortid,'' as treecode,'' as code, " & _
                                        " name,total as Totalmoney,   " & _
                                        YpStr & _
                                        "from dbo.PrjMoneyFinal " & _
                                        "where treeid in(1,2)  " & _
                                        "order by  sortid,Treecode"
            Else
                strSQL = _
                           "Select sortid,treecode,code,name,Totalmoney, " & _
                           YpStr & " " & _
                           "from dbo.ProjTableYear " & _
                           " where IsMoneyyear = 1 " & _
                           " and  sortid in(1,2) and len(treecode)/4<={0}  " & _
                           " union  " & _
                           " Select sortid,treecode,code,name,Totalmoney, " & _
                            YpStr & " " & _
                           "  from dbo.ProjTableYear " & _
                           " where IsMoneyyear = 1 " & _
                           " and sortid in(3,4) and len(treecode)/4<={1} " & _
                           " union  " & _
                           " Select sortid,treecode,code,name,Totalmoney, " & _
                            YpStr & " " & _
                           "  from dbo.ProjTableYear " & _
                           " where IsMoneyyear = 1 " & _
                           " and sortid in(5,6) and len(treecode)/4<={2} " & _
                           " union  " & _
                           " Select sortid,treecode,code,name,Totalmoney, " & _
                            YpStr & " " & _
                           "  from dbo.ProjTableYear " & _
                           " where IsMoneyyear = 1 " & _
                           " and sortid =7 and len(treecode)/4<={3} " & _
                            " union  " & _
                           " Select sortid,treecode,code,name,Totalmoney, " & _
                           YpStr & " " & _
                           "  from dbo.ProjTableYear " & _
                           " where IsMoneyyear = 1 " & _
                           " and  sortid=90 " & _
                           " order by  sortid,Treecode "
            End If
            ' Placeholders {0} to {3} receive foundation, people, fix and depend in that order.
            ' The sortid 5,6 branch is therefore limited by the fix level and the sortid 7 branch
            ' by the depend level. The format string is the same for either query.
            strSQL = String.Format(strSQL, intfoundation, intpeople, intFix, intdepend)


            ' A query or connection error here ends in the outer Catch.
            Dim tableReport As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, _
                                                strSQL).Tables(0)

            Dim frmReport As New frmReportPB
            frmReport.Show()
            frmReport.Close()
            Try

                With cell
                    .ReDraw()
                    .Refresh()

                    Dim RowHeadEnd As Integer
                    Dim RowBottomLarger As Integer
                    Dim rowHead As Integer
                    Dim rowBottom As Integer
                    Dim rowLast As Integer
                    Dim rowEnd As Integer
                    Dim sdisp() As String
                    Dim nGroup() As Integer


                    .PrintGetBottomTitle(RowBottomLarger, RowHeadEnd)

                    Dim sheetIndex As Short = CShort(beginSheetIndex)
                    ' This first read of the template gives rowEnd, the last header row. It bounds
                    ' the unit pass below and positions the year headers.
                    ReportCommon.ReportGetTableProperty(cell, sheetIndex, rowHead, rowBottom, _
                                                        rowLast, rowEnd, sdisp, nGroup, False)

                    Dim strFormat As String = ""
                    ' Header rows 1 to rowEnd - 2 get 元 when CalcluteUnit is 1 and 万元 otherwise.
                    For n As Integer = 1 To .GetCols(sheetIndex) - 1
                        For m As Integer = 1 To rowEnd - 2
                            strFormat = .GetCellString(n, m, sheetIndex)
                            If strFormat.IndexOf("RMB") >= 0 Then
                                ' CalcluteUnit is compared with 1 within a tolerance rather than
                                ' by equality.
                                If Math.Abs(_module.m_PrjProperty.CalcluteUnit - 1) < 0.00001 Then
                                    strFormat = strFormat.Replace("RMB", "元")
                                Else
                                    strFormat = strFormat.Replace("RMB", "万元")
                                End If

                                .SetCellString(n, m, sheetIndex, strFormat)
                            End If

                        Next
                    Next
                    ' rowIndex keeps the first rowEnd, so data rows start at the template's
                    ' mapping row even after rowEnd is reset below.
                    Dim rowIndex As Integer = rowEnd
                    Dim countData As Integer = 1
                    Dim I As Integer
                    '分年度投资汇总表
                    If Yearsum > 1 Then
                        ' Adds Yearsum - 1 columns at column 5, so the single year column becomes
                        ' one per year. For Yearsum = 3, columns 4 to 6 get year numbers 1 to 3 in
                        ' row rowEnd - 1 and "[YP1]" to "[YP3]" in row rowEnd. That bracketed form
                        ' is what the fill loop strips into a column name.
                        .InsertCol(5, Yearsum - 1, 0)
                        For I = 1 To Yearsum
                            .SetCellString(I + 3, rowEnd - 1, sheetIndex, I.ToString())
                            .SetCellString(I + 3, rowEnd, sheetIndex, Yptemp(I - 1))
                        Next
                        ' The title rows above the year headers are merged across the widened
                        ' width so they span every year column.
                        .MergeCells(4, rowEnd - 2, .GetCols(sheetIndex) - 1, rowEnd - 2)
                        .MergeCells(1, rowEnd - 3, .GetCols(sheetIndex) - 1, rowEnd - 3)
                        .MergeCells(1, rowEnd - 4, .GetCols(sheetIndex) - 1, rowEnd - 4)
                    End If
                    '将运算的行标置为0，根据表人工调整
                    rowEnd = 0
                    ' The template is read again after widening so that sdisp and nGroup cover the
                    ' new year columns. rowIndex already holds the start row.
                    ReportCommon.ReportGetTableProperty(cell, sheetIndex, rowHead, rowBottom, _
                                                        rowLast, rowEnd, sdisp, nGroup, True)
                    ReportCommon.ReportFillHeadBotton(_module, cell, sheetIndex, Nothing, 1, rowEnd, _
                                                        rowEnd + rowBottom, rowHead)

                    ' Rows are inserted only when the data outnumber rowBottom. For 25 rows and
                    ' rowBottom 10, DivRem gives 2 remainder 5, so 20 rows are inserted. For 20
                    ' rows the remainder is 0, so 10 are inserted. A rowBottom of 0 makes DivRem
                    ' throw; this Catch shows the stack trace and drawing continues.
                    If tableReport.Rows.Count > rowBottom Then
                        Try
                            Dim MOD1 As Integer = 0
                            Dim RemainRowCount As Integer = 0
                            Dim WordCount As Integer = 0
                            RemainRowCount = Math.DivRem(tableReport.Rows.Count, rowBottom, MOD1)
                            If MOD1 = 0 Then
                                WordCount = tableReport.Rows.Count - rowBottom
                            Else
                                WordCount = rowBottom * RemainRowCount
                            End If

                            .InsertRow(rowEnd + 1, WordCount, sheetIndex)
                        Catch ex As Exception
                            MessageBox.Show(ex.StackTrace)
                        End Try
                    End If

                    ' The data area is cleared before writing, so any cell the loop skips stays
                    ' empty.
                    .ClearArea(1, rowEnd, rowLast, rowHead, sheetIndex, 1)
                    Dim dtInput As DataRow
                    For Each dtInput In tableReport.Rows

                        For N As Integer = 1 To .GetCols(sheetIndex) - 1
                            ' A "[1]" marker in the first column means a running number, rowIndex
                            ' - rowEnd + 1, using rowEnd as the second read left it. Any other
                            ' mapping such as "[name]" becomes the column name "name". A mapped
                            ' field that the query does not return throws into the inner Catch.
                            If sdisp(1) & "" = "[1]" And N = 1 Then
                                .SetCellString(1, rowIndex, sheetIndex, CStr(rowIndex - rowEnd + 1))
                            ElseIf (sdisp(N) & "").Length > 2 Then
                                Dim strField As String = sdisp(N).Substring(1, sdisp(N).Length - 2)
                                If dtInput.Item(strField) IsNot System.DBNull.Value Then
                                    ' Numeric values in columns with nGroup(N) decimals are
                                    ' written as numbers. Everything else, including numbers in
                                    ' columns whose nGroup is 0, is written as text.
                                    If IsNumeric(dtInput.Item(strField)) And nGroup(N) > 0 Then
                                        ' Only positive amounts are written, so zero and negative
                                        ' values leave the cell empty.
                                        If dtInput.Item(strField) > 0 Then

                                            Dim amountdec As Decimal = CDec(dtInput.Item(strField))
                                            Dim strDec As String = New String("0", nGroup(N))
                                            ' With nGroup(N) = 2 the pattern is "#.00", so
                                            ' 1234.567 becomes 1234.57 before it goes into the
                                            ' cell.
                                            amountdec = Format(amountdec, "#." + strDec)
                                            .SetCellDouble(N, rowIndex, sheetIndex, amountdec)

                                        End If
                                    Else
                                        Dim strValue As String
                                        strValue = CStr(dtInput.Item(strField))
                                        '20061222 加去除重复的11个字符的编码
                                        If strField.ToLower.Equals("code") And strValue >= "a" And strValue <= "z" Then
                                            strValue = ""
                                        End If
                                        .SetCellString(N, rowIndex, sheetIndex, strValue)
                                    End If
                                End If
                            End If
                        Next
                        rowIndex += 1
                        I += 1
                    Next
                End With
                Return True
            Catch ex As Exception
                MessageBox.Show("分年度投资表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' The method returns False after showing this message.
                Return False
            End Try

        Catch ex As Exception
            ' Unlike the inner Catch, this shows the exception's own message. No Return follows,
            ' so the function gives its default value, False.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try
    End Function

End Class

' Builds a summary sheet that totals, for each project tree row, the quantities of resource codes
' the user picked, with one column per picked group. WriteWorkSheet reads the stored option string
' and asks which project sections to include. It sums each row's amounts from
' PR_Report_TableSumGLj into the temporary table #T, rolls child totals up into their parents, and
' writes the rows plus a total line into the AxCell sheet. SetReportFormat edits and saves the
' option string that WriteWorkSheet needs. #T is created, filled, rolled up, read and then dropped
' in that order through _Module.Connection, so every step must run in the same database session.
' Two helpers fill brace placeholders in header and footer cells, and write one data row by field
' name.
Imports ZalbeRex.PrjModule
Imports ZalbeRex.DataAccess
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports VbLibrary.dataLayer
Imports System.Data.SqlClient
Imports AxCELL50Lib
Public Class ReportMainSumGlj_Man
    Inherits ReportBase

    ''' <summary>
    ''' The base class keeps the module; the methods below reach the database through its
    ''' _Module.Connection.
    ''' </summary>
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ReportName = "2.8、工时数量汇总表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            ReportSortName = "2、概算附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            ' WriteWorkSheet expects this template to hold the code in column 1, the name in
            ' column 2 and a single class column at 3. It widens that to one column per option
            ' group.
            TempletFileName = "概算附表_工时数量汇总表.cll"
        End Get
    End Property
    ''' <summary>
    ''' Returns True only when the sheet was written. It returns False when no option string exists
    ''' even after SetReportFormat, or when writing fails. Failures before the cell-writing block
    ''' drop #T and are rethrown to the caller.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean


        Dim i, j As Integer


        Dim filed() As String
        Dim dtSum As DataTable
        Dim ds As DataTable
        Dim dsGR As DataTable
        Dim dsQI As DataTable
        Dim dsQW As DataTable
        Dim dsQT As DataTable

        ' ReportGetTableProperty fills the row and field values through its arguments.
        ' HeadBeginRow is never assigned, so it stays 0 in the row ranges passed to
        ' ReportFillHeadBotton.
        Dim dsF As DataTable, leaveCount As Short, lastRow As Short, PrintNum As Integer, TItleRowCount As Integer, PageRowCount As Integer, FieldRow As Integer, HeadBeginRow As Integer, levelColumn As Integer, intNumDigital() As Integer
        ' A missing option string opens the setup dialog first. If the user still leaves no
        ' option, the If below is skipped and the default False is returned.
        If LoadOption() Is Nothing Then
            SetReportFormat()
        End If
        Dim IsGZ As Boolean = False
        Dim objOption As Object = LoadOption()
        If Not objOption Is Nothing Then
            Dim str As String = CType(objOption, String)
            ' Groups are joined by "&", optionally followed by "#" and a Boolean. For example,
            ' "A|x|R01*R02&B|y|M01#True" gives two groups with IsGZ True. Without a "#", the whole
            ' string is the group list and IsGZ stays False.
            Dim aPrice() As String = Split(str, "#")
            Dim strgljsType() As String
            If aPrice.Length > 1 Then
                strgljsType = aPrice(0).Split("&")
                IsGZ = CBool(aPrice(1))
            Else
                strgljsType = str.Split("&")
            End If
            ' PrintNum is the group count, which is also the number of class columns on the sheet.
            PrintNum = UBound(strgljsType) - LBound(strgljsType) + 1
            Dim FrmTablesele As New frmTableselect
            FrmTablesele.ShowDialog()
            Dim selecttype As Integer = 1
            ' The dialog's type chooses the ProjTable sortid set used below: 1 gives 1 and 4, 2
            ' gives 2 and 3, 4 gives 6, and 8 gives all five.
            selecttype = FrmTablesele.type
            FrmTablesele.Dispose()


            Dim frmPB As New frmReportPB
            frmPB.Show()
            Try

            Dim strSql As String
            ' The CASE renumbers sortid into Aftersortid (4→1, 1→2, 6→3, 2→4, 3→5, 7→7, 5→8) so
            ' that sections come out in that order. Rows are then ordered by Treecode within each
            ' section.
            strSql = " SELECT A.*,B.FeeSortID , [DBO].FUN_GetUnitPreNum(B.unit) unitnum,case c.sortid when 4 then 1 when 1 then 2 when 2 then 4 when 3 then 5 when 6 then 3  when 7 then 7 when 5 then 8 end as Aftersortid " & _
            "  FROM ProjTable A left join  ProjPrice B on  a.PriceID =B.priceID , ProjTablesort c  where   a.sortid=c.sortid and a.sortid in({0}) order by Aftersortid ,A.Treecode "
            If selecttype = 1 Then
                strSql = String.Format(strSql, "1,4")
            End If
            If selecttype = 2 Then
                strSql = String.Format(strSql, "2,3")
            End If
            If selecttype = 4 Then
                strSql = String.Format(strSql, "6")
            End If
            If selecttype = 8 Then
                strSql = String.Format(strSql, "1,2,3,4,6")
            End If


            ds = SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, strSql).Tables(0)

            Dim strSql2 As String = ""
            Dim strTmp As String = ""
            Dim selectSql As String = ""
            Dim sumsql As String = ""
            Dim strFiled As String = ""
            ' Builds three comma lists with one entry per group. For two groups these are "cast(0
            ' …) as Class0,cast(0 …) as Class1", "Class0,Class1" and "sum(Class0) as
            ' Class0,sum(Class1) as Class1".
            For i = 0 To UBound(strgljsType)

                strTmp = strTmp & "cast(0 as decimal(18,2)) as Class" & i.ToString & ","
                strFiled = strFiled & "Class" & i.ToString & ","
                selectSql = selectSql & "sum(Class" & i.ToString & ") as Class" & i.ToString & ","

            Next
            ' Split always returns at least one element, so each list ends with a comma to strip.
            strTmp = strTmp.Remove(strTmp.Length - 1, 1)
            strFiled = strFiled.Remove(strFiled.Length - 1, 1)
            selectSql = selectSql.Remove(selectSql.Length - 1, 1)
            ' SELECT … INTO without FROM creates #T with one row, and the casts fix the column
            ' types. The DELETE that follows empties it. Class columns start at index 5 after
            ' sortid, treeid, treecode, code and name, and the later code reads them by that
            ' index.
            strSql2 = "select 0 as sortid, 0 as treeid ,cast(''as varchar(100)) as treecode ,  cast(''as varchar(100)) as code ,cast(''as varchar(100)) as name , " & strTmp & " into #T"
            SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, strSql2)
            sumsql = "delete from  #T"
            SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, sumsql)
            frmPB.setPB(ds.Rows.Count, 0)
            For Each dr As DataRow In ds.Rows
                ' PBAdd returning True ends the loop early. Only the rows handled so far reach #T.
                If frmPB.PBAdd(1) Then
                    Exit For
                End If
                ' Only rows with a positive PriceId get amounts from the stored procedure. The
                ' others are inserted with zeros and may receive values later in the roll-up.
                Dim ExistRation As Integer = Val(dr("PriceId") & "")  '是否有子目
                Dim TreeID As Integer = Val(dr("treeId") & "")
                Dim SortID As Integer = Val(dr("Aftersortid") & "")
                ' One Decimal per group, all starting at zero.
                Dim strClass(UBound(strgljsType)) As Decimal

                If ExistRation > 0 Then

                    Dim dsRS As DataTable = SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, "exec PR_Report_TableSumGLj " & CStr(TreeID)).Tables(0)
                    If dsRS.Rows.Count > 0 Then
                        For i = 0 To UBound(strgljsType)
                            strClass(i) = 0
                            Dim strArrayList() As String = CType(strgljsType(i).Split("|"), String())


                            ' Only groups with exactly three "|" parts are summed; any other group
                            ' leaves its column at zero. Part 2 lists codes joined by "*".
                            If UBound(strArrayList) = 2 Then
                                Dim strglj() As String = CType(strArrayList(2).Split("*"), String())
                                For j = LBound(strglj) To UBound(strglj)


                                    Dim tableSum As DataTable
                                    tableSum = dsRS
                                    Dim rIndex As Short
                                    For rIndex = 0 To dsRS.Rows.Count - 1

                                        ' The match ignores case and surrounding spaces in
                                        ' gljcode. With codes "r01*R02", every procedure row whose
                                        ' gljcode is R01 or R02 adds its amount to this group.
                                        If Trim(tableSum.Rows(rIndex)("gljcode") & "").ToUpper = strglj(j).ToUpper Then
                                            strClass(i) += Val(tableSum.Rows(rIndex)("amount") & "")
                                        End If

                                    Next


                                    tableSum = Nothing
                                Next
                            End If
                        Next
                    End If

                End If

                Dim strMemoLoad As String = CStr(dr("pricecode")).Trim
                ' Rows with these four pricecode values are left out of #T, so they never appear
                ' on the sheet or in the roll-up.
                If strMemoLoad.Equals("税金") Or strMemoLoad.Equals("价差") Or strMemoLoad.Equals("材料价差") Or strMemoLoad.Equals("价差和税金") Then
                Else
                    Dim strValues As String = ""
                    For i = 0 To UBound(strgljsType)
                        If strClass(i) = 0 Then
                            strClass(i) = 0
                        End If
                        strValues = strValues & strClass(i).ToString & ","
                    Next
                    strValues = strValues.Remove(strValues.Length - 1, 1)
                    ' Single quotes in the text fields are doubled before being embedded in the
                    ' SQL literal. sortid receives the remapped Aftersortid, not the ProjTable
                    ' sortid.
                    Dim sumstr As String = "insert into #T (sortid,treeid,treecode,code,name," & strFiled & ")values (" & SortID.ToString & "," & TreeID.ToString & ",'" & CStr(dr("treecode") & "").Replace("'", "''") & "','" & CStr(dr("code") & "").Replace("'", "''") & "','" & CStr(dr("name") & "").Replace("'", "''") & "'," & strValues & ")"

                    SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, sumstr)
                End If

            Next
            Dim selpath As String
            ' Descending treecode within a sortid puts deeper codes such as "00010001" before
            ' their prefix "0001". Children are therefore summed before their own parent is
            ' summed.
            selpath = "select treecode,treeid,sortid from #T order by sortid ,treecode desc"
            Dim sotreecode As DataTable = SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, selpath).Tables(0)
            For i = 0 To sotreecode.Rows.Count - 1
                ' The query only tests whether the row has any descendant with the same sortid.
                ' Leaf rows keep the values they were inserted with.
                Dim greestr As String = "SELECT TOP 1 TreeId " & _
                        vbTab & "FROM #T " & _
                        "WHERE TreeCode<>'" & sotreecode.Rows(i)("treecode") & "' AND LEFT(TreeCode," & CStr(CStr(sotreecode.Rows(i)("treecode")).Trim.Length) & ")='" & sotreecode.Rows(i)("treecode") & "' and sortid =" & sotreecode.Rows(i)("sortid") & ""
                Dim dtgreestr As DataTable = SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, greestr).Tables(0)
                If dtgreestr.Rows.Count > 0 Then
                    Try
                        Dim sumupdate As String = "update #T set {0}  where  treeid=" & sotreecode.Rows(i)("treeid")
                        ' Only direct children count: their code starts with the parent's code and
                        ' is exactly four characters longer. For parent "0001" with children
                        ' "00010001" = 5 and "00010002" = 3, the parent's Class0 becomes 8,
                        ' replacing its own inserted value.
                        Dim strOtherPrintCode As String = "SELECT {0} FROM #T WHERE TreeCode<>'" & sotreecode.Rows(i)("treecode") & "' AND LEFT(TreeCode," & CStr(CStr(sotreecode.Rows(i)("treecode")).Trim.Length) & ")='" & sotreecode.Rows(i)("treecode") & "' and len(treecode)=" & (CStr(sotreecode.Rows(i)("treecode")).Trim.Length + 4) & " and sortid =" & sotreecode.Rows(i)("sortid")
                        strOtherPrintCode = String.Format(strOtherPrintCode, selectSql)

                        Dim SumClass As DataTable = SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, strOtherPrintCode).Tables(0)
                        Dim sumUpdateSet As String = ""
                        For j = 0 To UBound(strgljsType)
                            ' Columns of SumClass follow the order of selectSql, so index j is
                            ' Class j. A failure for one parent is swallowed, and that row keeps
                            ' its earlier values.
                            sumUpdateSet = sumUpdateSet & "Class" & j.ToString & "=" & SumClass.Rows(0)(j) & ","
                        Next
                        sumUpdateSet = sumUpdateSet.Remove(sumUpdateSet.Length - 1, 1)
                        sumupdate = String.Format(sumupdate, sumUpdateSet)
                        SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, sumupdate)
                    Catch ex As Exception
                    End Try
                End If
            Next

            strSql = "select b.* from dbo.ProjTable a,#T b where a.typename=-2 and a.treeid=b.treeid   order by b.sortid,b.treecode"
            ' With IsGZ set, only tree rows whose ProjTable typename is -2 are listed; otherwise
            ' every #T row is listed. Both are ordered by the remapped sortid, then treecode.
            If IsGZ = False Then
                strSql = "select b.* from dbo.ProjTable a,#T b where  a.treeid=b.treeid   order by b.sortid,b.treecode"
            End If

            Dim sqlExc As String
            Try
                ' A failure here is swallowed and leaves dtSum unset. The later use inside the
                ' cell-writing Try then fails and shows the message box.
                dtSum = SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, strSql).Tables(0)
            Catch ex As Exception
            End Try

            sqlExc = ""
            Dim sqlGR As String = ""
            Dim sqlQI As String = ""
            Dim sqlQW As String = ""
            Dim sqlQT As String = ""
            ' Each query takes the top-level rows (four-character treecode) of one original
            ' ProjTable sortid. The total line uses only the first such row of each section.
            sqlExc = "select b.* from dbo.ProjTable a,#T b where a.treeid=b.treeid  and  a.sortid=1 and len(a.treecode)=4"
            sqlGR = "select b.* from dbo.ProjTable a,#T b where a.treeid=b.treeid  and  a.sortid=4 and len(a.treecode)=4"
            sqlQI = "select b.* from dbo.ProjTable a,#T b where a.treeid=b.treeid  and  a.sortid=2 and len(a.treecode)=4"
            sqlQW = "select b.* from dbo.ProjTable a,#T b where a.treeid=b.treeid  and  a.sortid=3 and len(a.treecode)=4"
            sqlQT = "select b.* from dbo.ProjTable a,#T b where a.treeid=b.treeid  and  a.sortid=6 and len(a.treecode)=4"

            Try
                dsF = SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, sqlExc).Tables(0)
                dsGR = SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, sqlGR).Tables(0)
            Catch ex As Exception

            End Try
            Try
                dsQI = SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, sqlQI).Tables(0)
                dsQW = SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, sqlQW).Tables(0)
            Catch ex As Exception

            End Try

            Try
                dsQT = SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, sqlQT).Tables(0)
            Catch ex As Exception

            End Try
            Try
                With cell
                    .PrintGetBottomTitle(leaveCount, lastRow)
                    Dim sheetIndex As Short = beginSheetIndex
                    ReportCommon.ReportGetTableProperty(cell, sheetIndex, TItleRowCount, PageRowCount, levelColumn, FieldRow, filed, intNumDigital, True)
                    ' With HeadBeginRow at 0, the head range runs from row 1 to FieldRow. The
                    ' bottom range starts at FieldRow + PageRowCount and ends at TItleRowCount.
                    ReportCommon.ReportFillHeadBotton(_Module, cell, sheetIndex, Nothing, HeadBeginRow * TItleRowCount + 1, HeadBeginRow * TItleRowCount + FieldRow, HeadBeginRow * TItleRowCount + FieldRow + PageRowCount, (HeadBeginRow + 1) * TItleRowCount)

                    If PrintNum > 1 Then
                        ' Extra class columns are inserted after column 3, then row 1 is merged
                        ' across the new width.
                        .InsertCol(3 + 1, PrintNum - 1, sheetIndex)
                        .MergeCells(1, 1, .GetCols(sheetIndex), 1)
                    End If
                    For i = 0 To UBound(strgljsType)


                        Dim strArrayList() As String = CType(strgljsType(i).Split("|"), String())
                        ' Part 0 of each group becomes its column header in row 2.
                        .SetCellString(3 + i, 2, 0, strArrayList(0))

                    Next

                    Dim intNext, intLast As Integer

                    ' Extra rows are inserted when the data rows plus the total line exceed one
                    ' page. For example, with 45 rows and PageRowCount 20: 46 = 2×20 + 6, so 40
                    ' rows are added. With 39 rows: 40 = 2×20 + 0, so 40 − 20 = 20 rows are added.
                    If dtSum.Rows.Count + 1 > PageRowCount Then
                        intNext = 0
                        intLast = 0
                        Dim intAllLine As Integer = 0
                        intLast = Math.DivRem(dtSum.Rows.Count + 1, PageRowCount, intNext)
                        If intNext = 0 Then
                            intAllLine = dtSum.Rows.Count + 1 - PageRowCount
                        Else
                            intAllLine = PageRowCount * intLast
                        End If
                        .InsertRow(FieldRow + 1, intAllLine, sheetIndex)
                    End If
                    Dim currentRow As Integer = FieldRow
                    For Each dr As DataRow In dtSum.Rows
                        Dim rowstr As String = dr("code") & ""
                        ' Under string comparison, codes that fall between "a" and "z", such as
                        ' "b" or "ab", are written as an empty code cell.
                        If rowstr >= "a" And rowstr <= "z" Then
                            rowstr = ""
                        End If
                        .SetCellString(1, currentRow, 0, rowstr)
                        .SetCellString(2, currentRow, 0, dr("name") & "")
                        For j = 0 To UBound(strgljsType)
                            ' Column 5 + j of the row is Class j. Zero values are skipped, and
                            ' nonzero ones go to column 3 + j.
                            If dr(5 + j) <> 0 Then
                                .D(3 + j, currentRow, 0, dr(5 + j))
                            End If
                        Next
                        currentRow = currentRow + 1
                    Next
                    ' The total line follows the last data row. Its values add the first top-level
                    ' row of each section that the chosen type covers; any other type leaves it
                    ' with only the label.
                    .SetCellString(1, currentRow, 0, "")
                    .SetCellString(2, currentRow, 0, "合计")
                    For j = 0 To UBound(strgljsType)
                        If selecttype = 1 Then
                            If dsF.Rows(0)(5 + j) + dsGR.Rows(0)(5 + j) <> 0 Then
                                .D(3 + j, currentRow, 0, dsF.Rows(0)(5 + j) + dsGR.Rows(0)(5 + j))
                            End If
                        ElseIf selecttype = 2 Then
                            If dsQI.Rows(0)(5 + j) + dsQW.Rows(0)(5 + j) <> 0 Then
                                .D(3 + j, currentRow, 0, dsQI.Rows(0)(5 + j) + dsQW.Rows(0)(5 + j))
                            End If
                        ElseIf selecttype = 4 Then
                            If dsQT.Rows(0)(5 + j) <> 0 Then
                                .D(3 + j, currentRow, 0, dsQT.Rows(0)(5 + j))
                            End If
                        ElseIf selecttype = 8 Then
                            If dsF.Rows(0)(5 + j) + dsGR.Rows(0)(5 + j) + dsQI.Rows(0)(5 + j) + dsQW.Rows(0)(5 + j) + dsQT.Rows(0)(5 + j) <> 0 Then
                                .D(3 + j, currentRow, 0, dsF.Rows(0)(5 + j) + dsGR.Rows(0)(5 + j) + dsQI.Rows(0)(5 + j) + dsQW.Rows(0)(5 + j) + dsQT.Rows(0)(5 + j))
                            End If
                        End If
                    Next
                End With

                ' Reached only after every cell write above has succeeded.
                WriteWorkSheet = True

            Catch ex As Exception
                MessageBox.Show("生成报表出现错误，请检查后重新生成！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                WriteWorkSheet = False
            Finally


                ' Runs whether writing succeeded or not. A failure to drop #T is ignored.
                Try
                    SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, "drop table #T")
                Catch ex As Exception
                End Try

            End Try
            Catch
                ' Handles failures raised before the cell-writing block, such as SQL errors while
                ' filling or rolling up #T. It drops #T and rethrows the original exception.
                Try
                    SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, "drop table #T")
                Catch
                End Try
                Throw
            Finally
                ' The progress form opened before the outer Try is closed on every path out of it.
                frmPB.Close()
                frmPB = Nothing
            End Try

            Return WriteWorkSheet
        End If
    End Function


    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            ' True marks this report as having a settings step, which SetReportFormat provides.
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Shows the group setup dialog preloaded with the current option string. It returns True only
    ''' when the result is saved; otherwise it returns the default False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim str As Object
        Dim strInit As String = ""
        Dim sumStyleSetup As New frmSumGljSetup
        sumStyleSetup.lx = 1
        sumStyleSetup.Text = "选择人工"
        sumStyleSetup.txtGlj = "所有人工列表："
        Try
            str = LoadOption()
            strInit = ""
            With sumStyleSetup
                Try
                    If str Is Nothing Then
                    Else
                        strInit = CType(str, String)
                    End If
                Catch ex As Exception
                End Try

                ' The dialog receives the connection and the current option; it is empty when none
                ' has been saved.
                .loadSet(_Module.Connection, strInit)
                .ShowDialog()
                str = .strSetup
                .Dispose()
            End With
        Catch ex As Exception
        End Try
        ' The result is saved when it differs from the initial string, and also when it is
        ' Nothing.
        If str Is Nothing OrElse Not str.Equals(strInit) Then
            SaveOption(str)
            Return True
        End If
    End Function
    ''' <summary>
    ''' Rewrites header rows RowHeadBegin to RowHeadEnd and footer rows RowBottonBegin to
    ''' RowBottonEnd. Each cell's brace placeholder is replaced from price, dtRow or a database
    ''' lookup. Any error stops the scan silently, leaving earlier cells already changed.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal conn As System.Data.SqlClient.SqlConnection, ByVal cell As AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer, ByVal price As Decimal)
        Try
            Dim curRow As Integer
            Dim curCol As Integer
            With cell
                ' When the loop passes the last header row, it jumps straight to the first footer
                ' row, so rows between the two ranges are never touched.
                For curRow = RowHeadBegin To RowBottonEnd
                    If curRow = RowHeadEnd + 1 Then
                        curRow = RowBottonBegin
                    End If
                    ' The last column of the sheet is not scanned.
                    For curCol = 1 To .GetCols(curSheet) - 1
                        Dim strOld As String
                        Dim strLine As String
                        strOld = .GetCellString(curCol, curRow, curSheet) & ""
                        strLine = strOld
                        ' Only the first "{…}" in a cell is handled. Text that does not match one
                        ' of the known placeholders is left as it is.
                        If InStr(strOld, "{") > 0 And InStr(strOld, "}") > 0 And InStr(strOld, "{") < InStr(strOld, "}") Then
                            Dim strReplaceOld As String = strOld.Substring(InStr(strOld, "{") - 1, InStr(strOld, "}") - InStr(strOld, "{") + 1)
                            Dim strNew As Decimal
                            If strReplaceOld.ToUpper = "{PRICE}".ToUpper Then
                                strLine = Replace(strOld, strReplaceOld, price.ToString)
                            ElseIf strReplaceOld.ToUpper = "{PRICE/unitnum}".ToUpper Then
                                ' rationunit divides the price when it is positive. For example,
                                ' price 120 with rationunit 100 gives "1.200", stored in a Decimal
                                ' as 1.2. A zero or non-numeric rationunit leaves the price
                                ' unchanged.
                                strNew = Val(dtRow("rationunit"))
                                If strNew > 0 Then
                                    strNew = Format(price / strNew, "0.000")
                                Else
                                    strNew = price
                                End If
                                strLine = Replace(strOld, strReplaceOld, strNew.ToString)
                            ElseIf strReplaceOld.ToUpper = "{debaseunit}".ToUpper Then
                                Dim rationunit As Decimal = Val(dtRow("rationunit"))
                                Dim strNew2 As String = dtRow("deunit")
                                If rationunit > 0 Then
                                    ' Removes the rationunit number text from deunit. For example,
                                    ' deunit "100m3" with rationunit 100 becomes "m3".
                                    strNew2 = Replace(strNew2, rationunit.ToString, "")
                                End If
                                strLine = Replace(strOld, strReplaceOld, strNew2)
                            ElseIf strReplaceOld.ToUpper = "{deunit}".ToUpper Then
                                ' The field name is the placeholder without its braces, here
                                ' deunit.
                                strLine = Replace(strOld, strReplaceOld, dtRow(strReplaceOld.Substring(1, strReplaceOld.Length - 2)))
                            ElseIf strReplaceOld.ToUpper = "{DECODE}" Then
                                Dim decode As String = Trim(dtRow("rationcode"))
                                Dim strReplaceNew As String = ""
                                ' Codes longer than two characters lose up to two leading
                                ' non-digit characters, checked one at a time. For example,
                                ' "AB123" → "123", "A12" → "12", "ABC12" → "C12"; "AB" is kept as
                                ' it is.
                                If decode.Length > 2 Then
                                    If Not Left(decode, 1) = "0" And Not Left(decode, 1) = "1" And Not Left(decode, 1) = "2" _
                                        And Not Left(decode, 1) = "3" And Not Left(decode, 1) = "4" And Not Left(decode, 1) = "5" _
                                        And Not Left(decode, 1) = "6" And Not Left(decode, 1) = "7" And Not Left(decode, 1) = "8" _
                                         And Not Left(decode, 1) = "9" Then
                                        decode = Right(decode, decode.Length - 1)
                                        If Not Left(decode, 1) = "0" And Not Left(decode, 1) = "1" And Not Left(decode, 1) = "2" _
                                            And Not Left(decode, 1) = "3" And Not Left(decode, 1) = "4" And Not Left(decode, 1) = "5" _
                                            And Not Left(decode, 1) = "6" And Not Left(decode, 1) = "7" And Not Left(decode, 1) = "8" _
                                             And Not Left(decode, 1) = "9" Then
                                            decode = Right(decode, decode.Length - 1)
                                        End If
                                    End If
                                End If
                                ' The comma added here is removed again below, so the result is
                                ' just the trimmed code.
                                strReplaceNew = strReplaceNew + "," + decode
                                If strReplaceNew.Length > 0 Then
                                    strReplaceNew = Right(strReplaceNew, strReplaceNew.Length - 1)
                                End If
                                strLine = Replace(strOld, strReplaceOld, strReplaceNew)
                            ElseIf strReplaceOld.ToUpper = "{DECODEANDNUM}" Then
                                Dim decode As String
                                Dim strReplaceNew As String = ""
                                ' Lists every ration linked to the row's priceId together with its
                                ' amount.
                                Dim sqlNum As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")

                                Dim dtNum As DataTable = SqlHelper.ExecuteDataset(conn, CommandType.Text, sqlNum).Tables(0)
                                For Each dr3 As DataRow In dtNum.Rows
                                    decode = Trim(dr3(0))
                                    If decode.Length > 2 Then
                                        If Not Left(decode, 1) = "0" And Not Left(decode, 1) = "1" And Not Left(decode, 1) = "2" _
                                            And Not Left(decode, 1) = "3" And Not Left(decode, 1) = "4" And Not Left(decode, 1) = "5" _
                                            And Not Left(decode, 1) = "6" And Not Left(decode, 1) = "7" And Not Left(decode, 1) = "8" _
                                             And Not Left(decode, 1) = "9" Then
                                            decode = Right(decode, decode.Length - 1)
                                            If Not Left(decode, 1) = "0" And Not Left(decode, 1) = "1" And Not Left(decode, 1) = "2" _
                                                And Not Left(decode, 1) = "3" And Not Left(decode, 1) = "4" And Not Left(decode, 1) = "5" _
                                                And Not Left(decode, 1) = "6" And Not Left(decode, 1) = "7" And Not Left(decode, 1) = "8" _
                                                 And Not Left(decode, 1) = "9" Then
                                                decode = Right(decode, decode.Length - 1)
                                            End If
                                        End If
                                    End If
                                    ' Each entry is "code*amount" with the same prefix stripping
                                    ' as {DECODE}. For example, rows (ABX1, 2.5) and (Y22, 1) give
                                    ' "X1*2.5,22*1" once the leading comma is removed.
                                    strReplaceNew = strReplaceNew + "," + decode + "*" + CStr(Val(Trim(dr3(1) & "")))
                                Next
                                If strReplaceNew.Length > 0 Then
                                    strReplaceNew = Right(strReplaceNew, strReplaceNew.Length - 1)
                                End If

                                strLine = Replace(strOld, strReplaceOld, strReplaceNew)
                            End If

                        End If
                        ' A cell is written back only when its text actually changed.
                        If strOld <> strLine Then
                            .SetCellString(curCol, curRow, curSheet, strLine)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Writes columns 1 to ColCount of one sheet row from DtRow, taking the field name for column i
    ''' from strFiled(i). Empty fields, the memo field and any error leave cells unwritten.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital As Integer(), ByVal PriceID As Integer)
        Try
            With cell
                Dim filedName, strField As String
                For i As Integer = 1 To ColCount
                    If strFiled(i).Length > 2 Then
                        ' The first and last characters are stripped to get the field name.
                        ' Entries of two characters or fewer are skipped.
                        filedName = strFiled(i).Substring(1, strFiled(i).Length - 2)
                        If filedName = "memo" Then
                            Continue For
                        End If
                        If Not DtRow(filedName) Is DBNull.Value Then
                            ' Numeric values in columns with a positive digit count are written
                            ' only when greater than zero. Anything else non-empty is written as
                            ' text.
                            If IsNumeric(DtRow(filedName)) And intNumDigital(i) > 0 Then
                                If DtRow(filedName) > 0 Then
                                    Dim doubleNumber As Decimal = DtRow(filedName)
                                    Dim strDigital As String = New String("0", intNumDigital(i))
                                    ' Rounds to the column's digit count. For example, 3.14159
                                    ' with 2 digits becomes "3.14", stored back as 3.14.
                                    doubleNumber = Format(doubleNumber, "#." & strDigital)
                                    .SetCellDouble(i, curRow, curSheet, doubleNumber)
                                End If
                            Else
                                strField = DtRow(filedName)

                                .SetCellString(i, curRow, curSheet, strField)
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
        End Try
    End Function

End Class

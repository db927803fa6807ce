' Builds a main-material quantity summary report: the user picks a set of project table sorts and
' a saved list of material groups, per-item quantities are collected into a session temporary
' table #T, summed up the item tree, and written into a cell-based sheet template. WriteWorkSheet
' reads the option string that SetReportFormat lets the user edit. It is groups joined by "&",
' each "label|x|code*code*…", optionally followed by "#" and a Boolean. Its SQL steps must run in
' order on the module connection: create #T, insert one row per project item, roll children into
' parents, read the rows and top-level totals, fill the sheet, then drop #T. The first five
' columns of #T are fixed, and Class0, Class1, … follow, so index 5+i in every result table is the
' i-th material group. ReportFillHeadBottonOther and FillCellData are standalone helpers that
' replace {…} placeholders and copy row fields into sheet cells.
Option Strict Off
Option Explicit On 
Imports ZalbeRex.DataAccess
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports VbLibrary.DataLayer
Imports System.Data.SqlClient



''' <summary>
''' Materials summary report; the template file and names below identify it to the report framework,
''' and WriteWorkSheet produces its content.
''' </summary>
Public Class ReportMainSumGlj
    Inherits ReportBase
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub


    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "2.7、主要材料量汇总表"
        End Get
    End Property


    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "2、概算附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_主要材料量汇总表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted SQL literal, e.g. it's becomes
    ''' it''s; Nothing or DBNull becomes an empty string through the &amp; concatenation.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As Object) As String
        Return (value & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Reads only the first row; callers pass 5+i so it picks the i-th material group column of a
    ''' top-level row.
    ''' </summary>
    Private Shared Function FirstRowValue(ByVal table As DataTable, ByVal col As Integer) As Decimal
        ' A table without rows counts as zero.
        If table.Rows.Count = 0 Then Return 0
        Return CDec(table.Rows(0)(col))
    End Function

    ''' <summary>
    ''' Returns True when the sheet was filled and False when no material option exists or filling
    ''' failed; the flow is option parse, sort choice, #T build and roll-up, queries, then cell
    ''' output.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Dim dt As DataTable
        Dim dtmain As DataTable
        Dim dtStuff As DataTable
        Dim dtMechinary As DataTable
        Dim dtMainMaterials As DataTable
        Dim dtGLJ As DataTable
        Dim dt1 As DataTable
        ' With no saved option the user is sent to the setup dialog first, and the option is read
        ' again afterwards because that dialog may have saved one.
        Dim loadValue As Object = LoadOption()
        If loadValue Is Nothing Then
            SetReportFormat()
        End If

        Dim bRes As Boolean

        loadValue = LoadOption()
        Dim Only3_4 As Boolean = False
        Dim _tmpStr() As String
        If Not loadValue Is Nothing Then
            Dim strFormulaAndChose As String = CStr(loadValue)
            ' Text after "#" is the flag limiting output to rows whose ProjTable typename is -2;
            ' without "#" the whole string is the group list and the flag stays False.
            Dim strArr() As String = Split(strFormulaAndChose, "#")
            If strArr.Length > 1 Then
                _tmpStr = strArr(0).Split("&")
                Only3_4 = CBool(strArr(1))
            Else
                _tmpStr = strFormulaAndChose.Split("&")
            End If
        Else
            ' Still no option after the setup dialog, so there are no material columns to report.
            Return False
        End If

        Dim strSqlAll As String
        Dim nResult As Integer
        Dim Priceid As Integer

        Dim frms As New frmTableselect

        frms.ShowDialog()

        nResult = 1

        ' The dialog's type chooses which sorts are reported: 1, 2, 4 or 8, mapped to the sortid
        ' lists below.
        nResult = frms.type
        frms.Dispose()
        Dim mCount As Integer
        mCount = _tmpStr.Length
        ' Progress form stays open for the whole run and is closed in the outer Finally.
        Dim frmT As New frmReportPB
        frmT.Show()
        Try

        ' Aftersortid remaps sortid to a display order. For example, sortid 4 becomes 1 and sortid
        ' 1 becomes 2, so sort 4 rows print before sort 1 rows, and Treecode orders items within
        ' each sort. {0} receives the sortid list.
        strSqlAll = " SELECT A.*,B.FeeSortID , [DBO].FUN_GetUnitPreNum(B.unit) unitnum, case c.sortid when 4 then 1 when 1 then 2 when 2 then 4 when 3 then 5 when 6 then 3  when 7 then 7 when 5 then 8 end as Aftersortid  FROM ProjTable A left join  ProjPrice B on  a.PriceID =B.priceID , ProjTablesort c  where   a.sortid=c.sortid and a.sortid in({0}) order by Aftersortid ,A.Treecode "


        ' Only the values 1, 2, 4 and 8 fill the placeholder; each picks the sorts whose totals
        ' are added in the total row at the end.
        If nResult = 1 Then

            strSqlAll = String.Format(strSqlAll, "1,4")

        End If
        If nResult = 2 Then

            strSqlAll = String.Format(strSqlAll, "2,3")

        End If
        If nResult = 4 Then

            strSqlAll = String.Format(strSqlAll, "6")

        End If
        If nResult = 8 Then

            strSqlAll = String.Format(strSqlAll, "1,2,3,4,6")

        End If

        Dim dttemp As DataTable
        dttemp = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSqlAll).Tables(0)

        Dim strSql3 As String
        Dim stbub As String
        Dim stbSelectText As String
        Dim stbSelectName As String
        Dim stbSelecttext2 As String
        strSql3 = ""
        stbub = "delete from  #T"
        stbSelectText = ""
        stbSelectName = ""
        stbSelecttext2 = ""
        ' Builds three column lists, one entry per material group. With two groups they become
        ' "cast(0 …) as Class0,cast(0 …) as Class1", "Class0,Class1" and "sum(Class0) as
        ' Class0,sum(Class1) as Class1"; the trailing comma is then removed.
        For i As Integer = 0 To UBound(_tmpStr)
            stbSelectText = stbSelectText + "cast(0 as decimal(18,2)) as Class" + i.ToString + ","
            stbSelectName = stbSelectName + "Class" + i.ToString + ","
            stbSelecttext2 = stbSelecttext2 + "sum(Class" + i.ToString + ") as Class" + i.ToString + ","

        Next
        stbSelectText = stbSelectText.Remove(stbSelectText.Length - 1, 1)
        stbSelectName = stbSelectName.Remove(stbSelectName.Length - 1, 1)
        stbSelecttext2 = stbSelecttext2.Remove(stbSelecttext2.Length - 1, 1)

        ' SELECT INTO with a one-row literal defines #T's column types, and the delete that
        ' follows empties it. Class columns are decimal(18,2), so quantities are stored rounded to
        ' two places.
        strSql3 = "select 0 as sortid, 0 as treeid ,cast(''as varchar(100)) as treecode ,  cast(''as varchar(100)) as code ,cast(''as varchar(100)) as name , " + stbSelectText + " into #T"

        ' #T is a session-local temporary table, so a leftover from an earlier run on the same
        ' connection is dropped before the SELECT INTO, which would fail if it existed. Every
        ' later #T statement must use this same connection.
        SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, "if object_id('tempdb..#T') is not null drop table #T")
        SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, strSql3)
        SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, stbub)


        frmT.setPB(dttemp.Rows.Count, 0)
        Dim strGlj1 As String
        Dim strGlj() As String
        Dim ArraryGlj() As String
        For Each d1 As DataRow In dttemp.Rows
            ' PBAdd returning True stops the loop; rows already inserted are still rolled up and
            ' reported.
            If frmT.PBAdd(1) Then
                Exit For
            End If

            Priceid = Val(d1("PriceId") & "")


            Dim nProjid As Integer
            Dim Aftersortid As Integer
            nProjid = Val(d1("treeId") & "")
            Aftersortid = Val(d1("Aftersortid") & "")
            ' One quantity per material group, starting at zero; items without a price id keep all
            ' zeros.
            Dim dblGLJ(UBound(_tmpStr)) As Decimal
            If Priceid > 0 Then

                ' The stored procedure returns material rows for this project item, with gljcode
                ' and amount columns read below.
                dtMainMaterials = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "exec PR_Report_TableSumGLj " & nProjid).Tables(0)


                If dtMainMaterials.Rows.Count > 0 Then
                    For x As Integer = 0 To UBound(_tmpStr)
                        dblGLJ(x) = 0
                        strGlj1 = _tmpStr(x)
                        ArraryGlj = strGlj1.Split("|")
                        ' Only groups with exactly three "|" parts are summed; other groups leave
                        ' their column at zero.
                        If UBound(ArraryGlj) = 2 Then
                            strGlj = ArraryGlj(2).Split("*")
                            For j As Short = 0 To UBound(strGlj)
                                Dim strcontent As String
                                With dtMainMaterials
                                    For i As Short = 0 To .Rows.Count - 1
                                        ' Codes match after trimming and uppercasing the row's
                                        ' code and uppercasing the configured code. For codes
                                        ' C1*C2 and rows C1=3, c1=1, C2=2, the group total is 6.
                                        strcontent = Trim(.Rows(i)("gljcode") & "").ToUpper

                                        If strcontent = strGlj(j).ToUpper Then
                                            dblGLJ(x) = dblGLJ(x) + Val(.Rows(i)("amount") & "")

                                        End If
                                    Next
                                End With
                            Next
                        End If
                    Next
                End If

            End If

            ' Items whose price code is one of these four values get no row in #T, so they are
            ' missing from the report.
            If CStr(d1("pricecode")).Trim.Equals("税金") Or CStr(d1("pricecode")).Trim.Equals("价差") Or CStr(d1("pricecode")).Trim.Equals("材料价差") Or CStr(d1("pricecode")).Trim.Equals("价差和税金") Then
                GoTo xxx
            End If
            Dim strSql1 As String
            Dim strValue As String

            strValue = ""
            ' Each quantity is written with its default ToString and joined with commas in Class0,
            ' Class1, … order, matching stbSelectName.
            For i As Integer = 0 To UBound(_tmpStr)
                If dblGLJ(i) = 0 Then
                    dblGLJ(i) = Nothing
                End If

                strValue = strValue & dblGLJ(i).ToString + ","

            Next
            strValue = strValue.Remove(strValue.Length - 1, 1)
            strSql1 = "insert into #T (sortid,treeid,treecode,code,name," & stbSelectName & ")values (" & Aftersortid.ToString & "," & nProjid.ToString & ",'" & SqlText(d1("treecode")) & "','" & SqlText(d1("code")) & "','" & SqlText(d1("name")) & "'," & strValue & ")"
            SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, strSql1)

xxx:
        Next

        Dim strSql2 As String


        Dim dttem As DataTable
        ' Within each sort, descending treecode handles deeper codes such as 00010001 before their
        ' parent 0001, so children already hold their rolled-up sums when the parent is summed.
        strSql2 = "select treecode,treeid,sortid from #T order by sortid ,treecode desc"

        dttem = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql2).Tables(0)
        For i As Integer = 0 To dttem.Rows.Count - 1
            Dim strini As String
            Dim dtpr As DataTable

            ' Finds whether this row has any descendant in the same sort, meaning any other
            ' treecode starting with its code; leaf rows keep the amounts inserted for them.
            strini = "SELECT TOP 1 TreeId " & _
                    vbTab & "FROM #T WHERE TreeCode<>'" & SqlText(dttem.Rows(i)("treecode")) & "' AND LEFT(TreeCode," & CStr(dttem.Rows(i)("treecode")).Trim.Length & ")='" & SqlText(dttem.Rows(i)("treecode")) & "' and sortid =" & dttem.Rows(i)("sortid") & ""
            dtpr = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strini).Tables(0)
            If dtpr.Rows.Count > 0 Then
                Try

                    Dim strSums As String
                    Dim dtsums As DataTable
                    Dim str1 As String

                    strSums = "update #T set {0}  where  treeid=" & dttem.Rows(i)("treeid")
                    ' Sums only direct children: codes four characters longer with this prefix.
                    ' For 0001 that means 00010001, 00010002 and so on, and the sums replace the
                    ' parent's own inserted amounts.
                    str1 = "SELECT {0} FROM #T WHERE TreeCode<>'" & SqlText(dttem.Rows(i)("treecode")) & "' AND LEFT(TreeCode," & CStr(dttem.Rows(i)("treecode")).Trim.Length & ")='" & SqlText(dttem.Rows(i)("treecode")) & "' and len(treecode)=" & CStr(dttem.Rows(i)("treecode")).Trim.Length + 4 & " and sortid =" & dttem.Rows(i)("sortid")

                    str1 = String.Format(str1, stbSelecttext2)
                    dtsums = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, str1).Tables(0)
                    Dim str As String

                    str = ""
                    For j As Integer = 0 To UBound(_tmpStr)
                        ' Builds "Class0=x,Class1=y" from the single summed row. A failure for one
                        ' node is swallowed and only that node's update is skipped.
                        str = str & "Class" & j.ToString & "=" & dtsums.Rows(0)(j) & ","
                    Next
                    str = str.Remove(str.Length - 1, 1)
                    strSums = String.Format(strSums, str)
                    SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, strSums)
                Catch ex As Exception

                End Try
            End If
        Next

        Dim strSqlMain As String

        ' The typename = -2 filter applies only when the option flag is set; otherwise every #T
        ' row joined to ProjTable is printed, ordered by display sort and tree code.
        strSqlMain = "select b.* from dbo.ProjTable a,#T b where a.typename=-2 and a.treeid=b.treeid   order by b.sortid,b.treecode"
        If Only3_4 = False Then
            strSqlMain = "select b.* from dbo.ProjTable a,#T b where  a.treeid=b.treeid   order by b.sortid,b.treecode"
        End If

        Try

            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSqlMain).Tables(0)
        Catch ex As Exception

        End Try


        Dim strSqlStuff As String
        Dim strSqlMechainrary As String
        Dim strSqlJR As String
        Dim strSlqgz As String
        Dim strSlqqt As String
        strSqlStuff = ""
        strSqlMechainrary = ""
        strSqlJR = ""
        strSlqgz = ""
        strSlqqt = ""
        ' Each query returns the rows for top-level items (four-character treecodes) of one
        ' sortid, and their first rows give the totals. dtmain holds sortid 1, dtStuff sortid 4,
        ' dt1 sortid 2, dtMechinary sortid 3, and dtGLj sortid 6.
        strSqlStuff = "select b.* from dbo.ProjTable a,#T b where a.treeid=b.treeid  and  a.sortid=1 and len(a.treecode)=4"

        strSqlMechainrary = "select b.* from dbo.ProjTable a,#T b where a.treeid=b.treeid  and  a.sortid=4 and len(a.treecode)=4"
        strSqlJR = "select b.* from dbo.ProjTable a,#T b where a.treeid=b.treeid  and  a.sortid=2 and len(a.treecode)=4"
        strSlqgz = "select b.* from dbo.ProjTable a,#T b where a.treeid=b.treeid  and  a.sortid=3 and len(a.treecode)=4"
        strSlqqt = "select b.* from dbo.ProjTable a,#T b where a.treeid=b.treeid  and  a.sortid=6 and len(a.treecode)=4"

        Try

            dtmain = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSqlStuff).Tables(0)
            dtStuff = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSqlMechainrary).Tables(0)
        Catch ex As Exception

        End Try

        Try

            dt1 = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSqlJR).Tables(0)
            dtMechinary = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSlqgz).Tables(0)
        Catch ex As Exception

        End Try
        Try

            dtGLj = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSlqqt).Tables(0)
        Catch ex As Exception

        End Try

        Try
            With cell
                Dim rowBottomTmp As Short
                Dim colBottomTmp As Short

                ' Reads the template's layout before writing. RowHeadBeginTmp is never assigned
                ' and stays 0, so the head and bottom areas filled are those of the first page:
                ' rows 1 to rowHeadTmp and rowHeadTmp+RowBodyCountTmp to RowCountTmp.
                .PrintGetBottomTitle(rowBottomTmp, colBottomTmp)
                Dim curSheet As Short
                curSheet = beginSheetIndex

                Dim RowHeadBeginTmp As Integer
                Dim RowCountTmp As Integer
                Dim RowBodyCountTmp As Integer
                Dim colCountTmp As Integer
                Dim rowHeadTmp As Integer
                Dim strFieldTmp() As String
                Dim intDigitalTmp() As Integer
                Dim n As Integer = 1
                ReportCommon.ReportGetTableProperty(cell, curSheet, RowCountTmp, RowBodyCountTmp, colCountTmp, rowHeadTmp, strFieldTmp, intDigitalTmp, True)
                ReportCommon.ReportFillHeadBotton(_module, cell, curSheet, Nothing, RowHeadBeginTmp * RowCountTmp + 1, RowHeadBeginTmp * RowCountTmp + rowHeadTmp, RowHeadBeginTmp * RowCountTmp + rowHeadTmp + RowBodyCountTmp, (RowHeadBeginTmp + 1) * RowCountTmp)


                ' The template holds one quantity column. mCount-1 more are inserted so each group
                ' gets a column from column 3 onward, and the title row is merged across the new
                ' width.
                If mCount > 1 Then
                    .InsertCol(4, mCount - 1, curSheet)
                    .MergeCells(1, 1, .GetCols(curSheet), 1)
                End If

                ' Group labels, the text before the first "|", go into header row 2, one per
                ' column starting at column 3.
                For i As Integer = 0 To UBound(_tmpStr)
                    strGlj1 = _tmpStr(i)
                    ArraryGlj = strGlj1.Split("|")
                    .SetCellString(3 + i, 2, 0, ArraryGlj(0))
                Next
                ' Inserts extra body rows when the data rows plus the total row exceed one page
                ' body. With 20 body rows, 45 lines gives DivRem 2 remainder 5, so 40 rows are
                ' inserted; 40 lines gives remainder 0, so 40-20 = 20 rows are inserted.
                If (dt.Rows.Count + 1) > RowBodyCountTmp Then
                    Dim divrem As Integer
                    Dim divrem1 As Integer
                    Dim divrem2 As Integer
                    divrem2 = 0
                    divrem1 = 0
                    divrem = 0

                    divrem1 = Math.DivRem(dt.Rows.Count + 1, RowBodyCountTmp, divrem2)
                    If divrem2 = 0 Then
                        divrem = dt.Rows.Count + 1 - RowBodyCountTmp
                    Else
                        divrem = RowBodyCountTmp * divrem1
                    End If

                    .InsertRow(rowHeadTmp + 1, divrem, curSheet)
                End If
                Dim rowBeginTemp As Integer
                rowBeginTemp = rowHeadTmp

                ' Writing starts at row rowHeadTmp, one sheet row per #T row in the query's order.
                For Each dtItem As DataRow In dt.Rows

                    Dim strCode As String
                    strCode = dtItem("code") & ""
                    ' Codes that compare as strings between "a" and "z", such as "a" or "b2", are
                    ' shown blank.
                    If strCode >= "a" And strCode <= "z" Then

                        strCode = ""
                    End If

                    .SetCellString(1, rowBeginTemp, 0, strCode)
                    .SetCellString(2, rowBeginTemp, 0, dtItem("name") & "")
                    For i As Integer = 0 To UBound(_tmpStr)

                        ' Zero quantities leave their cell empty, and column 5+i of the row feeds
                        ' sheet column 3+i.
                        If dtItem(5 + i) <> 0 Then
                            .D(3 + i, rowBeginTemp, 0, dtItem(5 + i))
                        End If


                    Next
                    rowBeginTemp = rowBeginTemp + 1

                Next
                ' The total row follows the last data row. It adds the first top-level row of each
                ' sort chosen by nResult, matching the sortid lists used in the first query, and a
                ' zero total leaves its cell empty.
                .SetCellString(1, rowBeginTemp, 0, "")
                .SetCellString(2, rowBeginTemp, 0, "合计")
                For i As Integer = 0 To UBound(_tmpStr)
                    If nResult = 1 Then
                        If FirstRowValue(dtmain, 5 + i) + FirstRowValue(dtStuff, 5 + i) <> 0 Then
                            .D(3 + i, rowBeginTemp, 0, FirstRowValue(dtmain, 5 + i) + FirstRowValue(dtStuff, 5 + i))
                        End If

                    ElseIf nResult = 2 Then
                        If FirstRowValue(dt1, 5 + i) + FirstRowValue(dtMechinary, 5 + i) <> 0 Then
                            .D(3 + i, rowBeginTemp, 0, FirstRowValue(dt1, 5 + i) + FirstRowValue(dtMechinary, 5 + i))
                        End If
                    ElseIf nResult = 4 Then
                        If FirstRowValue(dtGLj, 5 + i) <> 0 Then
                            .D(3 + i, rowBeginTemp, 0, FirstRowValue(dtGLj, 5 + i))
                        End If
                    ElseIf nResult = 8 Then
                        If FirstRowValue(dtmain, 5 + i) + FirstRowValue(dtStuff, 5 + i) + FirstRowValue(dt1, 5 + i) + FirstRowValue(dtMechinary, 5 + i) + FirstRowValue(dtGLj, 5 + i) <> 0 Then
                            .D(3 + i, rowBeginTemp, 0, FirstRowValue(dtmain, 5 + i) + FirstRowValue(dtStuff, 5 + i) + FirstRowValue(dt1, 5 + i) + FirstRowValue(dtMechinary, 5 + i) + FirstRowValue(dtGLj, 5 + i))
                        End If
                    End If

                Next

            End With

            bRes = True

        Catch ex As Exception
            ' Any failure while filling cells shows a message and makes the method return False,
            ' and #T is still dropped in the Finally below.
            System.Windows.Forms.MessageBox.Show("生成报表出现错误，请检查后重新生成！", "提示", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            bRes = False

        Finally
            Try

                ' Drops the session table so the next run can recreate it; a failure here is
                ' ignored.
                SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, "drop table #T")
            Catch ex As Exception

            End Try
        End Try

        Finally
            ' The progress form closes on every path after the Try starts, including the early
            ' loop exit.
            frmT.Close()
            frmT = Nothing
        End Try

        Return bRes
    End Function

    ''' <summary>
    ''' Always True, so the framework treats this report as needing the material setup that
    ''' SetReportFormat provides.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows the material selection dialog preloaded with the saved option and saves the result
    ''' when it changed. It returns True after saving; otherwise it falls through to the default
    ''' False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim loadValue As Object
        Dim glj As String = ""
        Dim frmsetup As New frmSumGljSetup
        frmsetup.lx = 2
        frmsetup.Text = "选择材料"
        frmsetup.txtGlj = "所有材料列表："

        Try
            loadValue = LoadOption()
            glj = ""
            With frmsetup
                Try
                    If loadValue Is Nothing Then

                    Else
                        glj = CStr(loadValue)
                    End If
                Catch ex As Exception

                End Try

                ' loadSet gets the current option text, or an empty string when none is saved, and
                ' strSetup holds the user's result after the dialog closes.
                .loadSet(_module.Connection, glj)
                .ShowDialog()
                loadValue = .strSetup
                .Dispose()
            End With

        Catch ex As Exception

        End Try
        ' A Nothing result is also passed to SaveOption. An unchanged string is not saved again.
        If loadValue Is Nothing OrElse loadValue.Equals(glj) = False Then
            SaveOption(loadValue)
            Return True
        End If
    End Function

        ''' <summary>
        ''' Replaces {…} placeholders in the head and bottom rows of a sheet with the price and
        ''' fields of dtRow; any error stops the remaining replacements without notice.
        ''' </summary>
        Public Shared Function ReportFillHeadBottonOther(ByVal conn As System.Data.SqlClient.SqlConnection, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer, ByVal price As Decimal)
        Try
            With cell
                For i As Integer = RowHeadBegin To RowBottonEnd
                    ' Jumps from the end of the head block to the start of the bottom block,
                    ' skipping body rows. With a head of 1–3 and a bottom of 25–27, i runs 1, 2,
                    ' 3, 25, 26, 27.
                    If i = RowHeadEnd + 1 Then
                        i = RowBottonBegin
                    End If
                    For j As Integer = 1 To .GetCols(curSheet) - 1
                        Dim strCell As String
                        Dim strTmp As String, strF As String

                        strCell = .GetCellString(j, i, curSheet) & ""
                        strTmp = strCell
                        '报表模板中的标记指令
                        If InStr(strCell, "{") > 0 And InStr(strCell, "}") > 0 And InStr(strCell, "{") < InStr(strCell, "}") Then
                            ' Takes the first {…} token in the cell, braces included, and matches
                            ' it case-insensitively; any later token in the same cell is left as
                            ' is.
                            strF = strCell.Substring(InStr(strCell, "{") - 1, InStr(strCell, "}") - InStr(strCell, "{") + 1)
                            If strF.ToUpper = "{PRICE}".ToUpper Then
                                strCell = Replace(strCell, strF, price.ToString)
                            ElseIf strF.ToUpper = "{PRICE/unitnum}".ToUpper Then
                                Dim intnum As Decimal
                                intnum = Val(dtRow("rationunit"))
                                If intnum > 0 Then
                                    intnum = Format(price / intnum, "0.000")
                                Else
                                    intnum = price
                                End If
                                strCell = Replace(strCell, strF, intnum.ToString)
                            ElseIf strF.ToUpper = "{debaseunit}".ToUpper Then
                                Dim intnum As Decimal
                                Dim strdeunit As String
                                intnum = Val(dtRow("rationunit"))
                                strdeunit = dtRow("deunit")
                                If intnum > 0 Then
                                    strdeunit = Replace(strdeunit, intnum.ToString, "")
                                End If
                                strCell = Replace(strCell, strF, strdeunit)
                            ElseIf strF.ToUpper = "{deunit}".ToUpper Then
                                strCell = Replace(strCell, strF, dtRow(strF.Substring(1, strF.Length - 2)))
                            ElseIf strF.ToUpper = "{DECODE}" Then

                                ' Drops up to two leading non-digit characters from codes longer
                                ' than two characters: "AB123" becomes "123", "A12" becomes "12",
                                ' and "12" is unchanged.
                                Dim rationcode As String
                                Dim rationcodestr As String
                                rationcode = Trim(dtRow("rationcode"))
                                If rationcode.Length > 2 Then
                                    If Not Left(rationcode, 1) = "0" And Not Left(rationcode, 1) = "1" And Not Left(rationcode, 1) = "2" And Not Left(rationcode, 1) = "3" And Not Left(rationcode, 1) = "4" And Not Left(rationcode, 1) = "5" And Not Left(rationcode, 1) = "6" And Not Left(rationcode, 1) = "7" And Not Left(rationcode, 1) = "8" And Not Left(rationcode, 1) = "9" Then
                                        rationcode = Right(rationcode, rationcode.Length - 1)
                                        If Not Left(rationcode, 1) = "0" And Not Left(rationcode, 1) = "1" And Not Left(rationcode, 1) = "2" And Not Left(rationcode, 1) = "3" And Not Left(rationcode, 1) = "4" And Not Left(rationcode, 1) = "5" And Not Left(rationcode, 1) = "6" And Not Left(rationcode, 1) = "7" And Not Left(rationcode, 1) = "8" And Not Left(rationcode, 1) = "9" Then
                                            rationcode = Right(rationcode, rationcode.Length - 1)
                                        End If
                                    End If
                                End If
                                ' The leading comma from the join is removed, leaving just the one
                                ' code.
                                rationcodestr = rationcodestr + "," + rationcode
                                If rationcodestr.StartsWith(",") Then
                                    rationcodestr = Right(rationcodestr, rationcodestr.Length - 1)

                                End If

                                strCell = Replace(strCell, strF, rationcodestr)


                            ElseIf strF.ToUpper = "{DECODEANDNUM}" Then
                                Dim strsql As String

                                ' Lists every ration linked to the row's price id with its amount.
                                strsql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                Dim dtTemp As DataTable
                                dtTemp = SqlHelper.ExecuteDataset(conn, CommandType.Text, strsql).Tables(0)
                                Dim strTempGlj As String = ""
                                Dim strTempGlj1 As String
                                For Each drTemp As DataRow In dtTemp.Rows
                                    strTempGlj1 = Trim(drTemp(0))
                                    If strTempGlj1.Length > 2 Then
                                        If Not Left(strTempGlj1, 1) = "0" And Not Left(strTempGlj1, 1) = "1" And Not Left(strTempGlj1, 1) = "2" And Not Left(strTempGlj1, 1) = "3" And Not Left(strTempGlj1, 1) = "4" And Not Left(strTempGlj1, 1) = "5" And Not Left(strTempGlj1, 1) = "6" And Not Left(strTempGlj1, 1) = "7" And Not Left(strTempGlj1, 1) = "8" And Not Left(strTempGlj1, 1) = "9" Then
                                            strTempGlj1 = Right(strTempGlj1, strTempGlj1.Length - 1)
                                            If Not Left(strTempGlj1, 1) = "0" And Not Left(strTempGlj1, 1) = "1" And Not Left(strTempGlj1, 1) = "2" And Not Left(strTempGlj1, 1) = "3" And Not Left(strTempGlj1, 1) = "4" And Not Left(strTempGlj1, 1) = "5" And Not Left(strTempGlj1, 1) = "6" And Not Left(strTempGlj1, 1) = "7" And Not Left(strTempGlj1, 1) = "8" And Not Left(strTempGlj1, 1) = "9" Then
                                                strTempGlj1 = Right(strTempGlj1, strTempGlj1.Length - 1)
                                            End If
                                        End If
                                    End If
                                    ' Each entry is the code, stripped as above, followed by "*"
                                    ' and its amount. Rows ("A101", 2.5) and ("B20", 1) give
                                    ' "101*2.5,20*1".
                                    strTempGlj = strTempGlj & "," & strTempGlj1 & "*" & CStr(Val(Trim(drTemp(1) & "")))
                                Next
                                If strTempGlj.Length > 0 Then
                                    strTempGlj = Right(strTempGlj, strTempGlj.Length - 1)
                                End If
                                strCell = Replace(strCell, strF, strTempGlj)

                            End If

                        End If

                        ' Writes back only cells whose text changed.
                        If strTmp <> strCell Then

                            .SetCellString(j, i, curSheet, strCell)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Copies one data row into sheet row curRow. strFiled(j) names the field for column j in
    ''' braces, and intNumDigital(j) gives its decimal places.
    ''' </summary>
    Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)

        Try
            Dim fieldName As String
            With cell

                ' Column 0 is the sequence column and is not filled here.
                For j As Integer = 1 To ColCount  '下标从一开始（不包含序号列）
                    If strFiled(j).Length > 2 Then


                        ' Strips the braces: "{name}" becomes "name". Names of two characters or
                        ' fewer, the memo field, and DBNull values leave the cell untouched.
                        fieldName = strFiled(j).Substring(1, strFiled(j).Length - 2)
                        If fieldName = "memo" Then
                            Continue For
                        End If

                        If DtRow(fieldName) IsNot DBNull.Value Then
                            ' Numeric fields with decimal places set are written as numbers only
                            ' when positive, so zero and negative values leave the cell empty.
                            ' Everything else, including numbers with zero places, is written as
                            ' text.
                            If (IsNumeric(DtRow(fieldName))) And (intNumDigital(j) > 0) Then
                                If DtRow(fieldName) > 0 Then
                                    Dim value As Decimal
                                    Dim strFormat As String
                                    value = DtRow(fieldName)
                                    ' Two places gives the format "#.00", so 3.14159 is written as
                                    ' 3.14.
                                    strFormat = New String("0"c, intNumDigital(j))
                                    value = Format(value, "#." + strFormat)


                                    .SetCellDouble(j, curRow, curSheet, value)
                                End If
                            Else
                                Dim value As String
                                value = DtRow(fieldName)
                                .SetCellString(j, curRow, curSheet, value)
                            End If
                        End If
                    End If
                Next
            End With

        Catch ex As Exception

        End Try

    End Function

End Class

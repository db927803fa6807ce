' Builds a summary table of selected GLJ entries and fee items for building-works prices, one row
' per price-table node plus subtotal rows, and writes it into a Cell spreadsheet control.
' SetReportFormat asks the user for the entries through two dialogs and saves them as one option
' string. WriteWorkSheet reads that string back through LoadOption, calling SetReportFormat first
' when nothing is saved. It then fills the session temp table #T price by price, rolls child rows
' up into parents, adds per-type subtotal rows, optionally turns amounts into percentages of the
' row total, and copies the result to the sheet. The two other methods fill header/footer
' placeholders and data cells from DataRows.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports VbLibrary.DataLayer
Imports ZalbeRex.DataAccess.PrjReport
Imports ZalbeRex.Dialog.EngineePrice


Public Class ReportMainSumGlj001
    Inherits ReportBase

#Region "Override_Property"
    ''' <summary>
    ''' The module passed to the base supplies _module, whose Connection every query in this class
    ''' runs on.
    ''' </summary>
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    '报表名称
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.17、概算分类工程权数汇总表(建筑工程)"
        End Get
    End Property
    '报表类型
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    '模板文件名
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_概算分类工程权数汇总表(建筑工程).cll"
        End Get
    End Property

    '填充工作表，如果有多个sheet需要填写，则在这里面写代码实现
    '比如：电力工程中，有些表有10KV、35KV、110KV、220KV四种模板
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        ' Number of data columns on the sheet: arySelect.Length + aryChoose.Length - 1. For 3 GLJ
        ' entries and 2 chosen items this is 4, so 3 columns are inserted into the template
        ' further down.
        Dim intCells As Integer
        ' Any building-works price (pricesort=1) still at FeeSortID -1 stops the report. It
        ' returns True before the progress form exists and before #T is created, so nothing is
        ' written to the sheet.
        Dim orderstr As String = " SELECT  *  from  ProjPrice   where  FeeSortID=-1 and pricesort=1"
        Dim ordertable As DataTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, orderstr).Tables(0)
        If ordertable.Rows.Count > 0 Then
            MessageBox.Show("建筑工程单价中有单价未选择取费,请选择之后重新生成！")
            Return True
        End If
        Dim frmqzpzfx As New FrmQZFX(Me._module)
        frmqzpzfx.ShowDialog()
        frmqzpzfx.Dispose()
        Dim blnPercent As Boolean = True
        ' With no saved option, SetReportFormat prompts for one and saves it. Its return value is
        ' ignored, and the option is loaded again below.
        Dim objSect As Object = LoadOption()
        If objSect Is Nothing Then
            SetReportFormat()
        End If
        Dim blnSubentryPriceReport As Boolean = False
        objSect = LoadOption()
        ' Still no option, for example because nothing was saved, so the report gives up with
        ' False.
        If objSect Is Nothing Then Return False
        Dim strSect As String = objSect
        Dim strGLJ As String
        Dim strOther As String

        Dim arySelect As String()

        ' The option has the form "<GLJ part>^<other part>". The GLJ part is entries joined by
        ' "&", optionally followed by "#<flag>". Each entry is "name|x|code1*code2". Only entries
        ' that split into exactly three "|" parts get amounts. The third part lists the matched
        ' gljcodes.
        strGLJ = strSect.Split("^")(0)
        Dim aryAA As String() = Split(strGLJ, "#")
        If aryAA.Length > 1 Then
            arySelect = aryAA(0).Split("&")
            ' Implicit String-to-Boolean conversion. Text that is neither a Boolean nor a number
            ' throws here, outside any Try.
            blnSubentryPriceReport = aryAA(1)
        Else
            arySelect = strGLJ.Split("&")
        End If
        ' The other part is a comma list matched by name against the price-analysis rows. An
        ' option without "^" throws at this index.
        strOther = CStr(objSect).Split("^")(1)
        Dim aryChoose As String() = strOther.Split(",")
        intCells = arySelect.Length + aryChoose.Length - 1
        ' blnPercent decides the later step: True turns every ClassN column into a percentage of
        ' total, False keeps amounts and only fills the remainder column.
        Dim shp As New frmTablePercent
        shp.ShowDialog()
        blnPercent = shp.blnPercent
        shp.Dispose()
        ' Progress form. PBAdd returning True ends the price loop early. The outer Finally closes
        ' it on every path after this point.
        Dim pb As New frmReportPB()
        pb.Show()
        Try
        '从套数表中得到费用类型
        Dim strPriceTypeSql As String
        Dim ds As DataSet
        Dim dtable As DataTable
        Dim dtGLJ As DataTable

        ' ProjTable nodes of sortid 1, 4 and 6 with their price's FeeSortID and unit prefix
        ' number. Aftersortid remaps 4→1, 1→2, 6→3, so the rows come in the order sort 4, then 1,
        ' then 6, each by tree code.
        strPriceTypeSql = " SELECT A.*,B.FeeSortID ,"
        strPriceTypeSql = strPriceTypeSql + " [DBO].FUN_GetUnitPreNum(B.unit) unitnum,"
        strPriceTypeSql = strPriceTypeSql + " case c.sortid when 4 then 1 when 1 then 2 when 2 then 4 when 3 then 5 when 6 then 3 "
        strPriceTypeSql = strPriceTypeSql + " when 7 then 7 when 5 then 8 end as Aftersortid "
        strPriceTypeSql = strPriceTypeSql + " FROM ProjTable A left join  ProjPrice B on  a.PriceID =B.priceID , ProjTablesort c "
        strPriceTypeSql = strPriceTypeSql + " where  a.sortid=c.sortid and a.sortid in(1,4,6) order by Aftersortid ,A.Treecode "

        dtable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strPriceTypeSql).Tables(0)
        '取运输保险费是工料机价格的比例的工料机编码
        Dim strGLJYSL As String = ""
        Dim strGLJYS As String
        ' Two queries in one batch give two result tables. If both item names exist, "原价" wins
        ' because it is checked second. If neither exists, dtGLJ is never loaded and strGLJYSL
        ' stays "", which skips the freight split at the match step.
        strGLJYS = " select  * from dbo.PriceMaterialCalFormula where ItemName ='材料原价'  select  * from dbo.PriceMaterialCalFormula where ItemName ='原价'"
        ds = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strGLJYS)
        If ds.Tables(0).Rows.Count > 0 Then
            strGLJYSL = "材料原价"
        End If
        If ds.Tables(1).Rows.Count > 0 Then
            strGLJYSL = "原价"
        End If
        If strGLJYSL = "材料原价" Then
            dtGLJ = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, Resource.Items("ComputPercent_CYPrice")).Tables(0)
        End If
        If strGLJYSL = "原价" Then
            dtGLJ = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, Resource.Items("ComputPercent_YPrice")).Tables(0)
        End If


        Dim projSelect As String = ""
        Dim delsql As String = "delete from  #T"
        Dim strColumn As String = ""
        Dim strColumn2 As String = ""
        Dim strClassSum As String = ""
        Dim otherlast As String = ""
        Dim Last1 As String = ""
        Dim Other As String = ""
        Dim strSumSql As String
        Dim dt As DataTable
        Dim Sqlstr As String

        ' Builds three matching lists over Class0..ClassN: typed zero columns for SELECT INTO,
        ' bare names for INSERT, and SUM expressions for roll-ups. GLJ entries take Class0..ClassK
        ' and chosen items follow. With 3 GLJ entries and 2 items, the items are Class3 and
        ' Class4.
        For intSel As Integer = 0 To UBound(arySelect)
            strColumn = strColumn + "cast(0 as decimal(18,2)) as Class" + intSel.ToString + ","
            strColumn2 = strColumn2 + "Class" + intSel.ToString + ","
            strClassSum = strClassSum + "sum(Class" + intSel.ToString + ") as Class" + intSel.ToString + ","
            ' otherlast records the column of the entry named "其他材料". Later it receives the
            ' remainder of the row.
            If arySelect(intSel).Split("|")(0) = "其他材料" Then
                otherlast = "Class" + intSel.ToString
            End If
        Next
        For intSel As Integer = UBound(arySelect) + 1 To UBound(arySelect) + 1 + UBound(aryChoose)
            strColumn = strColumn + "cast(0 as decimal(18,2)) as Class" + intSel.ToString + ","
            strColumn2 = strColumn2 + "Class" + intSel.ToString + ","
            strClassSum = strClassSum + "sum(Class" + intSel.ToString + ") as Class" + intSel.ToString + ","
            ' Last1 records the column of the chosen item "合计". In percent mode it is forced to
            ' 100.
            If aryChoose(intSel - UBound(arySelect) - 1) = "合计" Then
                Last1 = "Class" + intSel.ToString
            End If
        Next
        Other = "Class" + (UBound(arySelect) + 1).ToString
        strColumn = strColumn.Remove(strColumn.Length - 1, 1)
        strColumn2 = strColumn2.Remove(strColumn2.Length - 1, 1)
        strClassSum = strClassSum.Remove(strClassSum.Length - 1, 1)
        ' #T lives for the session. A leftover from an earlier run on this connection would make
        ' SELECT INTO fail, so it is dropped first and a missing table is ignored.
        Try
            SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, "drop table #T")
        Catch ex As Exception

        End Try
        ' SELECT INTO without FROM creates #T with one row that the following delete removes. The
        ' column order matters: sortid, treeid, treecode, code, name, Class0..ClassN, total,
        ' TypeName. Class i is therefore read later as position i + 5.
        projSelect = "select 0 as sortid, 0 as treeid ,cast(''as varchar(100)) as treecode ,  cast(''as varchar(100)) as code ,cast(''as varchar(100)) as name , " + strColumn + ",cast(0 as decimal(18,2)) as total ,-1 as TypeName  into #T"
        SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, projSelect)
        SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, delsql)
        pb.setPB(dtable.Rows.Count, 0)
        Dim dtReport As DataTable
        Dim dtReport2 As DataTable
        For Each drPrice As DataRow In dtable.Rows
            If pb.PBAdd(1) Then
                Exit For
            End If
            ' Appending "" before Val turns a DBNull into 0, so nodes without a linked price get
            ' PriceId 0 and skip the amount step.
            Dim intPriceId As Integer = CInt(Val(drPrice("PriceId") & ""))
            Dim intTreeId As Integer = CInt(Val(drPrice("treeId") & ""))
            Dim intSortId As Integer = CInt(Val(drPrice("Aftersortid") & ""))
            Dim intFeeSortId As Integer = CInt(Val(drPrice("FeesortId") & ""))
            Dim intUnitNum As Integer = CInt(Val(drPrice("unitNum") & ""))
            Dim decAmount As Decimal = CDec(drPrice("amount"))
            Dim intTypeName As Integer = CInt(Val(drPrice("typename") & ""))
            ' Per-node buffers. decGLJ holds each GLJ entry's amount net of freight, decDrive the
            ' freight share split off from it, and decOther the amount of each chosen item.
            Dim decGLJ(UBound(arySelect)) As Decimal
            Dim decDrive(UBound(arySelect)) As Decimal
            Dim decOther(UBound(aryChoose)) As Decimal
            If intPriceId > 0 Then
                ' Each entry's codes are compared case-insensitively with the trimmed gljcode of
                ' every row. Each match adds amount*Price. When dtGLJ has a DriveFeePer for the
                ' code, that share goes to decDrive. For example, amount 2 × price 50 = 100 with
                ' DriveFeePer 0.05 gives decGLJ +95 and decDrive +5.
                Dim dtSum As DataTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, "exec PR_Report_TableSumGLj " & intTreeId).Tables(0)
                If dtSum.Rows.Count > 0 Then
                    For intSel As Integer = 0 To UBound(arySelect)
                        decGLJ(intSel) = 0
                        Dim aryGLJ As String() = arySelect(intSel).Split("|")
                        If UBound(aryGLJ) = 2 Then
                            Dim aryCode As String() = aryGLJ(2).Split("*")
                            For intCode As Short = 0 To UBound(aryCode)
                                With dtSum
                                    For intRow As Short = 0 To dtSum.Rows.Count - 1
                                        If Trim(.Rows(intRow)("gljcode") & "").ToUpper = aryCode(intCode).ToUpper Then
                                            If strGLJYSL <> "" Then
                                                Dim dvGLJ As DataView = dtGLJ.DefaultView
                                                ' Single quotes in the code are doubled so the
                                                ' RowFilter literal stays intact.
                                                dvGLJ.RowFilter = String.Format("gljcode='{0}'", Replace(aryCode(intCode), "'", "''"))
                                                If dvGLJ.Count > 0 Then
                                                    Dim dblDrivePer As Double = dvGLJ(0)("DriveFeePer")
                                                    decGLJ(intSel) = decGLJ(intSel) + Val(.Rows(intRow)("amount") * .Rows(intRow)("Price") & "") * (1 - dblDrivePer)
                                                    decDrive(intSel) = decDrive(intSel) + Val(.Rows(intRow)("amount") * .Rows(intRow)("Price") & "") * dblDrivePer
                                                Else
                                                    decGLJ(intSel) = decGLJ(intSel) + Val(.Rows(intRow)("amount") * .Rows(intRow)("Price") & "")
                                                End If
                                            Else
                                                decGLJ(intSel) = decGLJ(intSel) + Val(.Rows(intRow)("amount") * .Rows(intRow)("Price") & "")
                                            End If
                                        End If
                                    Next
                                End With
                            Next
                        End If
                    Next
                End If
                ' Builds the price-analysis table for this price. Each chosen item takes the total
                ' of the dtReport row with the same name, scaled to the node amount as total /
                ' unitnum × amount. For example, 500 / 100 × 20 = 100. When several rows share a
                ' name, the last one wins.
                Dim htParam As New Hashtable()
                Dim priceReport As New PriceAbalyseReport()
                priceReport.TheModule = Me._module
                priceReport.FeeSortID = intFeeSortId
                priceReport.GenPriceReportTable(intPriceId, dtReport, dtReport2, htParam)
                If dtReport.Rows.Count > 0 Then
                    For intChoose As Integer = 0 To UBound(aryChoose)
                        decOther(intChoose) = 0
                        Dim strChoose As String = aryChoose(intChoose)
                        For intReportRow As Integer = 0 To dtReport.Rows.Count - 1
                            If strChoose = dtReport.Rows(intReportRow)("name") Then
                                decOther(intChoose) = dtReport.Rows(intReportRow)("total") / intUnitNum * decAmount
                            End If
                        Next
                    Next
                End If
            End If
            ' Nodes whose pricecode is one of these tax or price-difference codes get no row in
            ' #T, so they stay out of every roll-up and subtotal.
            If Not (CStr(drPrice("pricecode")).Trim.Equals("税金") Or CStr(drPrice("pricecode")).Trim.Equals("价差") Or CStr(drPrice("pricecode")).Trim.Equals("材料价差") Or CStr(drPrice("pricecode")).Trim.Equals("价差和税金")) Then
                Dim strValues As String = ""
                Dim decDriveSum As Decimal = 0
                ' The freight shares of all entries are summed. This sum is written into the
                ' column of the entry named "运杂费" instead of that entry's own decGLJ.
                For intSel As Integer = 0 To UBound(arySelect)
                    If decDrive(intSel) = 0 Then
                        decDrive(intSel) = 0
                    End If
                    decDriveSum = decDriveSum + decDrive(intSel)
                Next
                For intSel As Integer = 0 To UBound(arySelect)
                    If decGLJ(intSel) = 0 Then
                        decGLJ(intSel) = 0
                    End If
                    If arySelect(intSel).Split("|")(0) = "运杂费" Then
                        strValues = strValues + decDriveSum.ToString + ","
                    Else
                        strValues = strValues + decGLJ(intSel).ToString + ","
                    End If
                Next
                For intChoose As Integer = 0 To UBound(aryChoose)
                    If decOther(intChoose) = 0 Then
                        decOther(intChoose) = 0
                    End If
                    strValues = strValues + decOther(intChoose).ToString + ","
                Next
                strValues = strValues.Remove(strValues.Length - 1, 1)
                ' Total is scaled by the project's CalcluteUnit. The Class values are inserted
                ' unscaled.
                Dim decTotal As Decimal = drPrice("total") * Me._module.m_PrjProperty.CalcluteUnit
                Dim strInsert As String = "insert into #T (sortid,treeid,typename,treecode,code,name," + strColumn2 + ",total )values (" + intSortId.ToString + "," + intTreeId.ToString + "," + intTypeName.ToString + ",'" & (drPrice("treecode") & "").Replace("'", "''") & "','" & (drPrice("code") & "").Replace("'", "''") & "','" & (drPrice("name") & "").Replace("'", "''") & "'," & strValues & "," & decTotal.ToString & " )"
                SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strInsert)
            End If
        Next

        ' Rows are ordered by sortid and treecode descending, so within a branch longer codes come
        ' first. For example, 00010002 and 00010001 come before 0001. A parent is therefore summed
        ' only after its children hold their own roll-ups. Only the ClassN columns are replaced;
        ' total keeps the node's own value.
        Dim strTreeSql As String = "select treecode,treeid,sortid from #T order by sortid ,treecode desc"
        Dim dtTree As DataTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strTreeSql).Tables(0)
        For intTree As Integer = 0 To dtTree.Rows.Count - 1
            ' Checks whether any descendant exists: same prefix, different code, same sortid. Leaf
            ' nodes keep their inserted values.
            Dim strChildSql As String = "SELECT TOP 1 TreeId " & vbTab & "FROM #T WHERE TreeCode<>'" & (dtTree.Rows(intTree)("treecode") & "").Replace("'", "''") & "' AND LEFT(TreeCode," & CStr(dtTree.Rows(intTree)("treecode")).Trim.Length & ")='" & (dtTree.Rows(intTree)("treecode") & "").Replace("'", "''") & "' and sortid =" & dtTree.Rows(intTree)("sortid") & ""
            Dim dtChild As DataTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strChildSql).Tables(0)
            If dtChild.Rows.Count > 0 Then
                Try
                    Dim strUpdateSql As String = "update #T set {0}  where  treeid=" & dtTree.Rows(intTree)("treeid")
                    ' Sums only direct children, whose code is exactly 4 characters longer than
                    ' the parent's. A failure for one node is ignored, and that node keeps its
                    ' values.
                    Dim strSumChildSql As String = "SELECT {0} FROM #T WHERE TreeCode<>'" & (dtTree.Rows(intTree)("treecode") & "").Replace("'", "''") & "' AND LEFT(TreeCode," & CStr(dtTree.Rows(intTree)("treecode")).Trim.Length & ")='" & (dtTree.Rows(intTree)("treecode") & "").Replace("'", "''") & "' and len(treecode)=" & (CStr(dtTree.Rows(intTree)("treecode")).Trim.Length + 4) & " and sortid =" & dtTree.Rows(intTree)("sortid")
                    strSumChildSql = String.Format(strSumChildSql, strClassSum)
                    Dim dtSumChild As DataTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSumChildSql).Tables(0)
                    Dim strSet As String = ""
                    For intCol As Integer = 0 To UBound(arySelect)
                        strSet = strSet & "Class" & intCol.ToString & "=" & dtSumChild.Rows(0)(intCol) & ","
                    Next
                    For intCol As Integer = UBound(arySelect) + 1 To UBound(arySelect) + 1 + UBound(aryChoose)
                        strSet = strSet & "Class" & intCol.ToString & "=" & dtSumChild.Rows(0)(intCol) & ","
                    Next
                    strSet = strSet.Remove(strSet.Length - 1, 1)
                    strUpdateSql = String.Format(strUpdateSql, strSet)
                    SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strUpdateSql)
                Catch ex As Exception

                End Try
            End If
        Next

        ' Subtotal anchors are the rows with typename -2, used only when the option flag asks for
        ' them and such rows exist. Otherwise the anchors are the top-level nodes with 4-character
        ' codes.
        Sqlstr = "select sortid, treeid , treecode , name  from #T where typename=-2 order by sortid, treecode"
        dt = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, Sqlstr).Tables(0)
        If blnSubentryPriceReport = False Or dt.Rows.Count <= 0 Then
            Sqlstr = "select sortid, treeid , treecode , name  from #T where len(treecode)=4 order by sortid, treecode"
            dt = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, Sqlstr).Tables(0)
        End If
        Dim index1 As Integer
        Dim strCode As String
        Dim strTreeId As String
        Dim strSortid As String
        Dim strName As String
        Dim Strsql As String
        For index1 = 0 To dt.Rows.Count - 1


            strCode = dt.Rows(index1)("treecode")
            strTreeId = dt.Rows(index1)("treeid")
            strSortid = dt.Rows(index1)("Sortid")
            strName = dt.Rows(index1)("name")


            ' For each anchor, inserts one row per TypeName. It sums the descendants for which
            ' dbo.FUN_GetIsNode returns 0. The row gets treeid -200, the anchor's treecode, an
            ' empty code, and the PriceType name as its name. Column order follows #T, so A.*
            ' supplies Class0..ClassN, total and TypeName.
            strSumSql = "insert into #T   select {0},{1},'{2}','',B.TypeName,A.* from " _
                         + " (select  " + strClassSum + ",sum(total) as total , TypeName from #T where   TreeCode<>'{2}' AND LEFT(TreeCode,{3})='{2}' and sortid ={0} and   dbo.FUN_GetIsNode({0},treecode)=0   group by TypeName) A ," _
                         + "dbo.PriceType B  where A.TypeName=B.PriceType order by B.smallorder "
            Strsql = String.Format(strSumSql, strSortid, -200, strCode.Replace("'", "''"), strCode.Length)
            SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, Strsql)

        Next
        ' Each ClassN becomes Class*100/total, with 0 when total is 0. For example, 25 of 200
        ' becomes 12.5. "合计" is converted too and then overwritten with 100.
        If blnPercent Then
            Dim strUpdatePercentsql As String = "update  #T set  "
            Dim strPercentsql As String = ""
            Dim i As Integer
            For i = 0 To UBound(arySelect)

                strPercentsql = strPercentsql + String.Concat(" Class", i.ToString, "= case total when 0 then 0 else  Class" + i.ToString, "*100/total end  ,")

            Next
            For i = UBound(arySelect) + 1 To UBound(arySelect) + 1 + UBound(aryChoose)

                strPercentsql = strPercentsql + String.Concat(" Class", i.ToString, "= case total when 0 then 0 else  Class" + i.ToString, "*100/total end  ,")

            Next
            strUpdatePercentsql = strUpdatePercentsql + strPercentsql.Remove(strPercentsql.Length - 1, 1)
            SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strUpdatePercentsql)
            ' Runs only when "合计" is among the chosen items.
            If Last1 <> "" Then

                SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, String.Format("Update #T set  {0}= 100.00", Last1))
            End If
            ' "其他材料" becomes 100 minus every other ClassN except "合计". For example, if the others
            ' add to 92.5, it gets 7.5.
            If otherlast <> "" Then
                Dim UpdatePrivewsumsql As String = ""
                For i = 0 To UBound(arySelect)
                    If "Class" + i.ToString <> otherlast Then
                        UpdatePrivewsumsql += " Class" + i.ToString + "+"

                    End If

                Next
                For i = UBound(arySelect) + 1 To UBound(arySelect) + 1 + UBound(aryChoose)
                    If "Class" + i.ToString <> Last1 Then
                        UpdatePrivewsumsql += " Class" + i.ToString + "+"

                    End If

                Next
                UpdatePrivewsumsql = "update #T set {0}=100-(" + UpdatePrivewsumsql.Remove(UpdatePrivewsumsql.Length - 1, 1) + ")"
                UpdatePrivewsumsql = String.Format(UpdatePrivewsumsql, otherlast)
                SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, UpdatePrivewsumsql)
                ' A negative remainder becomes 0. Exactly 100 on a zero-total row, where the other
                ' columns add to 0, also becomes 0.
                SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, String.Format("Update #T set  {0}=0 where {0}<0 or  ({0}=100 and total=0)", otherlast))
            End If

        Else
            ' Amount mode: "其他材料" becomes total minus every other column except "合计", and a
            ' negative result is clamped to 0. For example, total 1000 with 900 in the other
            ' columns leaves 100.
            If otherlast <> "" Then
                Dim UpdatePrivewsumsql As String = ""
                Dim i As Integer
                For i = 0 To UBound(arySelect)
                    If "Class" + i.ToString <> otherlast Then
                        UpdatePrivewsumsql += " Class" + i.ToString + "+"

                    End If

                Next
                For i = UBound(arySelect) + 1 To UBound(arySelect) + 1 + UBound(aryChoose)
                    If "Class" + i.ToString <> Last1 Then
                        UpdatePrivewsumsql += " Class" + i.ToString + "+"

                    End If

                Next
                UpdatePrivewsumsql = "update #T set {0}=total-(" + UpdatePrivewsumsql.Remove(UpdatePrivewsumsql.Length - 1, 1) + ")"
                UpdatePrivewsumsql = String.Format(UpdatePrivewsumsql, otherlast)
                SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, UpdatePrivewsumsql)
                SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, String.Format("Update #T set  {0}=0 where {0}<0 ", otherlast))
            End If
        End If


        Dim strSelectsql As String
        Dim dtSelect As DataTable
        ' Subentry mode shows the anchors and their -200 subtotal rows. Because treeid*-1 sorts
        ' ascending, each anchor comes before its subtotal rows.
        strSelectsql = "select  *  from  #T   where  (typename=-2 or treeid=-200)    order by sortid, treecode,treeid *-1"
        If blnSubentryPriceReport = False Then

            ' Without subentry mode, the shown rows are those with 4-character codes. That also
            ' includes the subtotal rows under top-level anchors, which carry the anchor's code.
            strSelectsql = "select  *   from  #T   where   len(treecode)=4  order by  sortid,treeid *-1 "
        End If
        Try
            ' If this query fails, dtSelect stays Nothing and the sheet step below fails on it.
            ' That failure is reported through the error message further down.
            dtSelect = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSelectsql).Tables(0)
        Catch ex As Exception

        End Try

        Try
            With cell
                Dim dtsub As DataTable
                Dim endrowHead As Short
                Dim sDown As Short
                ' Rows listed in the extra side columns appended at the end.
                dtsub = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, Resource.Items("SELECT_DSFSSLDetail2")).Tables(0)
                cell.PrintGetBottomTitle(endrowHead, sDown)
                Dim xSheet As Short = beginSheetIndex
                Dim idx As Integer
                Dim intPage As Integer
                '行数
                idx = 1
                Dim iRowHead As Integer '页头行数
                Dim iRow As Integer '总行数
                Dim iCol As Integer '总列数
                Dim iHead As Integer '第一页页头行数

                Dim sKey() As String '关键字(含标题行)

                Dim iKeyRow() As Integer '关键字行
                ' Reads the sheet layout into the locals: rows per page head, body rows per page
                ' (iRow), column count, first-page head rows (iHead), and key rows. The
                ' head/footer fill that follows uses intPage = 0, so it targets the first page.
                ReportCommon.ReportGetTableProperty(cell, xSheet, iRowHead, iRow, iCol, iHead, sKey, iKeyRow, True)

                '填写表头表尾
                ReportCommon.ReportFillHeadBotton(Me._module, cell, xSheet, Nothing, intPage * iRowHead + 1, intPage * iRowHead + iHead, intPage * iRowHead + iHead + iRow, (intPage + 1) * iRowHead)


                ' Widens the template by intCells - 1 columns at column 5, then merges title row 1
                ' and row 3 again across the new width.
                If intCells > 1 Then
                    .InsertCol(5, intCells - 1, xSheet)
                    .MergeCells(1, 1, .GetCols(xSheet), 1)
                    .MergeCells(4, 3, .GetCols(xSheet), 3)
                End If
                Dim i As Integer
                ' Header labels go in row 4: one per GLJ entry starting at column 4, then the
                ' chosen items from index 1 onward in the following columns.
                For i = 0 To UBound(arySelect)

                    Dim aryPer() As String = arySelect(i).Split("|")
                    .SetCellString(4 + i, 4, 0, aryPer(0))
                Next
                For i = 1 To UBound(aryChoose)
                    .SetCellString(4 + UBound(arySelect) + i, 4, 0, aryChoose(i))
                Next

                Dim intTitleExpand As Integer
                ' Inserts body rows when the data needs more than one page. For example, with iRow
                ' 20 and 45 rows needed, DivRem gives 2 remainder 5, so 40 rows are inserted. With
                ' 40 rows needed, the remainder is 0 and 20 rows are inserted.
                If Math.Max(dtSelect.Rows.Count + 1, dtsub.Rows.Count + 1) > iRow Then
                    Dim cell1 As Integer
                    Dim cell2 As Integer
                    Dim cell3 As Integer
                    cell1 = 0
                    cell2 = 0
                    cell3 = 0
                    Dim dblRowCount As Integer
                    dblRowCount = Math.Max(dtSelect.Rows.Count + 1, dtsub.Rows.Count + 1)
                    cell2 = Math.DivRem(dblRowCount, iRow, cell3)
                    If cell3 = 0 Then '行数填充满一页，等于页长，行数不变
                        intTitleExpand = dblRowCount - iRow
                    Else
                        intTitleExpand = iRow * cell2
                    End If
                    .InsertRow(iHead + 1, intTitleExpand, xSheet)
                End If


                ' Writes code, name and total in columns 1–3, starting at row iHead. Class i is
                ' read from position 5 + i, and zero values leave the cell blank.
                Dim myrow As Integer = iHead
                For Each rs As DataRow In dtSelect.Rows
                    .SetCellString(1, myrow, 0, rs("code") & "")
                    .SetCellString(2, myrow, 0, rs("name") & "")
                    .SetCellDouble(3, myrow, 0, rs("total"))
                    For i = 0 To UBound(arySelect)
                        If rs(i + 5) <> 0 Then
                            .D(4 + i, myrow, 0, rs(5 + i))
                        End If

                    Next

                    ' A chosen item's value goes to column 3 + its Class index. Chosen item j
                    ' therefore lands in column 4 + UBound(arySelect) + j.
                    For i = UBound(arySelect) + 1 To UBound(arySelect) + UBound(aryChoose) + 1
                        If rs(i + 5) <> 0 Then
                            .D(4 + i - 1, myrow, 0, rs(5 + i))
                        End If

                    Next

                    myrow += 1
                Next
                ' The column count is taken from sheet 0 whatever xSheet is. Eight columns are
                ' appended there: labels in row iHead - 1, then one dtsub row per line from row
                ' iHead.
                Dim intCurCol As Integer
                intCurCol = .GetCols(0)
                .InsertCol(intCurCol, 8, xSheet)
                .SetCellString(intCurCol + 2, iHead - 1, 0, "代号")
                .SetCellString(intCurCol + 3, iHead - 1, 0, "名称")
                .SetCellString(intCurCol + 4, iHead - 1, 0, "类别")
                .SetCellString(intCurCol + 5, iHead - 1, 0, "比例")
                .SetCellString(intCurCol + 6, iHead - 1, 0, "运杂费比例")
                For i = 0 To dtsub.Rows.Count - 1
                    .SetCellString(intCurCol + 2, iHead + i, 0, dtsub.Rows(i)("gljcode"))
                    .SetCellString(intCurCol + 3, iHead + i, 0, dtsub.Rows(i)("MainName"))
                    .SetCellString(intCurCol + 4, iHead + i, 0, dtsub.Rows(i)("type"))
                    .SetCellDouble(intCurCol + 5, iHead + i, 0, dtsub.Rows(i)("per"))
                    .SetCellDouble(intCurCol + 6, iHead + i, 0, dtsub.Rows(i)("Driveper"))


                Next

            End With

        Catch ex As Exception
            ' Any failure while building or writing the sheet ends with this message and False.
            ' The Finally below still drops #T.
            MessageBox.Show("生成报表出现错误，请检查后重新生成！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        Finally
            Try
                SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, "drop table #T")
            Catch ex As Exception

            End Try

        End Try

        Finally
            ' Runs on every path out of the outer Try, including the early return False above.
            pb.Close()
            pb = Nothing
        End Try
        Return True
    End Function
#End Region

#Region "保存日志"

    '是否需要设置报表格式
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            ' Tells the caller that this report needs SetReportFormat's column setup.
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Reads the saved "GLJ^other" option and splits it. A missing option or a missing "^" is
    ''' swallowed, which leaves the parts empty and strSectlast Nothing. Two dialogs, preloaded with
    ''' the old parts, return the new parts. These are joined and saved when they differ from the
    ''' old string. Saving also happens when objSect is still Nothing, in which case Nothing is
    ''' saved and True returned. It returns True only when SaveOption ran.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim GLJ As String
        Dim other As String
        Dim strSectlast As String
        Dim objSect As Object = LoadOption()
        Dim setup As String = ""
        Dim setup1 As String
        Try
            If objSect Is Nothing Then

            Else
                setup = CStr(objSect).Split("^")(0)

                setup1 = CStr(objSect).Split("^")(1)
                strSectlast = setup + "^" + setup1

            End If
        Catch

        End Try

        Dim frmSumGljSetup As New frmSumGljSetup
        frmSumGljSetup.lx = 4
        frmSumGljSetup.Text = "选择工料机"
        frmSumGljSetup.txtGlj = "所有工料机列表："

        Try
            With frmSumGljSetup
                .loadSet(Me._module.Connection, setup)
                .ShowDialog()

                GLJ = .strSetup
                .Dispose()
            End With

            Dim reportSubentrySum As New frmReportSubentrySum()

            With reportSubentrySum
                .strSetup = setup1
                .intLx = 100
                .sql = Me._module.Connection
                .loadData()
                .ShowDialog()
                other = .strSetup
                .Dispose()
            End With
            ' If either dialog throws, objSect keeps the value loaded above and the comparison
            ' below decides whether to save.
            objSect = GLJ + "^" + other
        Catch

        End Try
        If objSect Is Nothing OrElse Not objSect.Equals(strSectlast) Then
            SaveOption(objSect)
            Return True
        Else
            Return False
        End If
    End Function
#End Region

    '填写表头表尾
    Public Shared Function ReportFillHeadBottonOther(ByVal conn As SqlClient.SqlConnection, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, _
        ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer, ByVal price As Decimal)
        ' Scans the head rows and then the bottom rows. In each cell of columns 1 to GetCols-1,
        ' only the first {...} token is replaced, using price, dtRow, or a query on conn. Every
        ' error is swallowed and the function returns Nothing.
        Dim strTotalSubboqInfo As String
        Dim strDecodeNum As String = ""
        Try
            With cell
                For iRow As Integer = RowHeadBegin To RowBottonEnd
                    ' Skips the body: with head rows 1–3 and bottom rows 30–32, the visited rows
                    ' are 1, 2, 3, 30, 31, 32.
                    If iRow = RowHeadEnd + 1 Then
                        iRow = RowBottonBegin
                    End If

                    For iCol As Integer = 1 To .GetCols(curSheet) - 1
                        Dim s As String
                        Dim str, str2 As String
                        Dim rationunit As Decimal
                        Dim debaseunit As String
                        Dim decode As String
                        Dim sql As String = ""
                        s = .GetCellString(iCol, iRow, curSheet) & ""
                        str = s
                        If (InStr(s, "{") > 0) And (InStr(s, "}") > 0) And (InStr(s, "{") < InStr(s, "}")) Then
                            ' InStr is 1-based and Substring 0-based, hence the -1. For
                            ' "单价{PRICE}元", braces at 3 and 9 give Substring(2, 7), which is
                            ' "{PRICE}".
                            str2 = s.Substring(InStr(s, "{") - 1, InStr(s, "}") - InStr(s, "{") + 1)
                            If str2.ToUpper = "{PRICE}".ToUpper Then
                                s = Replace(s, str2, price.ToString, , , vbBinaryCompare)
                            ElseIf str2.ToUpper = "{PRICE/unitnum}".ToUpper Then


                                rationunit = Val(dtRow("rationunit"))
                                If rationunit > 0 Then
                                    ' Format returns a 3-decimal string that is converted back to
                                    ' Decimal. For example, price 1234.5 with rationunit 100 gives
                                    ' 12.345. A rationunit of 0 or less leaves the full price.
                                    rationunit = Format(price / rationunit, "0.000")
                                Else
                                    rationunit = price
                                End If

                                s = Replace(s, str2, rationunit.ToString, , , vbBinaryCompare)
                            ElseIf str2.ToUpper = "{debaseunit}".ToUpper Then
                                rationunit = Val(dtRow("rationunit"))
                                debaseunit = dtRow("deunit")
                                If rationunit > 0 Then
                                    ' Removes the rationunit text from deunit, so deunit "100m3"
                                    ' with rationunit 100 gives "m3".
                                    debaseunit = Replace(debaseunit, rationunit.ToString, "", , , vbBinaryCompare)
                                End If
                                s = Replace(s, str2, debaseunit, , , vbBinaryCompare)
                            ElseIf str2.ToUpper = "{deunit}".ToUpper Then
                                s = Replace(s, str2, dtRow(str2.Substring(1, str2.Length - 2)), , , vbBinaryCompare)
                            ElseIf str2.ToUpper = "{DECODE}" Then
                                ' Codes longer than 2 characters lose up to two leading non-digit
                                ' characters: "AB12" becomes "12" and "A1-2" becomes "1-2".
                                decode = Trim(dtRow("rationcode"))
                                If decode.Length > 2 Then

                                    If Left(decode, 1) <> "0" And Left(decode, 1) <> "1" And Left(decode, 1) <> "2" And Left(decode, 1) <> "3" And Left(decode, 1) <> "4" And Left(decode, 1) <> "5" And Left(decode, 1) <> "6" And Left(decode, 1) <> "7" And Left(decode, 1) <> "8" And Left(decode, 1) <> "9" Then

                                        decode = Microsoft.VisualBasic.Right(decode, decode.Length - 1)

                                        If Left(decode, 1) <> "0" And Left(decode, 1) <> "1" And Left(decode, 1) <> "2" And Left(decode, 1) <> "3" And Left(decode, 1) <> "4" And Left(decode, 1) <> "5" And Left(decode, 1) <> "6" And Left(decode, 1) <> "7" And Left(decode, 1) <> "8" And Left(decode, 1) <> "9" Then
                                            decode = Microsoft.VisualBasic.Right(decode, decode.Length - 1)

                                        End If
                                    End If
                                End If
                                ' strTotalSubboqInfo keeps growing across every {DECODE} cell in
                                ' this call, so a later cell shows all codes gathered so far. The
                                ' leading comma is stripped.
                                strTotalSubboqInfo = strTotalSubboqInfo + "," + decode
                                If strTotalSubboqInfo.StartsWith(",") Then
                                    strTotalSubboqInfo = Microsoft.VisualBasic.Right(strTotalSubboqInfo, strTotalSubboqInfo.Length - 1)
                                End If
                                s = Replace(s, str2, strTotalSubboqInfo, , , vbBinaryCompare)
                            ElseIf str2.ToUpper = "{DECODEANDNUM}" Then
                                sql = "select A.rationcode , B.amount "
                                sql = sql + " from ProjRation A, ProjPriceAndRation B "
                                sql = sql & " where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")

                                Dim dt As DataTable = SqlHelper.ExecuteDataset(conn, CommandType.Text, sql).Tables(0)

                                For Each dr As DataRow In dt.Rows


                                    decode = Trim(dr(0))
                                    If decode.Length > 2 Then

                                        If Left(decode, 1) <> "0" And Left(decode, 1) <> "1" And Left(decode, 1) <> "2" And Left(decode, 1) <> "3" And Left(decode, 1) <> "4" And Left(decode, 1) <> "5" And Left(decode, 1) <> "6" And Left(decode, 1) <> "7" And Left(decode, 1) <> "8" And Left(decode, 1) <> "9" Then

                                            decode = Microsoft.VisualBasic.Right(decode, decode.Length - 1)

                                            If Left(decode, 1) <> "0" And Left(decode, 1) <> "1" And Left(decode, 1) <> "2" And Left(decode, 1) <> "3" And Left(decode, 1) <> "4" And Left(decode, 1) <> "5" And Left(decode, 1) <> "6" And Left(decode, 1) <> "7" And Left(decode, 1) <> "8" And Left(decode, 1) <> "9" Then
                                                decode = Microsoft.VisualBasic.Right(decode, decode.Length - 1)

                                            End If
                                        End If
                                    End If
                                    ' Each linked ration adds "code*amount", for example "12*3.5",
                                    ' after the same prefix stripping. The list also keeps growing
                                    ' across cells within one call.
                                    strDecodeNum = strDecodeNum + "," + decode + "*" + CStr(Val(Trim(dr(1) & "")))

                                Next
                                If strDecodeNum.StartsWith(",") Then
                                    strDecodeNum = Microsoft.VisualBasic.Right(strDecodeNum, strDecodeNum.Length - 1)
                                End If

                                s = Replace(s, str2, strDecodeNum, , , vbBinaryCompare)
                            End If

                        End If

                        If str <> s Then
                            .SetCellString(iCol, iRow, curSheet, s)
                        End If

                    Next
                Next
            End With
        Catch ex As Exception

        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' For columns 1..ColCount, strFiled(iCol) without its first and last characters names the
    ''' dtRow field, so the array must hold index ColCount. "memo" fields and nulls are skipped.
    ''' Numeric values with a positive digit count are written only when greater than 0. Everything
    ''' else is written as text. Errors are swallowed and the function returns Nothing.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, _
    ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        Dim strSec As String
        Dim Bc As Decimal
        Try
            With cell
                Dim strType As String
                For iCol As Integer = 1 To ColCount
                    If strFiled(iCol).Length > 2 Then
                        strSec = strFiled(iCol).Substring(1, strFiled(iCol).Length - 2)
                        If strSec = "memo" Then
                            Continue For
                        End If
                        If DtRow(strSec) Is DBNull.Value = False Then


                            If IsNumeric(DtRow(strSec)) And intNumDigital(iCol) > 0 Then
                                If DtRow(strSec) > 0 Then


                                    Dim strLenNum As String
                                    Bc = DtRow(strSec)
                                    strLenNum = New String("0"c, intNumDigital(iCol))
                                    ' Rounds through a formatted string: 12.3456 with 2 digits
                                    ' becomes "12.35", then Decimal 12.35. Zero or negative values
                                    ' never reach this point and leave the cell blank.
                                    Bc = Format(Bc, "#." & strLenNum)
                                    .SetCellDouble(iCol, curRow, curSheet, Bc)

                                End If
                            Else
                                strType = DtRow(strSec)
                                .SetCellString(iCol, curRow, curSheet, strType)
                            End If
                        End If

                    End If
                Next
            End With
        Catch ex As Exception

        End Try

        Return Nothing
    End Function

End Class

' Builds a weight summary report for installation-type items: it splits each item's value across
' user-chosen material categories and fee classes, stores the figures in the session temp table
' #T, sums children into parents by tree code, and can turn each row into percentages of its total
' before writing it into a spreadsheet template through the AxCell control. The category and
' fee-class choices form one saved option string. SetReportFormat builds that string through two
' setup dialogs, and WriteWorkSheet reads it back with LoadOption, so the format step must run
' before data can be written. In #T the columns Class0..ClassN follow the order "categories, then
' fee classes", and that same index order drives SQL building, the roll-up and the sheet output.
' ReportFillHeadBottonOther and FillCellData are standalone helpers that fill template cells from
' a DataRow: the first replaces brace placeholders in header and footer rows, the second writes
' the fields named by a column-key array.
Imports ZalbeRex.DataAccess
Imports System.Data.SqlClient
Imports VbLibrary.DataLayer
Imports ZalbeRex.Dialog


''' <summary>
''' Report hosted by the ReportBase framework: three fixed-string properties identify the report and
''' its template, SetReportFormat collects the options and WriteWorkSheet fills the sheet. The
''' _module field used throughout is not declared here, so it comes from ReportBase, and every query
''' runs on its Connection.
''' </summary>
Public Class ReportMainSumGlj002
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

    ''' <summary>
    ''' Hands the project module to the base class; all later queries, including those on the temp
    ''' table #T, go through that module's Connection.
    ''' </summary>
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    ''' <summary>
    ''' Display title of the report, returned as a fixed literal with no lookup.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.18、概算分类工程权数汇总表(安装工程)"
        End Get
    End Property

    ''' <summary>
    ''' Group heading under which the report is listed; also a fixed literal.
    ''' </summary>
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    ''' <summary>
    ''' Name of the .cll template file; WriteWorkSheet assumes its layout, with value headings in
    ''' row 4 starting at column 4.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_概算分类工程权数汇总表(安装工程).cll"
        End Get
    End Property

    ''' <summary>
    ''' Asks for the category, level and percent options, builds #T with one Class column per
    ''' category, fills it per item, rolls subtotals up the tree, optionally converts to
    ''' percentages, then writes the template. Returns False when no option is saved or writing
    ''' the template fails.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        ' Cancel is the value returned. It becomes True only when the sheet-writing block
        ' completes and False when that block throws, so True means success here.
        Dim Cancel As Boolean = False
        Dim intLevel As Integer
        Dim frmToc As FrmQZFX
        Dim dsAbalyse As DataSet
        Dim dtMain As DataTable
        ' Holds the #T rows chosen for output after the depth filter and the blnFendB filter are
        ' applied.
        Dim m_dtZjf As DataTable
        Dim frm As frmTableLevelSelect
        Dim frmPercent As frmTablePercent
        Dim frmPb As frmReportPB, blnFendB As Boolean
        Dim LoadOpt As Object, CodeSelectStr() As String, Setup As String
        Dim FeeSortId As Integer
        Dim blnPercent As Boolean
        Dim TreeIDs As String, Level As Integer
        Dim g_strJghz() As String
        Dim CodeSelect As String, FormulaSelect As String, CodeLength As Integer
        Dim Feeaclass() As String, Feeaiclass() As String
        Dim ErrorCodes As String
        Dim SqlCommand As String, SubFeecodes As String, SubFeetrees As String
        Dim SubTempcodes As String, Tempcodes As String, clripcodes As String
        Dim SelectStr As String, PriceIDs As Integer
        Dim DsGlj As DataSet, sqlPrice As String
        Dim dtJghz As DataTable
        Dim Dvdj As DataView, CompanyPer As String
        Dim Yprice As String
        Dim dtGljhz As DataTable
        Dim dtPrice As DataTable, PricecodeA As String
        Dim strClass2 As String
        Dim curSheet As Short, Col As Short
        Dim treeid As Integer, aftersortid As Integer, unitNum As Integer
        Dim amount As Decimal, totalPer As Decimal
        Dim rationHavePrice() As Decimal, rationHavePriceFeei() As Decimal, rationHaveFeeiclass() As Decimal
        Dim GljCode() As String, GljLevel As Short, GljTree As Short
        Dim DriveFeePer As Double
        Dim dtFei As DataTable, dtrtion As DataTable
        Dim TotalFeei As Decimal, curAmount As Decimal
        Dim i As Integer
        Dim sqlcom As String, dtChildMain As DataTable
        Dim Updateclass As String, strcurtiontreecode As String, fristrcurtiontreecode As String
        Dim dtcurtiontreecode As DataTable
        Dim dipipe As DataTable, vardf() As String

        Dim sqlCommandCheck As String
        ' Stops before any dialog opens when a price with pricesort 2 still has FeeSortID -1: the
        ' user is told to choose a fee sort, and True is returned without writing anything.
        sqlCommandCheck = " SELECT  *  from  ProjPrice   where  FeeSortID=-1 and pricesort=2"
        If SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlCommandCheck).Tables(0).Rows.Count > 0 Then
            MessageBox.Show("安装工程单价中有单价未选择取费,请选择之后重新生成！")
            Return True
        End If

        ' The FrmQZFX dialog is shown and disposed before the options load; no value is read back
        ' from it in this method.
        frmToc = New FrmQZFX(_module)
        frmToc.ShowDialog()
        frmToc.Dispose()
        intLevel = 0
        blnPercent = True
        ' First load: when no option string has been saved yet, the format dialogs run so the user
        ' can create one, and the option is then loaded a second time.
        LoadOpt = LoadOption()
        If LoadOpt Is Nothing Then
            SetReportFormat()
        End If
        blnFendB = False
        LoadOpt = LoadOption()
        ' If there is still no option, for example because setup was cancelled, the report ends
        ' with False.
        If LoadOpt Is Nothing Then
            Return False
        Else
            ' The option string has the form "categories^feeClasses". The categories part is a
            ' list of entries separated by '&', optionally followed by '#flag', where the flag
            ' converts to the Boolean blnFendB; fee classes are separated by commas. Example:
            ' 'A|x|C1*C2&B|y|C3#True^F0,F1' gives two categories, blnFendB = True and the fee
            ' classes F0 and F1.
            Setup = CType(LoadOpt, String)
            CodeSelect = Setup.Split("^")(0)
            CodeSelectStr = Split(CodeSelect, "#")
            If CodeSelectStr.Length > 1 Then
                Feeaclass = CodeSelectStr(0).Split("&")
                blnFendB = CodeSelectStr(1)
            Else
                Feeaclass = CodeSelect.Split("&")
            End If

            FormulaSelect = CType(LoadOpt, String).Split("^")(1)
            Feeaiclass = FormulaSelect.Split(",")
            ' One less than the total number of Class columns (categories plus fee classes). It
            ' sets how many columns are inserted into the template later: CodeLength-1.
            CodeLength = Feeaclass.Length + Feeaiclass.Length - 1
            ' A level of 0 from this dialog means no depth limit. Any other value keeps only tree
            ' codes of up to that many 4-character segments.
            frm = New frmTableLevelSelect
            frm.ShowDialog()
            intLevel = frm.Level
            frm.Dispose()
            ' blnPercent decides whether #T is finally expressed as percentages of each row's
            ' total or left as amounts.
            frmPercent = New frmTablePercent
            frmPercent.ShowDialog()
            blnPercent = frmPercent.blnPercent
            frmPercent.Dispose()


            ' The progress form is modeless so the loop can advance it; the outer Finally closes
            ' it on every exit path.
            frmPb = New frmReportPB
            frmPb.Show()
            Try

            ' Loads every item in sort groups 2 and 3 along with several derived values: the
            ' FeeSortID of its price, a unit prefix number from FUN_GetUnitPreNum, and
            ' Aftersortid, a CASE remap of sortid that sets the group display order. Rows are
            ' ordered by Aftersortid, then by tree code. The left join keeps items that have no
            ' price; their PriceID becomes 0 and they skip the pricing step.
            SqlCommand = " SELECT A.*,B.FeeSortID ," _
                       & " [DBO].FUN_GetUnitPreNum(B.unit) unitnum, case c.sortid when 4 then 1 when 1 then 2 when 2 then 4 when 3 then 5 when 6 then 3  when 7 then 7 when 5 then 8 end as Aftersortid " _
                       & " FROM ProjTable A left join  ProjPrice B on  a.PriceID =B.priceID , ProjTablesort c " _
                       & " where   a.sortid=c.sortid and a.sortid in(2,3) order by Aftersortid ,A.Treecode "
            dtMain = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, SqlCommand).Tables(0)
            Yprice = ""
            ' Two result sets test which material-price formula item exists. If both exist, the
            ' second check wins and Yprice becomes '原价'. If neither exists, Yprice stays empty and
            ' no DriveFeePer split is applied later.
            sqlPrice = " select  * from dbo.PriceMaterialCalFormula where ItemName ='材料原价'  select  * from dbo.PriceMaterialCalFormula where ItemName ='原价'"
            dsAbalyse = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlPrice)
            If dsAbalyse.Tables(0).Rows.Count > 0 Then
                Yprice = "材料原价"
            End If
            If dsAbalyse.Tables(1).Rows.Count > 0 Then
                Yprice = "原价"
            End If

            ' dtPrice holds the DriveFeePer value for each material code, loaded from a stored
            ' resource query; it is loaded, and read, only when Yprice is set.
            If Yprice = "材料原价" Then
                dtPrice = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, Resource.Items("ComputPercent_CYPrice")).Tables(0)
            End If

            If Yprice = "原价" Then
                dtPrice = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, Resource.Items("ComputPercent_YPrice")).Tables(0)
            End If

            TreeIDs = ""
            ' This statement is stored now and run right after #T is created. SELECT ... INTO
            ' without a FROM clause creates #T with one seed row of zeros, and this delete removes
            ' that row.
            SqlCommand = "delete from  #T"
            clripcodes = ""
            Tempcodes = ""
            SubTempcodes = ""
            ErrorCodes = ""
            SubFeecodes = ""
            SubFeetrees = ""
            ' Builds three column lists in step, one entry per category: zero-initialised Class
            ' columns for creating #T, the plain list for the INSERT, and SUM expressions for the
            ' child roll-up. The category whose name part is '其他材料' becomes ErrorCodes, the column
            ' that is later refilled with the remainder; if several categories match, the last one
            ' wins.
            For Level = 0 To UBound(Feeaclass)

                clripcodes = clripcodes + "cast(0 as decimal(18,2)) as Class" & Level.ToString & ","
                Tempcodes = Tempcodes & "Class" & Level.ToString & ","
                SubTempcodes = SubTempcodes & "sum(Class" & Level.ToString & ") as Class" & Level.ToString & ","
                Dim str1() As String = Split(Feeaclass(Level), "|")
                If str1(0) = "其他材料" Then
                    ErrorCodes = "Class" & Level.ToString
                End If
            Next

            ' Fee classes continue the numbering after the categories. With 3 categories and 2 fee
            ' classes the columns are Class0-Class2, then Class3-Class4. The fee class named '合计'
            ' becomes SubFeecodes, which is set to 100 in percent mode and left out of the
            ' remainder sum.
            For Level = UBound(Feeaclass) + 1 To UBound(Feeaclass) + 1 + UBound(Feeaiclass)

                clripcodes = clripcodes + "cast(0 as decimal(18,2)) as Class" & Level.ToString & ","
                Tempcodes = Tempcodes & "Class" & Level.ToString & ","
                SubTempcodes = SubTempcodes & "sum(Class" & Level.ToString & ") as Class" & Level.ToString & ","
                If Feeaiclass(Level - UBound(Feeaclass) - 1) = "合计" Then
                    SubFeecodes = "Class" & Level.ToString

                End If
            Next
            SubFeetrees = "Class" & (UBound(Feeaclass) + 1).ToString
            ' Each list is built with a trailing comma, which is removed here before the lists are
            ' embedded in SQL.
            clripcodes = clripcodes.Remove(clripcodes.Length - 1, 1)
            Tempcodes = Tempcodes.Remove(Tempcodes.Length - 1, 1)
            SubTempcodes = SubTempcodes.Remove(SubTempcodes.Length - 1, 1)
            ' Drops any #T left over from an earlier run on this connection; the error raised when
            ' the table does not exist is ignored.
            Try
                SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, "drop table #T")
            Catch ex As Exception

            End Try

            ' The fixed key columns sortid, treeid, treecode, code and name come first, so Class k
            ' is at column index 5+k in any 'SELECT b.*' from #T; the sheet writer depends on
            ' this.
            TreeIDs = "select 0 as sortid, 0 as treeid ,cast(''as varchar(100)) as treecode ,  cast(''as varchar(100)) as code ,cast(''as varchar(100)) as name , " _
                       & clripcodes & ",cast(0 as decimal(18,2)) as total  into #T"
            SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, TreeIDs)
            SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, SqlCommand)
            ' The progress bar moves one step per item. When PBAdd returns True the loop stops,
            ' and the remaining items never reach #T.
            frmPb.setPB(dtMain.Rows.Count, 0)
            For Each MainRow As DataRow In dtMain.Rows
                If frmPb.PBAdd(1) = True Then Exit For
                ' Appending "" before Val turns DBNull fields into 0 instead of throwing.
                PriceIDs = Val(MainRow("PriceId") & "")
                treeid = Val(MainRow("treeId") & "")
                aftersortid = Val(MainRow("Aftersortid") & "")
                FeeSortId = Val(MainRow("FeesortId") & "")
                unitNum = Val(MainRow("unitNum") & "")
                amount = MainRow("amount")
                ' For items whose unit is '%', every material and fee amount is divided by 100.
                ' Example: amount 3 at price 40 contributes 1.2 instead of 120.
                totalPer = 1
                If MainRow("unit") = "%" Then
                    totalPer = 100
                End If
                ' The accumulators are re-created for each item, so no value carries over from the
                ' previous item.
                ReDim rationHavePrice(UBound(Feeaclass))
                ReDim rationHavePriceFeei(UBound(Feeaclass))
                ReDim rationHaveFeeiclass(UBound(Feeaiclass))
                ' Only priced items get category and fee figures. Unpriced items are still
                ' inserted, with every Class column at 0.
                If PriceIDs > 0 Then
                    ' PR_Report_TableSumGLj returns the item's material lines; the code reads
                    ' their gljcode, amount and Price columns.
                    DsGlj = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "exec PR_Report_TableSumGLj " & treeid)
                    dtGljhz = DsGlj.Tables(0)
                    If dtGljhz.Rows.Count > 0 Then
                        For Level = 0 To UBound(Feeaclass)
                            rationHavePrice(Level) = 0
                            ' A category contributes only when its entry has exactly three '|'
                            ' parts. The third part is a '*'-separated list of material codes,
                            ' each compared, case-insensitively, with the trimmed gljcode of every
                            ' line.
                            g_strJghz = Feeaclass(Level).Split("|")
                            If UBound(g_strJghz) = 2 Then
                                GljCode = g_strJghz(2).Split("*")
                                For GljLevel = 0 To UBound(GljCode)
                                    dtJghz = dtGljhz
                                    For GljTree = 0 To dtGljhz.Rows.Count - 1
                                        If Trim(dtJghz.Rows(GljTree)("gljcode") & "").ToUpper = GljCode(GljLevel).ToUpper Then
                                            ' When a formula item exists and the code appears in
                                            ' dtPrice, the line value amount*Price/totalPer is
                                            ' split: the (1-DriveFeePer) share goes to the
                                            ' category and the DriveFeePer share to
                                            ' rationHavePriceFeei. Example: amount 2, Price 50 and
                                            ' DriveFeePer 0.1 put 90 in the category and 10 in the
                                            ' pool. Otherwise the whole value goes to the
                                            ' category.
                                            If Not Yprice.Equals("") Then
                                                ' Single quotes are doubled so that a code
                                                ' containing one still forms a valid RowFilter
                                                ' literal.
                                                CompanyPer = String.Format("gljcode='{0}'", Replace(GljCode(GljLevel), "'", "''"))
                                                Dvdj = dtPrice.DefaultView
                                                Dvdj.RowFilter = CompanyPer
                                                If Dvdj.Count > 0 Then
                                                    DriveFeePer = Dvdj(0)("DriveFeePer")
                                                    rationHavePrice(Level) += _
                                                        Val(dtJghz.Rows(GljTree)("amount") * dtJghz.Rows(GljTree)("Price") / totalPer & "") * (1 - DriveFeePer)
                                                    rationHavePriceFeei(Level) += _
                                                        Val(dtJghz.Rows(GljTree)("amount") * dtJghz.Rows(GljTree)("Price") / totalPer & "") * DriveFeePer
                                                Else
                                                    rationHavePrice(Level) += Val(dtJghz.Rows(GljTree)("amount") * dtJghz.Rows(GljTree)("Price") / totalPer & "")
                                                End If
                                            Else
                                                rationHavePrice(Level) += Val(dtJghz.Rows(GljTree)("amount") * dtJghz.Rows(GljTree)("Price") / totalPer & "")
                                            End If

                                        End If
                                    Next
                                    dtJghz = Nothing

                                Next
                            End If
                        Next
                    End If

                    ' Fee-class figures come from PriceAbalyseReport for this price and fee sort.
                    ' After the call the code reads the name and total columns of dtFei.
                    Dim dicFei As New Hashtable
                    '合同类别计算值
                    Dim LoadReportFEE As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                    LoadReportFEE.TheModule = _module
                    LoadReportFEE.FeeSortID = FeeSortId

                    LoadReportFEE.GenPriceReportTable(PriceIDs, dtFei, dtrtion, dicFei)
                    ' If dtFei has no rows, every fee class for this item stays 0.
                    If dtFei.Rows.Count > 0 Then
                        For Levela As Integer = 0 To UBound(Feeaiclass)
                            rationHaveFeeiclass(Levela) = 0
                            PricecodeA = Feeaiclass(Levela)
                            ' Each fee class takes the dtFei row with the same name, scaled from
                            ' the price's unit to the item's quantity:
                            ' total/unitNum*amount/totalPer. Example: total 1200, unitNum 100 and
                            ' amount 5 give 60. If names repeat, the last matching row wins; if
                            ' nothing matches, the value stays 0.
                            For feeaa As Integer = 0 To dtFei.Rows.Count - 1
                                If PricecodeA = dtFei.Rows(feeaa)("name") Then
                                    rationHaveFeeiclass(Levela) = (dtFei.Rows(feeaa)("total") / unitNum * amount) / totalPer
                                End If
                            Next
                        Next
                    End If
                End If
                ' Items whose price code is 税金, 价差, 材料价差 or 价差和税金 are never inserted into #T, so
                ' they also add nothing to the parent sums.
                If Not (CStr(MainRow("pricecode")).Trim.Equals("税金") Or CStr(MainRow("pricecode")).Trim.Equals("价差") _
                         Or CStr(MainRow("pricecode")).Trim.Equals("材料价差") Or CStr(MainRow("pricecode")).Trim.Equals("价差和税金")) Then

                    strClass2 = ""
                    TotalFeei = 0
                    ' TotalFeei adds up the DriveFeePer shares of all categories. Any category
                    ' whose name part is '运杂费' shows this total in place of its own direct amount.
                    For ia As Integer = 0 To UBound(Feeaclass)

                        If rationHavePriceFeei(ia) = 0 Then
                            rationHavePriceFeei(ia) = Nothing
                        End If
                        TotalFeei += rationHavePriceFeei(ia)
                    Next

                    ' Values are appended in Class order, categories first, matching the Tempcodes
                    ' column list used by the INSERT.
                    For i = 0 To UBound(Feeaclass)
                        If rationHavePrice(i) = 0 Then
                            rationHavePrice(i) = Nothing
                        End If
                        Dim str2() As String = Split(Feeaclass(i), "|")
                        If str2(0) = "运杂费" Then
                            strClass2 = strClass2 & TotalFeei.ToString & ","
                        Else
                            strClass2 = strClass2 & rationHavePrice(i).ToString & ","
                        End If

                    Next

                    For ib As Integer = 0 To UBound(Feeaiclass)
                        If CDbl(rationHaveFeeiclass(ib)) = 0 Then
                            rationHaveFeeiclass(ib) = Nothing
                        End If
                        strClass2 = strClass2 & rationHaveFeeiclass(ib).ToString & ","
                    Next
                    strClass2 = strClass2.Remove(strClass2.Length - 1, 1)
                    ' The row total is the item's total multiplied by the project's CalcluteUnit;
                    ' it is the denominator for percentages and for the amount-mode remainder.
                    curAmount = MainRow("total") * _module.m_PrjProperty.CalcluteUnit
                    ' Text fields are wrapped in single quotes with embedded quotes doubled;
                    ' numbers are inlined through ToString.
                    SqlCommand = "insert into #T (sortid,treeid,treecode,code,name," & Tempcodes & ",total )values (" _
                         & aftersortid.ToString & "," & treeid.ToString & ",'" & CStr(MainRow("treecode") & "").Replace("'", "''") _
                         & "','" & CStr(MainRow("code") & "").Replace("'", "''") & "','" & CStr(MainRow("name") & "").Replace("'", "''") & "'," _
                         & strClass2 & "," & curAmount.ToString & " )"

                    SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, SqlCommand)
                End If
            Next
            ' Roll-up order: within each sortid, rows are visited by descending tree code, so a
            ' child such as 00010002 comes before its parent 0001. Every parent therefore reads
            ' children that already hold their own sums, and figures cascade up the whole tree in
            ' one pass.
            SqlCommand = "select treecode,treeid,sortid from #T order by sortid ,treecode desc"

            ' dtrtion is reused here to hold the list of rows to roll up.
            dtrtion = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, SqlCommand).Tables(0)
            For i = 0 To dtrtion.Rows.Count - 1
                ' First checks whether the row has any descendant: same prefix, different code,
                ' same sortid. Leaves are skipped and keep the values they were inserted with.
                sqlcom = "SELECT TOP 1 TreeId " & vbTab _
                         & "FROM #T WHERE TreeCode<>'" & dtrtion.Rows(i)("treecode") & "' AND LEFT(TreeCode," _
                         & CStr(CStr(dtrtion.Rows(i)("treecode")).Trim().Length) _
                         & ")='" & dtrtion.Rows(i)("treecode") & "' and sortid =" & dtrtion.Rows(i)("sortid") & ""
                dtChildMain = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlcom).Tables(0)
                If dtChildMain.Rows.Count > 0 Then
                    Try
                        ' Only direct children, exactly 4 characters longer, are summed. Example:
                        ' parent 0001 sums 00010001 and 00010002 but not 000100010001, which is
                        ' already included in 00010001. Only the Class columns are replaced; total
                        ' keeps the parent's own value.
                        Updateclass = "update #T set {0}  where  treeid=" & dtrtion.Rows(i)("treeid")
                        strcurtiontreecode = "SELECT {0} FROM #T WHERE TreeCode<>'" & dtrtion.Rows(i)("treecode") & "' AND LEFT(TreeCode," _
                                             & CStr(CStr(dtrtion.Rows(i)("treecode")).Trim().Length) _
                                             & ")='" & dtrtion.Rows(i)("treecode") & "' and len(treecode)=" _
                                             & (CStr(dtrtion.Rows(i)("treecode")).Trim().Length + 4) & " and sortid =" & dtrtion.Rows(i)("sortid")
                        strcurtiontreecode = String.Format(strcurtiontreecode, SubTempcodes)
                        dtcurtiontreecode = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strcurtiontreecode).Tables(0)

                        fristrcurtiontreecode = ""
                        ' The SUM query returns one column per Class in the same order, so column
                        ' casa maps to Class casa; the two loops together cover every Class
                        ' column.
                        For casa As Integer = 0 To UBound(Feeaclass)
                            fristrcurtiontreecode = fristrcurtiontreecode & "Class" & casa.ToString() & "=" & dtcurtiontreecode.Rows(0)(casa) & ","
                        Next
                        For casc As Integer = UBound(Feeaclass) + 1 To UBound(Feeaclass) + 1 + UBound(Feeaiclass)
                            fristrcurtiontreecode = fristrcurtiontreecode & "Class" & casc.ToString() & "=" & dtcurtiontreecode.Rows(0)(casc) & ","
                        Next
                        fristrcurtiontreecode = fristrcurtiontreecode.Remove(fristrcurtiontreecode.Length - 1, 1)
                        Updateclass = String.Format(Updateclass, fristrcurtiontreecode)

                        ' Any failure while summing or updating this parent is ignored, and the
                        ' loop moves on to the next row.
                        SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, Updateclass)
                    Catch ex As Exception

                    End Try


                End If
            Next
            ' Percent mode: each Class becomes Class*100/total, or 0 where total is 0. Example:
            ' 250 on a total of 1000 becomes 25.
            If blnPercent = True Then
                SqlCommand = "update  #T set  "
                strcurtiontreecode = ""
                For casa As Integer = 0 To UBound(Feeaclass)

                    strcurtiontreecode = strcurtiontreecode & " Class" & casa.ToString() & "= case total when 0 then 0 else  Class" & casa.ToString() & "*100/total end  ,"
                Next

                For casc As Integer = UBound(Feeaclass) + 1 To UBound(Feeaclass) + 1 + UBound(Feeaiclass)
                    strcurtiontreecode = strcurtiontreecode & " Class" & casc.ToString() & "= case total when 0 then 0 else  Class" & casc.ToString() & "*100/total end  ,"
                Next
                SqlCommand = SqlCommand & strcurtiontreecode.Remove(strcurtiontreecode.Length - 1, 1)
                SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, SqlCommand)
                ' When a '合计' fee class was chosen, its column is set to 100 on every row.
                If SubFeecodes <> "" Then
                    SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, String.Format("Update #T set  {0}= 100.00", SubFeecodes))
                End If
                ' The '其他材料' column is recomputed as 100 minus every other Class except itself and
                ' the '合计' column, so the shares of a row add up to 100. Example: other shares of
                ' 40, 30 and 20 leave 10.
                If ErrorCodes <> "" Then
                    Dim remainderSql As String
                    remainderSql = ""
                    For haserror As Integer = 0 To UBound(Feeaclass)
                        If ("Class" & haserror.ToString()) <> ErrorCodes Then
                            remainderSql = remainderSql & " Class" & haserror.ToString() & "+"
                        End If
                    Next
                    For haserror As Integer = UBound(Feeaclass) + 1 To UBound(Feeaclass) + 1 + UBound(Feeaiclass)
                        If ("Class" & haserror.ToString()) <> SubFeecodes Then
                            remainderSql = remainderSql & " Class" & haserror.ToString() & "+"
                        End If
                    Next
                    ' The column list is built with a trailing '+', which is removed before the
                    ' list is wrapped in parentheses.
                    remainderSql = "update #T set {0}=100-(" & remainderSql.Remove(remainderSql.Length - 1, 1) & ")"
                    remainderSql = String.Format(remainderSql, ErrorCodes)
                    SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, remainderSql)
                    ' A negative remainder is cleared to 0, and so is exactly 100 on a zero-total
                    ' row, where every other share is 0.
                    SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, String.Format("Update #T set  {0}=0 where {0}<0 or  ({0}=100 and total=0)", ErrorCodes))

                End If


            Else
                ' Amount mode: the '其他材料' column becomes the row total minus all other Class
                ' columns except itself and '合计'. Example: a total of 1000 with others at 400, 300
                ' and 200 gives 100.
                If ErrorCodes <> "" Then
                    Dim remainderSql As String
                    remainderSql = ""
                    For haserror As Integer = 0 To UBound(Feeaclass)
                        If ("Class" & haserror.ToString()) <> ErrorCodes Then
                            remainderSql = remainderSql & " Class" & haserror.ToString() & "+"
                        End If
                    Next
                    For haserror As Integer = UBound(Feeaclass) + 1 To UBound(Feeaclass) + 1 + UBound(Feeaiclass)
                        If ("Class" & haserror.ToString()) <> SubFeecodes Then
                            remainderSql = remainderSql & " Class" & haserror.ToString() & "+"
                        End If
                    Next
                    remainderSql = "update #T set {0}=total-(" & remainderSql.Remove(remainderSql.Length - 1, 1) & ")"
                    remainderSql = String.Format(remainderSql, ErrorCodes)
                    SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, remainderSql)
                    ' A negative remainder, where the other columns exceed the total, is cleared
                    ' to 0.
                    SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, String.Format("Update #T set  {0}=0 where {0}<0 ", ErrorCodes))

                End If
            End If
            ' With blnFendB set, only rows whose ProjTable entry has typename -2 are output;
            ' otherwise every row joined to ProjTable is. The {0} slot receives the depth filter.
            SelectStr = "select b.*  from dbo.ProjTable a,#T b where a.typename=-2 and a.treeid=b.treeid  {0}  order by b.sortid,b.treecode"
            If blnFendB = False Then
                SelectStr = "select b.*   from dbo.ProjTable a,#T b where  a.treeid=b.treeid  {0} order by b.sortid,b.treecode"
            End If

            Try
                If intLevel = 0 Then
                    SelectStr = String.Format(SelectStr, "")
                Else
                    ' Tree codes use 4 characters per level, so level 2 keeps codes of up to 8
                    ' characters.
                    SelectStr = String.Format(SelectStr, String.Format(" and len(a.treecode)/4<={0} ", intLevel))
                End If
                m_dtZjf = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, SelectStr).Tables(0)
            Catch ex As Exception
            End Try


            Try
                With cell
                    .PrintGetBottomTitle(curSheet, Col)
                    ' dipipe is a side list from a stored resource query, with the columns
                    ' gljcode, MainName, type, per and Driveper. It is written into extra columns
                    ' to the right of the table.
                    dipipe = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, Resource.Items("SELECT_DSFSSLDetail2")).Tables(0)
                    curSheet = beginSheetIndex
                    Dim nPage As Integer

                    Dim nNeedNewRow As Integer
                    Dim nOnePageRowCount As Integer
                    Dim colIndexs() As Integer, strFileds() As String, nHeadBegin As Integer, nHeadEnd As Integer
                    nOnePageRowCount = 0
                    ' Reads the template's page layout: rows per page, the number of data rows
                    ' available (nNeedNewRow), the header range and the field keys.
                    ReportCommon.ReportGetTableProperty(cell, curSheet, nOnePageRowCount, nNeedNewRow, _
                                                        nHeadBegin, nHeadEnd, _
                                                        strFileds, colIndexs, True)
                    '所有工程特性填充表头、表尾
                    ReportCommon.ReportFillHeadBotton(_module, cell, curSheet, Nothing, _
                                                         nPage * nOnePageRowCount + 1, nPage * nOnePageRowCount + nHeadEnd, _
                                                         nPage * nOnePageRowCount + nHeadEnd + nNeedNewRow, (nPage + 1) * nOnePageRowCount)
                    ' Widens the value area by inserting CodeLength-1 columns at column 5, then
                    ' re-merges the title row and the row-3 heading band across the new width.
                    If CodeLength > 1 Then
                        .InsertCol(5, CodeLength - 1, curSheet)
                        .MergeCells(1, 1, .GetCols(curSheet), 1)
                        .MergeCells(4, 3, .GetCols(curSheet), 3)
                    End If

                    ' Category headings go in row 4 from column 4, using each entry's name part
                    ' before the first '|'.
                    For i = 0 To UBound(Feeaclass)

                        vardf = Split(Feeaclass(i), "|")

                        .SetCellString(4 + i, 4, 0, vardf(0))

                    Next

                    ' Fee-class headings start from Feeaiclass(1), in column
                    ' 4+UBound(Feeaclass)+i; Feeaiclass(0) gets no heading here.
                    For i = 1 To UBound(Feeaiclass)

                        .SetCellString(4 + UBound(Feeaclass) + i, 4, 0, Feeaiclass(i))

                    Next
                    Dim PageNum As Integer
                    Dim LineNumber As Integer
                    Dim TurnLine As Integer
                    ' When the data, or the side list, needs more rows than the template's data
                    ' area holds, extra rows are inserted. Example with a 10-row area: 25 rows
                    ' needed gives DivRem 2 remainder 5 and inserts 20 rows, while 30 rows needed
                    ' gives remainder 0 and inserts 30-10 = 20.
                    If Math.Max(m_dtZjf.Rows.Count + 1, dipipe.Rows.Count + 1) > nNeedNewRow Then
                        LineNumber = 0
                        TurnLine = 0
                        PageNum = 0
                        Dim nNeedNewRows As Integer = Math.Max(m_dtZjf.Rows.Count + 1, dipipe.Rows.Count + 1)
                        TurnLine = Math.DivRem(nNeedNewRows, nNeedNewRow, LineNumber)
                        If LineNumber = 0 Then
                            PageNum = nNeedNewRows - nNeedNewRow
                        Else
                            PageNum = nNeedNewRow * TurnLine
                        End If
                        ' The rows are inserted right after the header, so the template's footer
                        ' rows move down below the data.
                        .InsertRow((nHeadEnd + 1), PageNum, curSheet)
                    End If

                    ' Data rows start at nHeadEnd, as returned by the layout call.
                    Dim ist As Integer = nHeadEnd
                    For Each MainRow As DataRow In m_dtZjf.Rows
                        .SetCellString(1, ist, 0, MainRow("code") & "")
                        .SetCellString(2, ist, 0, MainRow("name") & "")
                        .SetCellDouble(3, ist, 0, MainRow("total"))

                        ' Class k is read at row index 5+k. Categories go to column 4+k and fee
                        ' classes to column 3+k, which matches the heading positions written
                        ' above. Zero values leave the cell blank.
                        For i = 0 To UBound(Feeaclass)
                            If MainRow(5 + i) <> 0 Then
                                .D(4 + i, ist, 0, MainRow(5 + i))
                            End If

                        Next

                        For i = UBound(Feeaclass) + 1 To UBound(Feeaclass) + 1 + UBound(Feeaiclass)
                            If MainRow(5 + i) <> 0 Then
                                .D(4 + i - 1, ist, 0, MainRow(5 + i))
                            End If
                        Next

                        ist += 1
                    Next

                    ' Eight columns are appended after the last used column for the dipipe list.
                    ' Its headings go in the row above the data, and its rows start at nHeadEnd
                    ' beside the table rows.
                    Dim newcot As Integer
                    newcot = .GetCols(0)
                    .InsertCol(newcot, 8, curSheet)
                    .SetCellString(newcot + 2, nHeadEnd - 1, 0, "代号")
                    .SetCellString(newcot + 3, nHeadEnd - 1, 0, "名称")
                    .SetCellString(newcot + 4, nHeadEnd - 1, 0, "类别")
                    .SetCellString(newcot + 5, nHeadEnd - 1, 0, "比例")

                    .SetCellString(newcot + 6, nHeadEnd - 1, 0, "运杂费比例")
                    Dim ic As Integer
                    For ic = 0 To dipipe.Rows.Count - 1
                        .SetCellString(newcot + 2, nHeadEnd + ic, 0, dipipe.Rows(ic)("gljcode"))
                        .SetCellString(newcot + 3, nHeadEnd + ic, 0, dipipe.Rows(ic)("MainName"))
                        .SetCellString(newcot + 4, nHeadEnd + ic, 0, dipipe.Rows(ic)("type"))
                        .SetCellDouble(newcot + 5, nHeadEnd + ic, 0, dipipe.Rows(ic)("per"))
                        .SetCellDouble(newcot + 6, nHeadEnd + ic, 0, dipipe.Rows(ic)("Driveper"))
                    Next
                End With
                Cancel = True
            Catch ex As Exception
                MessageBox.Show("生成报表出现错误，请检查后重新生成！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Cancel = False
            Finally
                ' #T is dropped whether writing succeeded or failed; a failed drop is ignored.
                Try
                    SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, "drop table #T")
                Catch ex As Exception

                End Try

            End Try


            Finally
                ' The progress form is closed however execution leaves this block.
                frmPb.Close()
                frmPb = Nothing
            End Try
            ' Returns True once the sheet is written and False after a writing error.
            Return Cancel
        End If
    End Function
    ''' <summary>
    ''' Always True; SetReportFormat below provides the setup step.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Collects the report options through two dialogs and saves them as
    ''' 'materialSetup^subentrySetup', preloading each dialog with its part of the stored string.
    ''' Returns True and saves when the new string differs from the stored one; returns False when
    ''' it is unchanged.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim LoadOpt As Object, strSetup As String, strBack As String, strQueGljcode As String, strSumQuegljcode As String
        LoadOpt = LoadOption()
        Dim ss As Object
        strQueGljcode = ""
        Try
            If LoadOpt Is Nothing Then

            Else
                ' A stored string without '^' makes the index (1) throw. The exception is
                ' swallowed, strQueGljcode keeps the first part, and ss stays Nothing.
                strQueGljcode = CType(LoadOpt, String).Split("^")(0)
                strSumQuegljcode = CType(LoadOpt, String).Split("^")(1)
                ss = strQueGljcode & "^" & strSumQuegljcode
            End If
        Catch ex As Exception
        End Try
        ' frmSumGljSetup edits the material-category part, preloaded with the previous value; its
        ' strSetup is read after the modal dialog closes.
        Dim frm As New frmSumGljSetup
        frm.lx = 4
        frm.Text = "选择工料机"
        frm.txtGlj = "所有工料机列表："
        Try

            With frm
                .loadSet(_module.Connection, strQueGljcode)
                .ShowDialog()
                strSetup = .strSetup
                .Dispose()
            End With

            ' frmReportSubentrySum edits the fee-class part, starting from the stored second part.
            Dim frmRepSum As New frmReportSubentrySum
            With frmRepSum
                .strSetup = strSumQuegljcode
                .intLx = 100
                .sql = _module.Connection
                .loadData()
                .ShowDialog()
                strBack = .strSetup
                .Dispose()
            End With
            ' If either dialog throws, this line is skipped and LoadOpt keeps the stored value, or
            ' Nothing.
            LoadOpt = strSetup & "^" & strBack
        Catch ex As Exception

        End Try

        ' Saves when LoadOpt is Nothing or differs from ss. Because ss is Nothing whenever the
        ' stored string was missing or had no '^', those cases always save.
        If LoadOpt Is Nothing OrElse Not LoadOpt.Equals(ss) Then
            SaveOption(LoadOpt)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Shared helper that fills placeholder text in a template's header rows
    ''' (RowHeadBegin..RowHeadEnd) and footer rows (RowBottonBegin..RowBottonEnd) from dtRow and
    ''' price. Only the first {...} in each cell is recognised. Any error ends the scan silently,
    ''' leaving the cells processed so far filled.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal conn As SqlConnection, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, _
                                                     ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, _
                                                     ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer, ByVal price As Decimal)
        Try

            Dim i As Integer
            Dim j As Integer, KuoHao As String, strProject As String, strFormat As String, ColText As String
            Dim dPrice As Decimal
            Dim unitnum As Decimal
            Dim DeUnit As Decimal
            Dim Rationcode As String, strRation As String, dtRation As DataTable, str1 As String
            Dim strDeNum As String = ""
            With cell
                For i = RowHeadBegin To RowBottonEnd
                    ' Reassigning the loop variable jumps from just past the header straight to
                    ' the footer, skipping the data rows in between.
                    If i = RowHeadEnd + 1 Then
                        i = RowBottonBegin
                    End If
                    For j = 1 To .GetCols(curSheet) - 1
                        strFormat = .GetCellString(j, i, curSheet) & ""
                        strProject = strFormat
                        ' KuoHao is the first brace pair, braces included; for example, 'Unit
                        ' price: {PRICE}' gives '{PRICE}'. If the first '}' comes before the first
                        ' '{', no replacement happens.
                        If InStr(strFormat, "{") > 0 And InStr(strFormat, "}") > 0 And InStr(strFormat, "{") < InStr(strFormat, "}") Then
                            KuoHao = strFormat.Substring(InStr(strFormat, "{") - 1, InStr(strFormat, "}") - InStr(strFormat, "{") + 1)
                            If KuoHao.ToUpper = "{PRICE}".ToUpper Then
                                strFormat = Replace(strFormat, KuoHao, price.ToString())
                            ElseIf KuoHao.ToUpper = "{PRICE/unitnum}".ToUpper Then
                                unitnum = Val(dtRow("rationunit"))
                                If unitnum > 0 Then
                                    dPrice = Format((price / unitnum), "0.000")
                                Else
                                    dPrice = price

                                End If

                                strFormat = Replace(strFormat, KuoHao, dPrice.ToString())
                            ElseIf KuoHao.ToUpper = "{debaseunit}".ToUpper Then
                                ' Removes the rationunit number from the deunit text. Example:
                                ' rationunit 100 with deunit '100m3' leaves 'm3'.
                                DeUnit = Val(dtRow("rationunit"))
                                strRation = dtRow("deunit")
                                If DeUnit > 0 Then
                                    strRation = Replace(strRation, DeUnit.ToString(), "")
                                End If
                                strFormat = Replace(strFormat, KuoHao, strRation)
                            ElseIf KuoHao.ToUpper = "{deunit}".ToUpper Then
                                strFormat = Replace(strFormat, KuoHao, dtRow(KuoHao.Substring(1, KuoHao.Length - 2)))
                            ElseIf KuoHao.ToUpper = "{DECODE}" Then
                                ' A code longer than 2 characters loses up to two leading
                                ' non-digit characters. Examples: 'AB123' becomes '123', and
                                ' 'A1B2' becomes '1B2'.
                                Rationcode = Trim(dtRow("rationcode"))

                                If Rationcode.Length > 2 Then
                                    If (Left(Rationcode, 1) <> "0") _
                                                                    And (Left(Rationcode, 1) <> "1") _
                                                                    And (Left(Rationcode, 1) <> "2") _
                                                                    And (Left(Rationcode, 1) <> "3") _
                                                                    And (Left(Rationcode, 1) <> "4") _
                                                                    And (Left(Rationcode, 1) <> "5") _
                                                                    And (Left(Rationcode, 1) <> "6") _
                                                                    And (Left(Rationcode, 1) <> "7") _
                                                                    And (Left(Rationcode, 1) <> "8") _
                                                                    And (Left(Rationcode, 1) <> "9") Then
                                        Rationcode = Right(Rationcode, Rationcode.Length - 1)
                                        If (Left(Rationcode, 1) <> "0") _
                                                                    And (Left(Rationcode, 1) <> "1") _
                                                                    And (Left(Rationcode, 1) <> "2") _
                                                                    And (Left(Rationcode, 1) <> "3") _
                                                                    And (Left(Rationcode, 1) <> "4") _
                                                                    And (Left(Rationcode, 1) <> "5") _
                                                                    And (Left(Rationcode, 1) <> "6") _
                                                                    And (Left(Rationcode, 1) <> "7") _
                                                                    And (Left(Rationcode, 1) <> "8") _
                                                                    And (Left(Rationcode, 1) <> "9") Then
                                            Rationcode = Right(Rationcode, Rationcode.Length - 1)
                                        End If
                                    End If
                                End If
                                ' ColText is declared once for the whole call, so each {DECODE}
                                ' cell receives every code collected so far, joined by commas,
                                ' with the leading comma dropped.
                                ColText = ColText & "," & Rationcode
                                If ColText.StartsWith(",") Then

                                    ColText = Right(ColText, ColText.Length - 1)
                                End If
                                strFormat = Replace(strFormat, KuoHao, ColText)
                            ElseIf KuoHao.ToUpper = "{DECODEANDNUM}" Then
                                ' Lists every ration linked to the row's priceId with its amount
                                ' and builds comma-joined 'code*amount' pairs after the same
                                ' prefix stripping, for example '123*2,456*0.5'. strDeNum also
                                ' persists across cells within one call.
                                str1 = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " _
                                       & " where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                                dtRation = SqlHelper.ExecuteDataset(conn, CommandType.Text, str1).Tables(0)
                                For Each dtRow1 As DataRow In dtRation.Rows
                                    Rationcode = Trim(dtRow1(0))

                                    If Rationcode.Length > 2 Then
                                        If (Left(Rationcode, 1) <> "0") _
                                                                        And (Left(Rationcode, 1) <> "1") _
                                                                        And (Left(Rationcode, 1) <> "2") _
                                                                        And (Left(Rationcode, 1) <> "3") _
                                                                        And (Left(Rationcode, 1) <> "4") _
                                                                        And (Left(Rationcode, 1) <> "5") _
                                                                        And (Left(Rationcode, 1) <> "6") _
                                                                        And (Left(Rationcode, 1) <> "7") _
                                                                        And (Left(Rationcode, 1) <> "8") _
                                                                        And (Left(Rationcode, 1) <> "9") Then
                                            Rationcode = Right(Rationcode, Rationcode.Length - 1)
                                            If (Left(Rationcode, 1) <> "0") _
                                                                        And (Left(Rationcode, 1) <> "1") _
                                                                        And (Left(Rationcode, 1) <> "2") _
                                                                        And (Left(Rationcode, 1) <> "3") _
                                                                        And (Left(Rationcode, 1) <> "4") _
                                                                        And (Left(Rationcode, 1) <> "5") _
                                                                        And (Left(Rationcode, 1) <> "6") _
                                                                        And (Left(Rationcode, 1) <> "7") _
                                                                        And (Left(Rationcode, 1) <> "8") _
                                                                        And (Left(Rationcode, 1) <> "9") Then
                                                Rationcode = Right(Rationcode, Rationcode.Length - 1)
                                            End If
                                        End If

                                    End If
                                    strDeNum = strDeNum & "," & Rationcode & "*" & CStr(Val(Trim(dtRow1(1) & "")))
                                Next
                                If strDeNum.StartsWith(",") Then

                                    strDeNum = Right(strDeNum, strDeNum.Length - 1)
                                End If
                                strFormat = Replace(strFormat, KuoHao, strDeNum)
                            End If
                        End If
                        ' A cell is written back only when its text actually changed.
                        If strProject <> strFormat Then
                            .SetCellString(j, i, curSheet, strFormat)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Writes one data row. For columns 1..ColCount, strFiled(j) holds a key wrapped in one
    ''' character on each side, such as '{total}', and the stripped key names the DtRow field. Both
    ''' arrays are indexed from 1, so each needs at least ColCount+1 elements. Errors end the row
    ''' silently.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, _
                                   ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)

        Dim key As String
        Try
            Dim j As Integer
            Dim f As Decimal, strFormat As String
            With cell
                For j = 1 To ColCount
                    If strFiled(j).Length > 2 Then
                        key = strFiled(j).Substring(1, strFiled(j).Length - 2)
                        ' The memo field is never written here, and DBNull fields leave their cell
                        ' untouched.
                        If key = "memo" Then
                            Continue For
                        End If
                        If Not DtRow(key) Is System.DBNull.Value Then
                            ' Numeric values that have a digit count are written only when
                            ' positive, rounded through Format to that many decimals; for example,
                            ' 12.3456 with 2 digits becomes 12.35. Zero or negative values leave
                            ' the cell blank. Everything else is written as text.
                            If IsNumeric(DtRow(key)) And intNumDigital(j) > 0 Then
                                If DtRow(key) > 0 Then
                                    f = DtRow(key)
                                    strFormat = New String("0"c, intNumDigital(j))
                                    f = Format(f, "#." & strFormat)
                                    .SetCellDouble(j, curRow, curSheet, f)
                                End If
                            Else
                                strFormat = DtRow(key)
                                .SetCellString(j, curRow, curSheet, strFormat)
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception

        End Try

    End Function

End Class

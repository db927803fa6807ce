' Two ReportBase reports fill a cell-control worksheet from project database tables.
' ReportSumEngineerComp builds a session temp table #T from the four ProjTable sort groups. It
' prices each row from price-analysis totals and a saved percentage, then rolls child amounts up
' into their parents by tree code before writing #T to the sheet. ReportsecondMaterial picks one
' of two PriceMaterial queries by a saved print option and writes the rows directly. In both,
' WriteWorkSheet reads its option through LoadOption, falls back to the SetReportFormat dialog
' when none is saved, and keeps the module connection locked until it finishes.
Imports System.Windows.Forms
Imports ZalbeRex.DataAccess.PrjReport.ReportClass

Public Class ReportSumEngineerComp
    Inherits ReportBase

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)

    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "2.9、社会保障及企业计提费汇总表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "2、概算附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_社会保障及企业计提费汇总表.cll"
        End Get
    End Property
    ''' <summary>
    ''' Returns True once every #T row has been written to the sheet at beginSheetIndex. Any
    ''' exception shows a message box and the function returns False; the outer catch gives no
    ''' explicit return, so it also yields the Boolean default False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(cell As AxCELL50Lib.AxCell, beginSheetIndex As Integer,
                                             endSheetIndex As Integer) As Boolean
        Dim pb As frmReportPB = Nothing
        Try
            ' #T is a SQL Server local temp table, which lives only in the session that created
            ' it. Every statement here, and in Insert00, must therefore run on _module.Connection
            ' while it stays locked.
            _module.LockConnection()
            ' When no option is saved yet, the user is prompted once through SetReportFormat,
            ' which saves a new option whenever none existed. The option is then read again.
            Dim obj = LoadOption()
            If obj Is Nothing Then
                SetReportFormat()
                obj = LoadOption()
            End If
            Dim objval = CType(obj, option_report.frm_CompFee)
            ' CInt rounds the stored number to the nearest whole value; the default of 30.0 gives
            ' 30. Insert00 later divides it by 100 as a percentage.
            Dim perengprice As Integer = CInt(objval.num)
            pb = New frmReportPB()
            pb.Show()
            ' The total of 5 matches the five PBAdd(1) calls that follow, one before each group
            ' load and one after the last.
            pb.setPB(5, 0)


            Dim deletestr As String = "delete from  #T"
            ' SELECT ... INTO creates #T with the column types fixed by the casts, such as
            ' decimal(18,2) for Price. It also inserts one placeholder row, which the delete below
            ' removes before any data goes in.
            Dim createstr As String =
                    " select 0 as treeid,0 as sortid ,cast('' as varchar(100)) as treecode ,cast('' as varchar(100))  as code,cast('' as varchar(400))  as name,cast(0 as decimal(18,2)) as Price,cast('' as varchar(500))  as Memo  into #T"
            Dim sql As String
            VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, createstr)
            VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, deletestr)

            sql = "select * , dbo.FUN_GetIsNode(sortid,treecode) as isnode from dbo.ProjTable where sortid=1 order by treecode"
            Dim sql4 As String =
                    "select *, dbo.FUN_GetIsNode(sortid,treecode) as isnode from dbo.ProjTable where sortid=4 order by treecode"
            Dim sql2 As String =
                    "select * , dbo.FUN_GetIsNode(sortid,treecode) as isnode from dbo.ProjTable where sortid=2 order by treecode"
            Dim sql3 As String =
                    "select *, dbo.FUN_GetIsNode(sortid,treecode) as isnode from dbo.ProjTable where sortid=3 order by treecode"
            sql4 = "select *, 1 as isnode from dbo.ProjTable where sortid=4 order by treecode"
            sql = "select * , 1 as isnode from dbo.ProjTable where sortid=1 order by treecode"
            sql2 = "select *, 1 as isnode from dbo.ProjTable where sortid=2 order by treecode"
            sql3 = "select * , 1 as isnode from dbo.ProjTable where sortid=3 order by treecode"
            ' Each of the four tables holds one ProjTable group, sortid 1 to 4, in treecode order.
            Dim dt As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
            Dim dt2 As DataTable =
                    VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql2).
                        Tables(0)
            Dim dt3 As DataTable =
                    VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql3).
                        Tables(0)
            Dim dt4 As DataTable =
                    VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql4).
                        Tables(0)

            pb.PBAdd(1)
            ' Passing the group's sortid tags its #T rows, so the parent roll-up inside Insert00
            ' only sums rows from the same group.
            Insert00(dt, 1, perengprice)
            pb.PBAdd(1)
            Insert00(dt2, 2, perengprice)
            pb.PBAdd(1)
            Insert00(dt3, 3, perengprice)
            pb.PBAdd(1)
            Insert00(dt4, 4, perengprice)
            pb.PBAdd(1)
            ' Ordering by sortid, then treecode, prints the groups in turn. Within a group, a
            ' parent code sorts ahead of the longer codes that extend it.
            Dim dt5 As DataTable =
                    VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text,
                                                                 "select * from #T order by sortid,treecode").
                        Tables(0)
            Try
                With cell
                    Dim titlebegin As Short
                    Dim titleend As Short
                    Dim beginrow As Integer
                    Dim beg As Short = CType(beginSheetIndex, Short)
                    Dim lb As Integer = 1
                    Dim rb As Integer
                    Dim headbottom As Integer
                    Dim allrow As Integer
                    Dim colnum As Integer
                    Dim usercol As String()
                    Dim userwidth As Integer()
                    .PrintGetBottomTitle(titlebegin, titleend)
                    ' This call supplies the layout values used below: headbottom as the first
                    ' data row, rb as the template's data-row count, usercol as each column's
                    ' marker, and userwidth as each column's decimal places.
                    ReportCommon.ReportGetTableProperty(cell, beg, beginrow, rb, allrow, headbottom, usercol,
                                                        userwidth, True)
                    ' colnum is still 0 at this point, so the row arguments work out to 1,
                    ' headbottom, headbottom + rb and beginrow.
                    ReportCommon.ReportFillHeadBotton(_module, cell, beg, Nothing, colnum*beginrow + 1,
                                                      colnum*beginrow + headbottom, colnum*beginrow + headbottom + rb,
                                                      (colnum + 1)*beginrow)
                    Dim insertrow As Integer = 0
                    ' The data area grows to the smallest multiple of rb that holds Rows.Count + 1
                    ' rows. With rb = 20 and 45 rows, DivRem(46, 20) gives 2 remainder 6, so 40
                    ' rows are inserted for 60 in all. With 39 rows, DivRem(40, 20) gives 2
                    ' remainder 0, so 40 - 20 = 20 rows are inserted for exactly 40.
                    If dt5.Rows.Count + 1 > rb Then
                        Dim remain As Integer = 0
                        Dim result As Integer = 0
                        result = System.Math.DivRem(dt5.Rows.Count + 1, rb, remain)
                        If remain = 0 Then
                            insertrow = dt5.Rows.Count + 1 - rb
                        Else
                            insertrow = rb*result
                        End If
                        .InsertRow(headbottom + 1, insertrow, CType(beg, Integer))

                    End If
                    ' Clears the data area down through the enlarged bottom row, headbottom + rb +
                    ' insertrow, before any rows are written.
                    .ClearArea(1, headbottom, allrow, headbottom + rb + insertrow, 0, 1)
                    ' Writing starts on the headbottom row itself, and asa moves down one row per
                    ' #T record.
                    Dim asa As Integer = headbottom
                    For Each row As DataRow In dt5.Rows
                        For i As Integer = 1 To .GetCols(CType(beg, Integer)) - 1
                            ' A "[1]" marker in column 1 gets a running serial number: asa -
                            ' headbottom + 1, so the first record is numbered 1.
                            If usercol(1) & "" = "[1]" And i = 1 Then
                                .SetCellString(1, asa, beg, CStr(asa - headbottom + 1))

                            ElseIf Len(usercol(i)) > 2 Then
                                Dim columnname As String = usercol(i).Substring(1, usercol(i).Length - 2)
                                If row(columnname) Is DBNull.Value = False Then
                                    ' Numeric values are written only when the column has decimal
                                    ' places and the value is positive, so zero or negative
                                    ' amounts stay blank. With userwidth 2, the format is "#.00"
                                    ' and 12.346 is written as 12.35. Numbers in a column whose
                                    ' width is 0 are written as text.
                                    If IsNumeric(row(columnname)) = True And userwidth(i) > 0 Then
                                        If row(columnname) > 0 Then
                                            Dim d As Decimal = CType(row(columnname), Decimal)
                                            Dim suff As String = New String("0"c, userwidth(i))
                                            d = CType(Format(d, "#." & suff), Decimal)
                                            .SetCellDouble(i, asa, beg, CType(d, Double))
                                        End If
                                    Else
                                        Dim sval As String = CStr(row(columnname))
                                        .SetCellString(i, asa, beg, sval)
                                    End If
                                End If
                            End If
                        Next
                        asa += 1
                    Next
                End With
                Return True
            Catch ex As Exception
                pb.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                ' #T is dropped here and again in the outer Finally. Each drop swallows its own
                ' error, so the connection unlock always runs.
                pb.Close()
                pb = Nothing
                Try
                    VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, "drop table #T")
                Catch ex As Exception
                End Try
            End Try

        Catch ex As Exception
            If pb IsNot Nothing Then pb.Close()
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Try
                VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, "drop table #T")
            Catch ex As Exception
            End Try
            ' Runs on every path, including early failures before #T or the form exist.
            _module.UnLockConnection()
        End Try
    End Function


    ''' <summary>
    ''' Fills #T for one sortid group. The first pass inserts each row with its own computed price.
    ''' The second pass replaces every parent's price with the sum of its direct children, working
    ''' bottom-up. pe is the whole-number percentage from the report option.
    ''' </summary>
    Private Sub Insert00(ByVal dt As DataTable, ByVal sortid As Integer, ByVal pe As Double)


        Dim i As Integer
        For i = 0 To dt.Rows.Count - 1
            Dim dr As DataRow = dt.Rows(i)
            ' Rows with priceid 0 or less skip both lookups and are stored with price 0.
            Dim priceid As Integer = CType(dr("priceid"), Integer)
            Dim sql00 As String =
                    "insert into #T(treeid,treecode,code,name,price,Memo,sortid) values({0},'{1}','{2}','{3}',{4},'',{5})"
            Dim sql As String = sql00
            Dim feesortid As Integer = -1
            If priceid > 0 Then
                Dim dtpricefee As DataTable =
                        VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text,
                                                                     "select FeesortId from dbo.ProjPrice where PriceId= " &
                                                                     priceid & "").Tables(0)
                If dtpricefee.Rows.Count > 0 Then
                    feesortid = CType(dtpricefee.Rows(0)("FeesortId"), Integer)
                End If


            End If
            ' The price analysis runs only when the row has a price and a fee sort was found.
            ' Otherwise the else branch stores 0.
            If priceid > 0 And feesortid > 0 Then
                Dim dataformula As DataTable =
                        VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text,
                                                                     "select CalFormula from dbo.ItemFetchFeeSort where FeeSortID= " &
                                                                     feesortid & "").Tables(0)
                ' formulaname stays empty when the fee sort has no CalFormula row. In that case
                ' the loop below can only match a report row with an empty name.
                Dim formulaname As String = ""
                If dataformula.Rows.Count > 0 Then
                    formulaname = CType(dataformula.Rows(0)("CalFormula"), String)
                End If

                Dim FeeReport As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport

                Dim param As New Hashtable
                FeeReport.TheModule = _module
                FeeReport.FeeSortID = feesortid
                Dim pricereporttable As DataTable
                Dim pricereportfacttable As DataTable
                ' GenPriceReportTable fills pricereporttable; only its name and total columns are
                ' read below.
                FeeReport.GenPriceReportTable(priceid, pricereporttable, pricereportfacttable, param)
                Dim ghtotal As Double = 0
                Dim perengtotal As Double = 0
                Dim pericent As Double = 0
                For Each drval As DataRow In pricereporttable.Rows
                    If drval("name") = "间接费" Then
                        ' Both totals are rounded to two decimals through Format before the ratio
                        ' is taken.
                        ghtotal = CDbl(Format(drval("total"), "0.00"))
                    ElseIf drval("name") = formulaname Then
                        perengtotal = CDbl(Format(drval("total"), "0.00"))
                    End If
                Next
                ' When the formula row is missing or not positive, pericent stays 0 and the row's
                ' price becomes 0.
                If perengtotal > 0 Then
                    pericent = ghtotal/perengtotal
                End If

                ' price = row total × pericent × pe / 100. For example, a total of 1000, ghtotal
                ' 50 and perengtotal 200 give pericent 0.25; with pe 30 the stored price is 1000 ×
                ' 0.25 × 30 / 100 = 75.
                sql = String.Format(sql, dr("treeid"), SqlQuote(dr("treecode")), SqlQuote(dr("code")), SqlQuote(dr("name")),
                                    dr("total")*pericent*pe/100, sortid)
            Else
                sql = String.Format(sql, dr("treeid"), SqlQuote(dr("treecode")), SqlQuote(dr("code")), SqlQuote(dr("name")), 0, sortid)
            End If
            VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, sql)
        Next
        ' Descending treecode puts longer codes ahead of their prefixes. Children are therefore
        ' summed before their parents, and each parent's total includes its children's rolled-up
        ' amounts.
        Dim dttemp As DataTable =
                VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text,
                                                             String.Format(
                                                                 "select * from #T where sortid={0} order by treecode desc",
                                                                 sortid)).Tables(0)
        For i = 0 To dttemp.Rows.Count - 1
            ' A row counts as a parent when another row in the same group has a treecode that
            ' begins with its code. Rows without such a match keep the price computed above.
            Dim sql As String = "SELECT TOP 1 TreeId " _
                                & "	FROM #T WHERE TreeCode<>'" & SqlQuote(dttemp.Rows(i).Item("treecode")) _
                                & "' AND LEFT(TreeCode," & CType(dttemp.Rows(i).Item("treecode"), String).Trim().Length _
                                & ")='" & SqlQuote(dttemp.Rows(i).Item("treecode")) & "' and sortid =" & sortid & ""

            Dim dtchild As DataTable =
                    VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).
                        Tables(0)
            If dtchild.Rows.Count > 0 Then
                Try
                    Dim sqlformat0 As String = "update #T set price={0}  where  treeid=" & dttemp.Rows(i).Item("treeid")

                    ' Only direct children are summed: codes that extend the parent by exactly
                    ' four characters. For parent "0001", the rows "00010001" and "00010002" are
                    ' included, but "000100010001" is not; it reaches "0001" through its own
                    ' parent.
                    Dim sql1 As String =
                            "SELECT sum(price) as total  FROM #T WHERE TreeCode<>'" & SqlQuote(dttemp.Rows(i).Item("treecode")) _
                            &
                            "' AND LEFT(TreeCode," & CType(dttemp.Rows(i).Item("treecode"), String).Trim().Length _
                            & ")='" & SqlQuote(dttemp.Rows(i).Item("treecode")) _
                            & "' and len(treecode)=" & CType(dttemp.Rows(i).Item("treecode"), String).Trim().Length + 4 _
                            & " and sortid =" & sortid & ""


                    Dim dt1 As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection,
                                                                                        CommandType.Text,
                                                                                        sql1).Tables(0)
                    If dt1.Rows.Count > 0 Then
                        ' The parent's own computed price is overwritten by this sum rather than
                        ' added to it.
                        sqlformat0 = String.Format(sqlformat0, dt1.Rows(0)(0))
                    End If

                    ' Any failure in this update is swallowed, and the loop moves on to the next
                    ' row.
                    VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, sqlformat0)
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal; Nothing becomes
    ''' an empty string.
    ''' </summary>
    Private Shared Function SqlQuote(ByVal value As Object) As String
        Return CStr(value & "").Replace("'", "''")
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The dialog opens at 30.0 when no option is saved, or at the saved number otherwise. Its num
    ''' is read back whatever way the dialog closes. The result is saved, and True returned, only
    ''' when there was no prior option or the new one differs by Equals; otherwise the function
    ''' returns the default False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim obj = LoadOption()
        Dim frm As New frmCompFee()
        If obj Is Nothing Then
            frm.num = 30.0
        Else
            Dim ov = CType(obj, option_report.frm_CompFee)
            frm.loadSet(ov.num)
        End If
        frm.ShowDialog()
        Dim newobj As New option_report.frm_CompFee
        newobj.num = frm.num
        frm.Dispose()

        Dim res As Boolean
        If obj Is Nothing OrElse obj.Equals(newobj) = False Then
            SaveOption(newobj)
            res = True
        End If
        Return res
    End Function
End Class

''' <summary>
''' Lists PriceMaterial rows in the template sheet, with the row filter chosen by the saved
''' PrintType.
''' </summary>
Public Class ReportsecondMaterial
    Inherits ReportBase


    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)

    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "2.4、次要材料预算价格汇总表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "2、概算附表"
        End Get
    End Property

    '实现装载对应的模版文件
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_次要材料预算价格汇总表.cll"
        End Get
    End Property

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This follows the same pattern as the engineering report's SetReportFormat. The default type
    ''' is 1, and the option is saved, returning True, only when it is new or has changed.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim obj = LoadOption()
        Dim frm As New frmReportSecond
        If obj Is Nothing Then
            frm.SecondMaterialType = 1
        Else
            Dim ov = CType(obj, option_report.frm_SecondMaterial)
            frm.loadSet(ov.PrintType)
        End If
        frm.ShowDialog()
        Dim newobj As New option_report.frm_SecondMaterial
        newobj.PrintType = frm.SecondMaterialType
        frm.Dispose()

        Dim res As Boolean
        If obj Is Nothing OrElse obj.Equals(newobj) = False Then
            SaveOption(newobj)
            res = True
        End If
        Return res
    End Function

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, _
                                             ByVal beginSheetIndex As Integer, _
                                             ByVal endSheetIndex As Integer) As Boolean
        Try
            _module.LockConnection() '加锁

            Dim obj = LoadOption()
            If obj Is Nothing Then
                SetReportFormat()
                obj = LoadOption()
            End If
            Dim frm = CType(obj, option_report.frm_SecondMaterial)

            ' The default query keeps rows with a positive price. It drops GljCodes whose first
            ' seven characters are one of the three listed, master-supplied and main materials,
            ' and units '元' or '%'.
            Dim sql As String = " SELECT  name,unit,price,driveSortFee,memo FROM PriceMaterial where Price>0 " _
                                &
                                " and  left(GljCode,7) not in ('C110010','C110020','C110030')  " _
                                & " and mastergive=0 and IsMainMaterial =0 and unit not in('元','%') order by name "
            ' PrintType 1 replaces the Price > 0 test with a code list taken from machine, assort
            ' and ration details, and keeps the other filters. Zero-priced materials in use can
            ' therefore appear; their price cell stays blank because only positive numbers are
            ' written.
            If frm.PrintType = 1 Then
                sql =
                    " SELECT  name,unit,price,driveSortFee,memo FROM PriceMaterial where " _
                    &
                    " gljcode in(  select distinct DetailCode as GljCode from dbo.PriceMachineDetail union select distinct DetailCode as GljCode from dbo.PriceAssortDetail union select distinct GljCode from dbo.ProjRationDetail)" _
                    & " and  left(GljCode,7) not in ('C110010','C110020','C110030')  " _
                    & " and mastergive=0 and IsMainMaterial =0 and unit not in('元','%') order by name "


            End If
            Dim tb As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection,
                                                                               CommandType.Text, sql).Tables(0)

            '定义一个进度条
            Dim pb As New frmReportPB()
            pb.Show()
            pb.Close()

            Try
                With cell
                    Dim beginrow As Integer
                    Dim endrow As Integer
                    Dim lb As Integer
                    .ReDraw()
                    .Refresh()
                    .PrintGetBottomTitle(lb, endrow)
                    Dim beg As Short = CType(beginSheetIndex, Short)
                    Dim rb As Integer
                    Dim headbottom As Integer
                    Dim allrow As Integer
                    Dim colnum As Integer
                    Dim usercol As String()
                    Dim userwidth As Integer()
                    ' This first read only supplies headbottom for placing the extra column
                    ' headers below.
                    ReportCommon.ReportGetTableProperty(cell, beg, beginrow, rb, allrow, headbottom, usercol,
                                                        userwidth, False)
                    Dim maxbottomrow As Integer = headbottom
                    Dim r As Integer = 1
                    ' Each result column beyond the fifteenth gets a new sheet column inserted
                    ' from column 6. Its caption goes on row headbottom - 1 and its "[caption]"
                    ' marker on row headbottom, so the write loop can map it. The header cells on
                    ' row 3 are then merged from column 5 to the second-to-last column.
                    If tb.Columns.Count > 15 Then
                        .InsertCol(6, tb.Columns.Count - 15, 0)
                        For k As Integer = 15 To tb.Columns.Count - 1
                            .SetCellString(k - 15 + 6, headbottom - 1, beg, tb.Columns(k).Caption)
                            .SetCellString(k - 15 + 6, headbottom, beg, "[" & tb.Columns(k).Caption & "]")
                        Next
                        .MergeCells(5, 3, .GetCols(beg) - 2, 3)
                    End If
                    headbottom = 0
                    ' The table properties are read again so that usercol, userwidth and the row
                    ' values reflect any inserted columns.
                    ReportCommon.ReportGetTableProperty(cell, beg, beginrow, rb, allrow, headbottom, usercol,
                                                        userwidth, True)
                    ReportCommon.ReportFillHeadBotton(_module, cell, beg, Nothing, 1, headbottom, headbottom + rb,
                                                      beginrow)
                    ' Unlike the first report, no extra row is counted here. With rb = 20, 45 rows
                    ' give DivRem 2 remainder 5, so 40 rows are inserted for 60 in all; 40 rows
                    ' give remainder 0, so 20 rows are inserted for exactly 40.
                    If tb.Rows.Count > rb Then
                        Try
                            Dim remain As Integer = 0
                            Dim result As Integer = 0
                            Dim ninsertrow As Integer = 0
                            result = System.Math.DivRem(tb.Rows.Count, rb, remain)
                            If remain = 0 Then
                                ninsertrow = tb.Rows.Count - rb
                            Else
                                ninsertrow = rb*result
                            End If
                            ' If the insert fails, its stack trace is shown and writing continues
                            ' into the unextended area.
                            .InsertRow(headbottom + 1, ninsertrow, beg)
                        Catch ex As Exception
                            MessageBox.Show(ex.StackTrace)
                        End Try
                    End If
                    ' Uses the same column mapping as the engineering report: "[1]" gets a serial
                    ' number, bracketed names read fields, and numeric cells are written only when
                    ' positive.
                    For Each row As DataRow In tb.Rows
                        For i As Integer = 1 To .GetCols(beg) - 1
                            '是第一列，赋值序号为自然序号
                            If usercol(1) & "" = "[1]" And i = 1 Then
                                .SetCellString(1, maxbottomrow, beg, CStr(maxbottomrow - headbottom + 1))
                            ElseIf Len(usercol(i)) > 2 Then
                                Dim columnname As String = usercol(i).Substring(1, usercol(i).Length - 2)
                                If row(columnname) Is DBNull.Value = False Then
                                    If IsNumeric(row(columnname)) = True And userwidth(i) > 0 Then
                                        If row(columnname) > 0 Then
                                            Dim d As Decimal = CType(row(columnname), Decimal)
                                            Dim suff As String = New String("0"c, userwidth(i))
                                            d = CType(Format(d, "#." & suff), Decimal)
                                            .SetCellDouble(i, maxbottomrow, beg, CType(d, Double))
                                        End If
                                    Else
                                        Dim sval As String = CStr(row(columnname))
                                        .SetCellString(i, maxbottomrow, beg, sval)
                                    End If
                                End If
                            End If
                        Next
                        maxbottomrow = maxbottomrow + 1
                        r += 1
                    Next

                End With
                Return True
            Catch ex As Exception
                ' Any failure while writing shows a fixed message and returns False.
                MessageBox.Show("材料单价表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                Return False
            Finally

            End Try

        Catch ex As Exception
            ' When the outer catch runs, the function returns the Boolean default False.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The connection is unlocked on every path.
            _module.UnLockConnection() '解锁
        End Try
    End Function

End Class

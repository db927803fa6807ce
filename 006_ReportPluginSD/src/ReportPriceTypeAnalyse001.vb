' Fills a Cell template with a cost breakdown of each unit price. Price data are read from the
' project database, and each price's item costs are split into configured groups and stored in the
' session temp table #T. #T is then read back in treecode order and written to the sheet under
' group headings. SetReportFormat collects the group setup through three dialogs and saves it as
' one ^-separated option, which WriteWorkSheet requires and opens when it is missing. Column
' positions in #T and on the sheet are computed from the same item counts, so the two must change
' together.
Imports VbLibrary
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports ZalbeRex.Dialog
Imports ZalbeRex.Dialog.EngineePrice
Partial Public Class ReportPriceTypeAnalyse001
    Inherits ReportBase


    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub


    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.19、水电站土建工程费用构成分析"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_水电站土建工程费用构成分析.cll"
        End Get
    End Property



    ''' <summary>
    ''' Fills the template with one sheet row for each unit price, each indicator-priced item and
    ''' each price type, plus section rows and a total row. Each unit price is split into these
    ''' blocks: minor materials, the part 1 list, main materials, dtHR items, dtMM items and five
    ''' subtotals. Returns True when it has run, even after an early stop with a message. Returns
    ''' False when no report option can be loaded or an error stops the fill.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        ' project becomes the return value at the end and is set True only after the sheet has
        ' been fully written.
        Dim project As Boolean = False

        '判断是否有单价未选择取费
        Dim sql As String = " SELECT  *  from  ProjPrice   where  FeeSortID=-1 and pricesort=1"
        Dim dtPrice As DataTable
        dtPrice = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, sql).Tables(0)
        ' Any building-work price (pricesort 1) whose FeeSortID is still -1 stops the report
        ' before anything else is read or written. The function still returns True.
        If dtPrice.Rows.Count > 0 Then
            MessageBox.Show("建筑工程单价中有单价未选择取费,请选择之后重新生成！")
            project = True
            WriteWorkSheet = True
            Exit Function
        End If


        ' dtHR holds PriceManual items whose unit is neither 元 nor %, sorted by code. Each item
        ' gets its own column in #T and on the sheet.
        Dim sql1 As String = "select Gljcode,Name from dbo.PriceManual where unit not in ('元','%') order by gljcode"
        Dim dtHR As DataTable = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, sql1).Tables(0)

        ' dtMM holds machine items priced in 元 or % that appear as 元 detail lines of a machine
        ' (type 1) or as 元 ration details with gljsort 4.
        Dim sql2 As String = "select gljcode,name from dbo.PriceMachine where unit in ('元','%') and gljcode in (select distinct detailcode  from dbo.PriceMachineDetail where unit='元' and type=1 union select distinct GljCode from ProjRationDetail where unit='元' and gljsort=4  ) order by gljcode"
        Dim dtMM As DataTable = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, sql2).Tables(0)


        ' Gives one row per distinct price id and type name in sorts 1, 4 and 6, skipping Priceid
        ' -1 and TypeName -2. Each row becomes one unit-price row.
        Dim dtYhj As DataTable = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, "select distinct Priceid,Typename from dbo.ProjTable where TypeName <>-2 and Priceid<>-1 and sortid in(1,4,6)").Tables(0)

        ' Adds a synthetic type -1 named 未分类的单价 with order 8888, so prices without a type still
        ' get a heading row, sorted last.
        Dim dtPriceType As DataTable = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, "select PriceType,TypeName,SmallOrder from dbo.PriceType union select -1,'未分类的单价',8888 order by smallorder").Tables(0)

        ' dtDef holds rows with no price id but a non-zero amount and price. They form the
        ' indicator-priced part Ⅱ.
        Dim dtDef As DataTable = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, "select Name,unit,Amount, Price,total  from dbo.ProjTable where  Priceid=-1 and Amount<>0 and Price<>0 and sortid in(1,4,6)").Tables(0)


        ' These are last indexes, not counts: with no rows they are -1, and every loop from 0 to
        ' them runs zero times.
        Dim HRCount As Integer = dtHR.Rows.Count - 1
        Dim MMCount As Integer = dtMM.Rows.Count - 1

        Dim HaveSetFormat As Boolean = True
        ' With no saved option the setup dialogs open first. The option is then loaded again
        ' below, and the function returns False if there is still none.
        Dim tmpSetFormat As Object = LoadOption()
        If tmpSetFormat Is Nothing Then
            SetReportFormat()
        End If

        Dim YiCan As Boolean = False

        Dim tmpJCYCLJ As Object = LoadOption()
        If tmpJCYCLJ Is Nothing Then
            WriteWorkSheet = False
            Exit Function
        End If
        Dim strSetup As String = CType(tmpJCYCLJ, String)

        ' The option holds three ^-separated parts as saved by SetReportFormat: part 0 the
        ' minor-material entries, part 1 a comma list, and part 2 the main-material entries. Parts
        ' 0 and 2 may end in #flag, and their entries are separated by &. Each entry splits by |
        ' into fields: the first is its heading, and the third, when exactly three exist, lists
        ' material codes separated by *.
        Dim strZC As String = strSetup.Split("^")(0)
        Dim strJCYCLJ() As String = Split(strZC, "#")
        Dim JCYCInFormula As String()
        If strJCYCLJ.Length > 1 Then
            JCYCInFormula = strJCYCLJ(0).Split("&")
            YiCan = CBool(strJCYCLJ(1))
        Else
            JCYCInFormula = strZC.Split("&")
        End If

        Dim strCYCL As String = strSetup.Split("^")(2)
        Dim strYICAN() As String = Split(strCYCL, "#")
        Dim YICANInFormula As String()
        If strYICAN.Length > 1 Then
            YICANInFormula = strYICAN(0).Split("&")
        Else
            YICANInFormula = strCYCL.Split("&")
        End If

        Dim strGLJandXJL As String = strSetup.Split("^")(1)
        ' strXJL(0) keeps its slot in the index layout but never gets a heading or a value; only
        ' entries from index 1 are matched and shown.
        Dim strXJL() As String = strGLJandXJL.Split(",")

        ' The progress form stays open through the fill and is closed after the Try block,
        ' whichever way it ends.
        Dim SetJCYCLJ As New frmReportPB
        SetJCYCLJ.Show()
        Try
        '------------------取材料的相关数据------------------------------
        Dim sql24 As String = " SELECT A.*,B.FeeSortID , [DBO].FUN_GetUnitPreNum(B.unit) unitnum, case c.sortid when 4 then 1 when 1 then 2 when 2 then 4 when 3 then 5 when 6 then 3  when 7 then 7 when 5 then 8 end as Aftersortid  FROM ProjTable A left join  ProjPrice B on  a.PriceID =B.priceID , ProjTablesort c  where   a.sortid=c.sortid and a.sortid in(1,4,6) order by Aftersortid ,A.Treecode "
        Dim dsCell As DataTable = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, sql24).Tables(0)

        Dim create As String = ""
        ' SELECT … INTO creates #T with one dummy row, and this delete empties it before real rows
        ' go in. #T is a session temp table, so every statement below must run on this same
        ' connection.
        Dim drop As String = "delete from  #T"
        Dim columns As String = ""
        Dim insertValue As String = ""
        Dim updateValue As String = ""
        Dim gljBCount As Integer = 0
        Dim yhjBCount As Integer = 0
        Dim gljJCount As Integer = 0
        Dim gljDCount As Integer = 0
        Dim gljXJL As Integer = 0
        Dim detSum As String = ""
        Dim YSYColumn As String = ""


        Dim InYNCLF As String = ""
        Dim PieceColumn As String = ""
        Dim JCJCOLUMN As String = ""
        Dim OtherColumn As String = ""


        ' Builds the #T columns in a fixed order: part 0 entries, part 1 entries, part 2 entries,
        ' dtHR items, dtMM items, then five sums. For example, 2, 3, 1, 4 and 2 items give
        ' Class0–1, Class2–4, Class5, Class6–9, Class10–11 and sums Class12–16. create, columns,
        ' updateValue and insertValue grow in step, so their positions line up.
        For i1 As Integer = 0 To UBound(JCYCInFormula, 1)
            create = create & "cast(0 as decimal(18,2)) as Class" & i1.ToString & ","
            columns = columns & "Class" & i1.ToString & ","
            updateValue = updateValue & "sum(Class" & i1.ToString & ") as Class" & i1.ToString & ","
            insertValue = insertValue & "0,"
            ' The part 0 entry headed 其他材料 is remembered, and after each insert its value is
            ' overwritten with the leftover material cost.
            If JCYCInFormula(i1).Split("|")(0) = "其他材料" Then
                YSYColumn = "Class" & i1.ToString
            End If
        Next
        ' gljDCount, gljXJL, yhjBCount and gljBCount are the first Class indexes of the part 1,
        ' part 2, dtHR and dtMM blocks. gljJCount stays 0 for the part 0 block.
        gljDCount = UBound(JCYCInFormula, 1) + 1

        For i2 As Integer = gljDCount To gljDCount + UBound(strXJL, 1)
            create = create & "cast(0 as decimal(18,2)) as Class" & i2.ToString & ","
            columns = columns & "Class" & i2.ToString & ","

            updateValue = updateValue & "sum(Class" & i2.ToString & ") as Class" & i2.ToString & ","

            insertValue = insertValue & "0,"
        Next

        gljXJL = UBound(JCYCInFormula, 1) + 1 + UBound(strXJL, 1) + 1

        For i3 As Integer = gljXJL To gljXJL + UBound(YICANInFormula, 1)
            create = create & "cast(0 as decimal(18,2)) as Class" & i3.ToString & ","

            updateValue = updateValue & "sum(Class" & i3.ToString & ") as Class" & i3.ToString & ","

            columns = columns & "Class" & i3.ToString & ","
            insertValue = insertValue & "0,"
        Next
        yhjBCount = UBound(JCYCInFormula, 1) + 1 + UBound(strXJL, 1) + 1 + UBound(YICANInFormula, 1) + 1

        For i4 As Integer = yhjBCount To yhjBCount + HRCount

            create = create & "cast(0 as decimal(18,2)) as Class" & i4.ToString & ","
            columns = columns & "Class" & i4.ToString & ","
            updateValue = updateValue & "sum(Class" & i4.ToString & ") as Class" & i4.ToString & ","
            insertValue = insertValue & "0,"
        Next

        gljBCount = UBound(JCYCInFormula, 1) + 1 + UBound(strXJL, 1) + 1 + UBound(YICANInFormula, 1) + 1 + HRCount + 1

        For i5 As Integer = gljBCount To gljBCount + MMCount
            create = create & "cast(0 as decimal(18,2)) as Class" & i5.ToString & ","

            columns = columns & "Class" & i5.ToString & ","
            updateValue = updateValue & "sum(Class" & i5.ToString & ") as Class" & i5.ToString & ","
            insertValue = insertValue & "0,"
        Next

        For i6 As Integer = gljBCount + MMCount + 1 To gljBCount + MMCount + 5
            create = create & "cast(0 as decimal(18,2)) as Class" & i6.ToString & ","

            columns = columns & "Class" & i6.ToString & ","
            updateValue = updateValue & "sum(Class" & i6.ToString & ") as Class" & i6.ToString & ","
            insertValue = insertValue & "0,"
        Next

        ' The five sums follow the dtMM block in this order: dtMM total, dtHR total, part 2 total,
        ' part 1 total, and all C-coded material cost minus the part 2 total. Each unit-price
        ' insert writes them in the same order.
        Dim MMSumIndex As Integer = gljBCount + MMCount + 1
        Dim HRSumIndex As Integer = gljBCount + MMCount + 2
        Dim YCSumIndex As Integer = gljBCount + MMCount + 3
        Dim XJLSumIndex As Integer = gljBCount + MMCount + 4
        Dim ZCSumIndex As Integer = gljBCount + MMCount + 5

        detSum = "Class" & MMSumIndex.ToString
        JCJCOLUMN = "Class" & HRSumIndex.ToString
        PieceColumn = "Class" & YCSumIndex.ToString
        InYNCLF = "Class" & XJLSumIndex.ToString
        OtherColumn = "Class" & ZCSumIndex.ToString

        ' Drops the trailing comma from each list.
        create = create.Remove(create.Length - 1, 1)
        columns = columns.Remove(columns.Length - 1, 1)
        insertValue = insertValue.Remove(insertValue.Length - 1, 1)
        updateValue = updateValue.Remove(updateValue.Length - 1, 1)

        ' Every Class column is decimal(18,2), so each stored value is rounded to two places.
        Dim createstring As String = "select 0 as sortid, 0 as treeid,  cast(''as varchar(100)) as treecode ,  cast(''as varchar(100)) as code ,  cast(''as varchar(100)) as unit  ,cast(''as varchar(100)) as name , " & create & ",cast(0 as decimal(18,2)) as Amount,cast(0 as decimal(18,2)) as Price,cast(0 as decimal(18,2)) as total ,-1 as TypeName  into #T"

        DataLayer.SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, createstring)
        DataLayer.SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, drop)
        ' One sheet row is inserted for each unit price, indicator item and price type. The three
        ' section rows added later are not counted here.
        Dim RowCount As Integer = dtYhj.Rows.Count + dtDef.Rows.Count + dtPriceType.Rows.Count
        Dim curreport As AxCELL50Lib.AxCell = cell
        ' Sheet column groups from column 7 run dtHR, part 2, part 0, dtMM, then part 1, each
        ' followed by a 小计 column. These inserts size each group to its item count, and part 1
        ' gets Length − 1 columns because its entry 0 is not shown.
        curreport.InsertCol(8, HRCount + 1, 0)
        curreport.InsertCol(8 + HRCount + 1 + 1, YICANInFormula.Length, 0)
        curreport.InsertCol(8 + HRCount + 1 + 1 + YICANInFormula.Length + 1, JCYCInFormula.Length, 0)
        curreport.InsertCol(8 + HRCount + 1 + 1 + YICANInFormula.Length + 1 + JCYCInFormula.Length + 1, MMCount + 1, 0)
        curreport.InsertCol(8 + HRCount + 1 + 1 + YICANInFormula.Length + 1 + JCYCInFormula.Length + 1 + MMCount + 1 + 1, strXJL.Length - 1, 0)
        ' The row 1 title spans all columns. Row 3 gets one merged heading per group, and the last
        ' one reaches the final column.
        curreport.MergeCells(1, 1, curreport.GetCols(0), 1)
        curreport.MergeCells(7, 3, 7 + HRCount + 1, 3)
        curreport.MergeCells(7 + HRCount + 1 + 1, 3, 7 + HRCount + 1 + 1 + YICANInFormula.Length, 3)
        curreport.MergeCells(7 + HRCount + 1 + 1 + YICANInFormula.Length + 1, 3, 7 + HRCount + 1 + 1 + YICANInFormula.Length + 1 + JCYCInFormula.Length, 3)
        curreport.MergeCells(7 + HRCount + 1 + 1 + YICANInFormula.Length + 1 + JCYCInFormula.Length + 1, 3, 7 + HRCount + 1 + 1 + YICANInFormula.Length + 1 + JCYCInFormula.Length + 1 + MMCount + 1, 3)

        curreport.MergeCells(7 + HRCount + 1 + 1 + YICANInFormula.Length + 1 + JCYCInFormula.Length + 1 + MMCount + 1 + 1, 3, curreport.GetCols(0), 3)

        curreport.InsertRow(7, RowCount, 0)
        curreport = Nothing

        ' The progress bar is sized to the number of unit prices.
        SetJCYCLJ.setPB(dtYhj.Rows.Count, 0)
        Dim obb As Integer
        For obb = 0 To dtPriceType.Rows.Count - 1
            ' Smallorder is zero-padded to four digits, so 5 gives 0005 and 8888 gives 8888.
            ' Treecode 0001 plus this value becomes the type's heading row, and GetBigWrite
            ' supplies the codes 一, 二 and so on.
            Dim smallorder As Integer = dtPriceType.Rows(obb)("Smallorder")
            Dim smallorderString As String
            If smallorder < 10 Then
                smallorderString = "000" & smallorder.ToString
            End If
            If smallorder >= 10 And smallorder < 100 Then
                smallorderString = "00" & smallorder.ToString
            End If
            If smallorder >= 100 And smallorder < 1000 Then
                smallorderString = "0" & smallorder.ToString
            End If
            If smallorder >= 1000 And smallorder < 10000 Then
                smallorderString = smallorder.ToString
            End If
            Dim insterstring As String = "insert into #T (treecode,code,name,typeName,sortid,treeid ,Price,Amount,total,{9}) values('{0}','{1}','{2}',{3},{4},{5},{6},{7},{8},{10})"
            ' Price-type rows use sortid -100 and treeid 0 and keep zero in every value column.
            ' They are headings only, and treeid 0 keeps them out of the total. Brackets become
            ' full-width and quotes are doubled before the name goes into SQL.
            DataLayer.SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, String.Format(insterstring, "0001" & smallorderString, GetBigWrite(obb + 1), CStr(dtPriceType.Rows(obb)("typeName")).Replace("(", "（").Replace(")", "）").Replace("'", "''"), dtPriceType.Rows(obb)("PriceType"), -100, 0, 0, 0, 0, columns, insertValue))
        Next

        Dim sortId As Integer = 0
        For Each dr As DataRow In dtYhj.Rows

            ' sortId numbers the unit prices from 1 and becomes both the code shown and the
            ' treeid.
            sortId = sortId + 1
            ' When PBAdd returns True the loop stops, and the remaining prices get no rows.
            If SetJCYCLJ.PBAdd(1) = True Then
                Exit For
            End If
            Dim pricesortId As String
            Dim polic As Integer = CType(Val(dr("PriceId") & ""), Integer)
            Dim yhjType As Integer = CType(Val(dr("typename") & ""), Integer)
            ' Untyped prices (type -1) get 8888 plus a four-digit sequence; sortId 5 gives
            ' 88880005, which places them under the 未分类的单价 heading 00018888.
            If yhjType = -1 Then
                If sortId < 10 Then
                    pricesortId = "8888000" & sortId.ToString
                End If
                If sortId >= 10 And sortId < 100 Then
                    pricesortId = "888800" & sortId.ToString
                End If
                If sortId >= 100 And sortId < 1000 Then
                    pricesortId = "88880" & sortId.ToString
                End If
                If sortId >= 1000 And sortId < 10000 Then
                    pricesortId = "8888" & sortId.ToString
                End If

            Else
                ' A typed price's key is its type's four-digit order plus a four-digit sequence.
                ' Order 3 and sortId 12 give 00030012, so treecode 000100030012 sorts right after
                ' its heading 00010003.
                Dim SmallOrderstr As String = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, String.Format("select smallorder from PriceType where PriceType={0}", yhjType)).Tables(0).Rows(0).Item(0)
                Dim smallorder As Double = CType(SmallOrderstr, Double)
                If smallorder < 10 Then
                    pricesortId = "000" & SmallOrderstr.ToString
                End If
                If smallorder >= 10 And smallorder < 100 Then
                    pricesortId = "00" & SmallOrderstr.ToString
                End If
                If smallorder >= 100 And smallorder < 1000 Then
                    pricesortId = "0" & SmallOrderstr.ToString
                End If
                If smallorder >= 1000 And smallorder < 10000 Then
                    pricesortId = SmallOrderstr.ToString
                End If

                If sortId < 10 Then
                    pricesortId = pricesortId & "000" & sortId.ToString
                End If
                If sortId >= 10 And sortId < 100 Then
                    pricesortId = pricesortId & "00" & sortId.ToString
                End If
                If sortId >= 100 And sortId < 1000 Then
                    pricesortId = pricesortId & "0" & sortId.ToString
                End If
                If sortId >= 1000 And sortId < 10000 Then
                    pricesortId = pricesortId & sortId.ToString
                End If

            End If
            ' The first ProjTable row of this price with a positive amount supplies the tree id
            ' passed to PR_Report_TableSumGLj and the quantity that item amounts are scaled from.
            ' yhjtotalQuantity stays 1 when no such row exists.
            Dim dtDetail As DataTable = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, String.Format("select top 1 TreeID ,Amount,unit from ProjTable where Priceid={0} and Amount >0", polic)).Tables(0)
            Dim tableRecordCode As Integer = -1
            Dim yhjtotalQuantity As Decimal = 1
            Dim YHJDetailWei As Decimal = 1
            Dim YHJdweiString As String = ""
            If dtDetail.Rows.Count >= 1 Then
                tableRecordCode = dtDetail.Rows(0).Item(0)
                yhjtotalQuantity = dtDetail.Rows(0).Item(1)
                YHJdweiString = dtDetail.Rows(0).Item("unit") & ""
                YHJDetailWei = Val(YHJdweiString)
                If YHJDetailWei <= 0 Then
                    YHJDetailWei = 1
                End If
            Else
                tableRecordCode = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, String.Format("select top 1 TreeID  from ProjTable where Priceid={0}  ", polic)).Tables(0).Rows(0).Item(0)
            End If
            Dim dtPriceInfo As DataTable = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, String.Format("select unit,  FeeSortid ,Name,price from ProjPrice where Priceid={0}", polic)).Tables(0)

            Dim fid As Integer = CType(dtPriceInfo.Rows(0).Item("FeeSortid"), Integer)

            Dim YHJDW As String = (dtPriceInfo.Rows(0).Item("unit") & "")
            ' Val reads the leading number of the price unit, so Price is the price per single
            ' unit; 5000 per "100m3" gives 50. A zero or non-numeric unit divides by 1.
            Dim YHJdwei As Decimal = Val(YHJDW)
            If YHJdwei <= 0 Then YHJdwei = 1

            Dim YHJName As String = (dtPriceInfo.Rows(0).Item("Name"))
            Dim Price As Decimal = (dtPriceInfo.Rows(0).Item("Price") / YHJdwei)

            ' One array per block, sized like the #T columns: dblj for part 0, dbld for part 1,
            ' dblb for dtHR, dbljc for dtMM and dbljd for part 2.
            Dim dblj(UBound(JCYCInFormula, 1)) As Decimal
            Dim dbld(UBound(strXJL, 1)) As Decimal
            Dim dblb(HRCount) As Decimal
            Dim dbljc(MMCount) As Decimal
            Dim dbljd(UBound(YICANInFormula, 1)) As Decimal
            Dim TotalQuantity As Decimal = 0
            ''对合计和辅材进行赋值
            Dim dtamount As DataTable = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, String.Format("select Amount,unit  from ProjTable where Priceid={0} and TypeName={1}", polic, yhjType)).Tables(0)

            ' TotalQuantity sums the amounts of every ProjTable row with this price and type. Item
            ' costs below are scaled by TotalQuantity / yhjtotalQuantity.
            For ia As Integer = 0 To dtamount.Rows.Count - 1

                Dim theYHJdWeiSt As Decimal = CType(Val(dtamount.Rows(ia)("unit") & ""), Decimal)
                If theYHJdWeiSt <= 0 Then theYHJdWeiSt = 1
                TotalQuantity = TotalQuantity + dtamount.Rows(ia).Item("Amount")
            Next

            ' Returns the per-item rows (gljcode, Price, Amount, unit) of the sample tree record.
            ' Price is overwritten for C-coded items before any block is summed.
            Dim dtgljHJ As DataTable = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, "exec PR_Report_TableSumGLj " & tableRecordCode.ToString).Tables(0)

            Dim sumjcMMF As Decimal = 0
            Dim sumjcYCLF As Decimal = 0
            Dim sumdZz As Decimal = 0
            Dim sumdYCLF As Decimal = 0
            Dim sumbZz As Decimal = 0
            Dim sumbYcLf As Decimal = 0
            If dtgljHJ.Rows.Count > 0 Then
                ' Walks backwards so rows can be removed without skipping any. Codes starting with
                ' CHNT are removed, so no block counts them.
                For ib As Int16 = dtgljHJ.Rows.Count - 1 To 0 Step -1
                    Dim Gljcode As String = Trim("" & dtgljHJ.Rows(ib).Item("gljcode"))
                    If Gljcode.ToUpper.StartsWith("C") Then
                        If Gljcode.ToUpper.StartsWith("CHNT") Then
                            dtgljHJ.Rows.Remove(dtgljHJ.Rows(ib))
                        Else
                            ' Other C codes are repriced from priceMaterial, using limitPrice
                            ' unless it is 0. A kg or 公斤 price is multiplied by 1000 when the item
                            ' row is in t.
                            Dim dtgljDeName As DataTable = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, String.Format(" select  unit,  case limitPrice when 0 then price else limitPrice  end as price from priceMaterial where gljcode='{0}' ", Gljcode.Replace("'", "''"))).Tables(0)

                            If dtgljDeName.Rows(0).Item("unit") = "kg" Or dtgljDeName.Rows(0).Item("unit") = "公斤" Then
                                If dtgljHJ.Rows(ib).Item("unit") <> "t" Then
                                    dtgljHJ.Rows(ib).Item("Price") = dtgljDeName.Rows(0).Item("Price")
                                Else
                                    dtgljHJ.Rows(ib).Item("Price") = dtgljDeName.Rows(0).Item("Price") * 1000
                                End If
                            Else
                                dtgljHJ.Rows(ib).Item("Price") = dtgljDeName.Rows(0).Item("Price")
                            End If
                            ' sumjcMMF is the cost of all kept C items, each TotalQuantity × Price
                            ' × Amount / yhjtotalQuantity; for example 200 × 5 × 3 / 100 = 30.
                            sumjcMMF = sumjcMMF + (TotalQuantity * dtgljHJ.Rows(ib).Item("Price") * dtgljHJ.Rows(ib).Item("Amount")) / yhjtotalQuantity
                        End If
                    End If
                Next
                For isum As Integer = 0 To UBound(JCYCInFormula, 1)
                    dblj(isum) = 0
                    Dim strTiao() As String = JCYCInFormula(isum).Split("|")
                    ' Only entries with exactly three |-fields count. Each code in the third field
                    ' adds the cost of matching items, compared without regard to case, and
                    ' entries of any other shape stay 0.
                    If UBound(strTiao, 1) = 2 Then
                        Dim strZu() As String = strTiao(2).Split("*")
                        For i As Int16 = 0 To UBound(strZu, 1)
                            For ib As Int16 = 0 To dtgljHJ.Rows.Count - 1
                                If Trim("" & dtgljHJ.Rows(ib).Item("gljcode")).ToUpper = strZu(i).ToUpper Then
                                    dblj(isum) = dblj(isum) + (TotalQuantity * dtgljHJ.Rows(ib).Item("Price") * dtgljHJ.Rows(ib).Item("Amount")) / yhjtotalQuantity
                                End If
                            Next
                        Next
                    End If
                Next

                For isum2 As Integer = 0 To UBound(JCYCInFormula, 1)
                    sumjcYCLF = sumjcYCLF + dblj(isum2)
                Next
                ' Part 2 entries are summed the same way into dbljd and sumdZz.
                For ibc As Integer = 0 To UBound(YICANInFormula, 1)
                    dbljd(ibc) = 0
                    Dim bcc1() As String = YICANInFormula(ibc).Split("|")
                    If UBound(bcc1, 1) = 2 Then
                        Dim bcc2() As String = bcc1(2).Split("*")
                        For ibcc As Int16 = 0 To UBound(bcc2, 1)
                            For ib1 As Int16 = 0 To dtgljHJ.Rows.Count - 1
                                If Trim("" & dtgljHJ.Rows(ib1).Item("gljcode")).ToUpper = bcc2(ibcc).ToUpper Then
                                    dbljd(ibc) = dbljd(ibc) + (TotalQuantity * dtgljHJ.Rows(ib1).Item("Price") * dtgljHJ.Rows(ib1).Item("Amount")) / yhjtotalQuantity
                                End If
                            Next
                        Next
                    End If
                Next
                For ibcc1 As Integer = 0 To UBound(YICANInFormula, 1)
                    sumdZz = sumdZz + dbljd(ibcc1)
                Next


                ' Each dtHR and dtMM item takes the cost of items with its code, and their totals
                ' become the dtHR and dtMM sums.
                For ibb1 As Integer = 0 To HRCount
                    dblb(ibb1) = 0
                    Dim Gljcode As String = Trim("" & dtHR.Rows(ibb1).Item("Gljcode")).ToUpper

                    For ib As Int16 = 0 To dtgljHJ.Rows.Count - 1
                        If Trim("" & dtgljHJ.Rows(ib).Item("gljcode")).ToUpper = Gljcode Then
                            dblb(ibb1) = dblb(ibb1) + (TotalQuantity * dtgljHJ.Rows(ib).Item("Price") * dtgljHJ.Rows(ib).Item("Amount")) / yhjtotalQuantity

                        End If

                    Next
                Next
                For ibb2 As Integer = 0 To HRCount
                    sumdYCLF = sumdYCLF + dblb(ibb2)
                Next

                For ibb As Integer = 0 To MMCount
                    dbljc(ibb) = 0

                    Dim Gljcode As String = Trim("" & dtMM.Rows(ibb).Item("Gljcode")).ToUpper
                    For ib As Int16 = 0 To dtgljHJ.Rows.Count - 1
                        If Trim("" & dtgljHJ.Rows(ib).Item("gljcode")).ToUpper = Gljcode Then
                            dbljc(ibb) = dbljc(ibb) + (TotalQuantity * dtgljHJ.Rows(ib).Item("Price") * dtgljHJ.Rows(ib).Item("Amount")) / yhjtotalQuantity
                        End If
                    Next
                Next

                For ibb0 As Integer = 0 To MMCount
                    sumbZz = sumbZz + dbljc(ibb0)
                Next
            End If

            Dim DataListfz As New Hashtable
            Dim dtJCYC As DataTable
            Dim dtJZZ As DataTable

            Dim pfr As New PriceAbalyseReport
            pfr.TheModule = _Module
            pfr.FeeSortID = fid

            ' Fills dtJCYC with named cost lines for this price id, using FeeSortID.
            pfr.GenPriceReportTable(polic, dtJCYC, dtJZZ, DataListfz)

            If dtJCYC.Rows.Count > 0 Then

                For Ji As Integer = 1 To UBound(strXJL, 1)

                    dbld(Ji) = 0
                    Dim xjlName As String = strXJL(Ji)
                    For jiJCYC As Integer = 0 To dtJCYC.Rows.Count - 1
                        ' For each part 1 entry from index 1, the total of the dtJCYC line with
                        ' the same name is scaled by TotalQuantity / YHJdwei. A later match
                        ' replaces an earlier one rather than adding to it.
                        If xjlName = dtJCYC.Rows(jiJCYC)("name") Then

                            dbld(Ji) = (TotalQuantity * dtJCYC.Rows(jiJCYC)("total")) / YHJdwei
                        End If
                    Next
                Next

                For Ji As Integer = 0 To UBound(strXJL, 1)
                    sumbYcLf = sumbYcLf + dbld(Ji)
                Next

            End If
            ' Values are joined in the same order as columns and end with the five sums.
            Dim strdbj As String = ""
            For i1 As Integer = 0 To UBound(JCYCInFormula, 1)
                strdbj = strdbj & dblj(i1) & ","
            Next
            For i2 As Integer = 0 To UBound(strXJL, 1)
                strdbj = strdbj & dbld(i2) & ","
            Next

            For i3 As Integer = 0 To UBound(YICANInFormula, 1)
                strdbj = strdbj & dbljd(i3) & ","

            Next
            For i4 As Integer = 0 To HRCount
                strdbj = strdbj & dblb(i4) & ","
            Next
            For iga As Integer = 0 To MMCount
                strdbj = strdbj & dbljc(iga) & ","
            Next
            strdbj = strdbj & sumbZz & ","
            strdbj = strdbj & sumdYCLF & ","
            strdbj = strdbj & sumdZz & ","
            strdbj = strdbj & sumbYcLf & ","
            strdbj = strdbj & CType(sumjcMMF - sumdZz, String)
            Dim iString As String = "Insert into #T (sortid,treecode,code,unit,Name,Amount,Price,total,TypeName,{0},treeid)values(0,'{1}','{2}','{3}','{4}',{5},{6},{7},{8},{9},{10})"
            ' Unit-price rows use sortid 0, with code and treeid equal to sortId, and total =
            ' TotalQuantity × Price.
            iString = String.Format(iString, _
                               columns, "0001" & pricesortId, sortId.ToString, YHJdweiString.Replace("'", "''"), YHJName.Replace("'", "''"), TotalQuantity, Price, TotalQuantity * Price, yhjType, strdbj, sortId)

            DataLayer.SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, iString)


            If YSYColumn <> "" Then

                ' 其他材料 becomes C material cost minus the part 2 and part 0 totals, for example
                ' 1000 − 400 − 250 = 350. The part 0 columns then add up to the 1000 − 400 = 600
                ' shown as their subtotal.
                Dim iIterme As String = String.Format("UPDATE #T SET {0} ={1}  where treeid={2}", YSYColumn, (sumjcMMF - sumdZz - sumjcYCLF), sortId)

                DataLayer.SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, iIterme)
            End If

        Next


        For isortDeft As Integer = 0 To dtDef.Rows.Count - 1
            Dim DefName As String = dtDef.Rows(isortDeft)("Name")
            Dim DefUnit As String = dtDef.Rows(isortDeft)("UNit")
            Dim DefQuantity As Decimal = dtDef.Rows(isortDeft)("Amount")
            Dim DefPrice As Decimal = dtDef.Rows(isortDeft)("Price")
            Dim DefTotal As Decimal = dtDef.Rows(isortDeft)("Price") * dtDef.Rows(isortDeft)("Amount")

            ' A % unit means the price is a percentage, so the total is divided by 100; amount 2
            ' and price 150 give 3.
            If DefUnit = "%" Then
                DefTotal = DefTotal / 100
            End If
            Dim pricesortId As String = ""
            ' Indicator rows get treecode 00039999 plus a four-digit index from 0, so they sort
            ' under the Ⅱ heading 0003. Their code and treeid continue numbering after the last
            ' sortId.
            If isortDeft < 10 Then
                pricesortId = "9999000" & isortDeft.ToString
            End If
            If isortDeft >= 10 And isortDeft < 100 Then
                pricesortId = "999900" & isortDeft.ToString
            End If
            If isortDeft >= 100 And isortDeft < 1000 Then
                pricesortId = "99990" & isortDeft.ToString
            End If
            If isortDeft >= 1000 And isortDeft < 10000 Then
                pricesortId = "9999" & isortDeft.ToString
            End If
            ' sortid -200 marks indicator rows. Their Class columns stay zero, and they are left
            ' out of the total below.
            Dim iString As String = "Insert into #T (sortid,treecode,code,unit,Name,Amount,Price,total,TypeName,{0},treeid)values(-200,'{1}','{2}','{3}','{4}',{5},{6},{7},{8},{9},{10})"

            iString = String.Format(iString, _
                               columns, "0003" & pricesortId, (sortId + isortDeft + 1).ToString, DefUnit.Replace("'", "''"), DefName.Replace("'", "''"), DefQuantity, DefPrice, DefTotal, -1, insertValue, sortId + isortDeft + 1)
            DataLayer.SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, iString)

        Next

        ' Section rows are placed by treecode: 0001 (Ⅰ) sorts before all price rows, 0002 (the
        ' total, treeid -1000) comes after part Ⅰ, and 0003 (Ⅱ) comes before the indicator rows.
        Dim iString0 As String = "Insert into #T (sortid,treecode,code,unit,Name,Amount,Price,total,TypeName,{0},treeid)values(-300,'{1}','{2}','{3}','{4}',{5},{6},{7},{8},{9},{10})"
        iString0 = String.Format(iString0, _
                           columns, "0001", "Ⅰ", "", "以单价计算部分", 0, 0, 0, -1, insertValue, 0)
        DataLayer.SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, iString0)

        Dim iString1 As String = "Insert into #T (sortid,treecode,code,unit,Name,Amount,Price,total,TypeName,{0},treeid)values(-300,'{1}','{2}','{3}','{4}',{5},{6},{7},{8},{9},{10})"
        iString1 = String.Format(iString1, _
                           columns, "0003", "Ⅱ", "", "以指标计算部分", 0, 0, 0, -1, insertValue, 0)
        DataLayer.SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, iString1)


        Dim iString2 As String = "Insert into #T (sortid,treecode,code,unit,Name,Amount,Price,total,TypeName,{0},treeid)values(-300,'{1}','{2}','{3}','{4}',{5},{6},{7},{8},{9},{10})"
        iString2 = String.Format(iString2, _
                columns, "0002", "", "", "单价部分投资合计", 0, 0, 0, -1, insertValue, -1000)
        DataLayer.SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, iString2)

        ' Sums every Class column and total over unit-price rows only: treeid > 0 excludes heading
        ' and section rows, and sortid <> -200 excludes indicator rows. Amount and Price are not
        ' summed.
        Dim updateSql As String = "SELECT " & updateValue & ",sum (total ) as total from #T where treeid>0 and sortid<>-200 "
        Dim dtUpdate As DataTable = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, updateSql).Tables(0)
        Dim strSaveValue As String = ""
        For intCol As Integer = 0 To dtUpdate.Columns.Count - 1
            Dim cellValue As Object = dtUpdate.Rows(0).Item(intCol)
            ' With no unit-price rows SUM returns NULL, which is written as 0.
            If IsDBNull(cellValue) Then cellValue = 0
            ' Builds name= value pairs such as "Class0= 12.5,total= 300" for the update of the
            ' treeid -1000 row.
            strSaveValue = strSaveValue & dtUpdate.Columns(intCol).ColumnName & "" & "= " & CType(cellValue, String) & ","
        Next
        strSaveValue = strSaveValue.Remove(strSaveValue.Length - 1, 1)
        Dim strChange As String = String.Format("Update #T set {0} where treeid=-1000", strSaveValue)
        DataLayer.SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, strChange)

        Dim dt As DataTable
        ' Ordering by treecode gives the sheet order: Ⅰ, each type heading followed by its prices,
        ' the part Ⅰ total, Ⅱ, then the indicator rows.
        dt = DataLayer.SqlHelper.ExecuteDataset(_Module.Connection, CommandType.Text, "select * from #T order by treecode").Tables(0)

            With cell
                Dim rowBeginSheet As Short, rowMaxSheet As Short
                .PrintGetBottomTitle(rowBeginSheet, rowMaxSheet)
                Dim curSheet As Short = CType(beginSheetIndex, Short)

                Dim RowHeadEnd As Integer, RowDataBegin As Integer, ColSum As Integer, RowBottonBegin As Integer, iPage As Integer
                Dim strField() As String, ColInNumDigital() As Integer
                Dim offset As Integer = 1
                ' Reads the row and column layout from the template. iPage is never assigned and
                ' stays 0, so the head and bottom fill covers the first page's ranges.
                ReportCommon.ReportGetTableProperty(cell, curSheet, RowDataBegin, RowBottonBegin, ColSum, RowHeadEnd, strField, ColInNumDigital, True)
                ReportCommon.ReportFillHeadBotton(_Module, cell, curSheet, Nothing, _
                                        iPage * RowDataBegin + 1, _
                                        iPage * RowDataBegin + RowHeadEnd, _
                                        iPage * RowDataBegin + RowHeadEnd + RowBottonBegin, _
                                        (iPage + 1) * RowDataBegin)

                ' Row 4 holds the item headings of each group, in the column order opened by
                ' InsertCol above.
                For ra As Integer = 0 To HRCount
                    .SetCellString(7 + ra, 4, 0, dtHR.Rows(ra).Item("Name"))
                Next
                .SetCellString(7 + HRCount + 1, 4, 0, "小计")

                For jcmm As Integer = 0 To YICANInFormula.Length - 1
                    Dim icmm As String = YICANInFormula(jcmm)
                    Dim icc() As String = icmm.Split("|")
                    .SetCellString(7 + HRCount + 1 + 1 + jcmm, 4, 0, icc(0))
                Next
                .SetCellString(7 + HRCount + 1 + YICANInFormula.Length + 1, 4, 0, "小计")

                For jcy As Integer = 0 To UBound(JCYCInFormula, 1)
                    Dim icmm As String = (JCYCInFormula(jcy))
                    Dim icc() As String = icmm.Split("|")
                    .SetCellString(7 + HRCount + 1 + YICANInFormula.Length + 1 + 1 + jcy, 4, 0, icc(0))
                Next

                .SetCellString(7 + HRCount + 1 + YICANInFormula.Length + 1 + 1 + UBound(JCYCInFormula, 1) + 1, 4, 0, "小计")

                For ija As Integer = 0 To MMCount
                    .SetCellString(7 + HRCount + 1 + YICANInFormula.Length + 1 + 1 + UBound(JCYCInFormula, 1) + 1 + 1 + ija, 4, 0, dtMM.Rows(ija).Item("Name"))
                Next
                .SetCellString(7 + HRCount + 1 + YICANInFormula.Length + 1 + 1 + UBound(JCYCInFormula, 1) + 1 + 1 + MMCount + 1, 4, 0, "小计")

                For ije As Integer = 1 To UBound(strXJL, 1)

                    .SetCellString(7 + HRCount + 1 + YICANInFormula.Length + 1 + 1 + UBound(JCYCInFormula, 1) + 1 + 1 + MMCount + 1 + ije, 4, 0, strXJL(ije))
                Next

                .SetCellString(7 + HRCount + 1 + YICANInFormula.Length + 1 + 1 + UBound(JCYCInFormula, 1) + 1 + 1 + MMCount + 1 + UBound(strXJL, 1) + 1, 4, 0, "小计")

                Dim data As DataRow

                ' ExcelCol is a row number: data rows start at RowHeadEnd and advance by one per
                ' #T row.
                Dim ExcelCol As Integer = RowHeadEnd
                Dim jiage As Integer = 10000
                Dim btyCount As Integer = 0
                For Each data In dt.Rows
                    ' Unit-price and indicator rows get a running number in column 1, while
                    ' heading and section rows show their code.
                    If data.Item("sortid") = 0 Or data.Item("sortid") = -200 Then
                        btyCount = btyCount + 1
                        .SetCellString(1, ExcelCol, 0, btyCount.ToString & "")
                    Else
                        .SetCellString(1, ExcelCol, 0, data.Item("code") & "")
                    End If
                    .SetCellString(2, ExcelCol, 0, data.Item("name") & "")
                    .SetCellString(3, ExcelCol, 0, data.Item("unit") & "")
                    .SetCellDouble(4, ExcelCol, 0, data.Item("amount"))
                    .SetCellDouble(5, ExcelCol, 0, data.Item("Price"))
                    ' Totals and block values are divided by 10000 (jiage) before they are
                    ' written, so 125000 becomes 12.5. Amount and price are written unscaled.
                    .SetCellDouble(6, ExcelCol, 0, data.Item("total") / jiage)

                    For igl As Integer = 0 To HRCount
                        .D(7 + igl, ExcelCol, 0, data.Item("Class" & (yhjBCount + igl).ToString) / jiage)
                    Next
                    .D(7 + HRCount + 1, ExcelCol, 0, data.Item(JCJCOLUMN) / jiage)

                    For igl As Integer = 0 To YICANInFormula.Length - 1
                        .D(7 + HRCount + 1 + 1 + igl, ExcelCol, 0, data.Item("Class" & (gljXJL + igl).ToString) / jiage)

                    Next
                    .D(7 + HRCount + 1 + YICANInFormula.Length + 1, ExcelCol, 0, data.Item(PieceColumn) / jiage)

                    For igl As Integer = 0 To UBound(JCYCInFormula, 1)
                        ' Part 0 values start at Class0 because gljJCount is 0. The subtotal after
                        ' them comes from the last sum, all C material cost minus the part 2
                        ' total.
                        .D(7 + HRCount + 1 + YICANInFormula.Length + 1 + 1 + igl, ExcelCol, 0, data.Item("Class" & (gljJCount + igl).ToString) / jiage)
                    Next
                    .D(7 + HRCount + 1 + YICANInFormula.Length + 1 + 1 + UBound(JCYCInFormula, 1) + 1, ExcelCol, 0, data.Item(OtherColumn) / jiage)

                    For igl1 As Integer = 0 To MMCount
                        .D(7 + HRCount + 1 + YICANInFormula.Length + 1 + 1 + UBound(JCYCInFormula, 1) + 1 + 1 + igl1, ExcelCol, 0, data.Item("Class" & (gljBCount + igl1).ToString) / jiage)
                    Next

                    .D(7 + HRCount + 1 + YICANInFormula.Length + 1 + 1 + UBound(JCYCInFormula, 1) + 1 + 1 + MMCount + 1, ExcelCol, 0, data.Item(detSum) / jiage)
                    For ije As Integer = 1 To UBound(strXJL, 1)
                        ' Part 1 entries from index 1 map to Class gljDCount + index, which skips
                        ' entry 0.
                        .D(7 + HRCount + 1 + YICANInFormula.Length + 1 + 1 + UBound(JCYCInFormula, 1) + 1 + 1 + MMCount + 1 + ije, ExcelCol, 0, data.Item("Class" & (gljDCount + ije).ToString) / jiage)
                    Next

                    .D(7 + HRCount + 1 + YICANInFormula.Length + 1 + 1 + UBound(JCYCInFormula, 1) + 1 + 1 + MMCount + 1 + UBound(strXJL, 1) + 1, ExcelCol, 0, data.Item(InYNCLF) / jiage)

                    ExcelCol = ExcelCol + 1
                Next
            End With

            ' An error shows a message and returns False. #T is dropped either way, and drop
            ' errors are ignored.
            project = True
        Catch ex As Exception
            ' Any error during the fill shows one message and makes the function return False.
            MessageBox.Show("生成报表出现错误，请检查后重新生成！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            project = False
        Finally
            Try
                DataLayer.SqlHelper.ExecuteNonQuery(_Module.Connection, CommandType.Text, "drop table #T")
            Catch ex As Exception

            End Try
        End Try
        SetJCYCLJ.Close()
        SetJCYCLJ = Nothing
        WriteWorkSheet = project
    End Function

    ''' <summary>
    ''' Returns True, so the setup step is offered. WriteWorkSheet also calls SetReportFormat itself
    ''' when no option is saved.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Shows three dialogs in turn and saves their results as part0^part1^part2, the layout
    ''' WriteWorkSheet reads.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim save As Object = LoadOption()
        Dim strSELF As String = ""
        Dim strYHJ As String
        Dim strWAI As String
        Dim oldSave As Object


        ' A saved string with fewer than three parts throws here. The error is swallowed, and
        ' parts not yet read stay empty or Nothing.
        Try
            If save IsNot Nothing Then
                strSELF = CType(save, String).Split("^")(0)
                strYHJ = CType(save, String).Split("^")(1)
                strWAI = CType(save, String).Split("^")(2)
                oldSave = strSELF & "^" & strYHJ & "^" & strWAI
            End If
        Catch ex As Exception
        End Try

        Try
            Dim newSELF As String
            Dim newYHJ As String
            Dim newWAI As String

            ' The main-material dialog (lx 8) edits part 2, the minor-material dialog (lx 16)
            ' edits part 0, and frmReportSubentrySum edits part 1.
            Dim fsetup As New frmSumGljSetup

            fsetup.lx = 8
            fsetup.Text = "选择主材"
            fsetup.txtGlj = "所有主材："
            With fsetup
                .loadSet(_Module.Connection, strWAI)
                .ShowDialog()
                newWAI = .strSetup
                .Dispose()
            End With

            Dim fsetup101 As New frmSumGljSetup

            fsetup101.lx = 16
            fsetup101.Text = "选择次要材料"
            fsetup101.txtGlj = "所有次要材料："
            With fsetup101
                .loadSet(_Module.Connection, strSELF)
                .ShowDialog()
                newSELF = .strSetup
                .Dispose()
            End With


            Dim fsetup2 As New frmReportSubentrySum
            With fsetup2
                .strSetup = strYHJ
                .intLx = 100
                .intLx001 = 100
                .sql = _Module.Connection
                .loadData()
                .ShowDialog()
                newYHJ = .strSetup
                .Dispose()
            End With
            save = newSELF & "^" & newYHJ & "^" & newWAI
        Catch ex As Exception
        End Try

        ' Saves and returns True when the new string differs from the old one or nothing was saved
        ' before. An unchanged setup returns False without saving. If a dialog throws, save still
        ' holds the loaded string.
        If save Is Nothing OrElse save.Equals(oldSave) = False Then
            SaveOption(save)
            Return True
        Else
            Return False
        End If
    End Function
End Class

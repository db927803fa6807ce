' Builds a cost-composition sheet for installation work. WriteWorkSheet reads priced and unpriced
' project items and splits each priced item's cost into configurable material groups, fee names,
' PriceManual codes and machine codes. It stages every row, with headings and totals, in the
' session temporary table #T, then writes the rows in treecode order into the cell control under
' columns it inserts and merges. The column groups come from a three-segment option string that
' SetReportFormat gathers through three dialogs and saves, so both methods must agree on segment
' order. GetBigWrite and getbb number headings; ReportFillHeadBottonOther and FillCellData are
' separate cell-filling helpers.
Imports system.Data
Imports System.Data.SqlClient
Imports ZalbeRex
Imports VbLibrary
Imports VbLibrary.DataLayer
Imports ZalbeRex.PrjModule
Imports ZalbeRex.DataAccess.PrjReport
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports ZalbeRex.Dialog.EngineePrice

''' <summary>
''' _module, LoadOption and SaveOption are inherited from the base report class. Every query here
''' runs on _module.Connection, and the temporary table #T only persists while all statements share
''' that one connection session.
''' </summary>
Public Class ReportPriceTypeAnalyse002
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

    ''' <summary>
    ''' The module passed here becomes _module, whose Connection is shared by every SQL statement in
    ''' this report.
    ''' </summary>
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get

            Return "3.20、水电站安装工程费用构成分析"

        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            '返回报表使用的模板文件相对模板路径的文件路径
            Return "概算附表_水电站安装工程费用构成分析.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns True after filling the sheet, and also True when the unpriced-fee check below stops
    ''' generation without writing anything. Returns False when no option string can be obtained or
    ''' when any step inside the Try block throws. The steps run in order: reference queries, option
    ''' parsing, building the Class column lists, creating #T, inserting heading, item, unpriced and
    ''' fixed rows, computing the total row, and copying #T to the sheet. The Finally block attempts
    ''' to drop #T whatever the outcome.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        '服务器数据准备

        ''''''''''''''''''''''''判断费用中是否有未选择取费的单价''''''''''''''''''''''''
        '如果有取费大类的单价没选择费率，不能生成报表，
        Dim strNojffx As String = " SELECT  *  from  ProjPrice   where  FeeSortID=-1 and pricesort=2"

        ' Any ProjPrice row with pricesort 2 whose FeeSortID is still -1 blocks the report; the
        ' user is told to choose a fee for it and regenerate.
        If SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strNojffx).Tables(0).Rows.Count > 0 Then

            MessageBox.Show("安装工程单价中有单价未选择取费,请选择之后重新生成！")
            ' Nothing has been written to the sheet at this point, yet the method still reports
            ' True.
            Return True
        End If
        ' The gljcode order of dtSumGljCl fixes both the order of its Class columns in #T and the
        ' order of its header captions on the sheet; the same holds for dtMachine below.
        Dim strSumSql As String = "select Gljcode,Name from dbo.PriceManual   order by gljcode"
        Dim dtSumGljCl As DataTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSumSql).Tables(0)
        ' Selects machine-table codes priced in 元 or %. Each must also appear either as a 元 detail
        ' of type 1 in PriceMachineDetail or as a 元 ration detail with gljsort 4; each selected
        ' code becomes one machine column.
        Dim strMachineSQl As String = "select gljcode,name from dbo.PriceMachine where unit in ('元','%') and gljcode in (select distinct detailcode  from dbo.PriceMachineDetail where unit='元' and type=1  union select distinct GljCode from ProjRationDetail where unit='元' and gljsort=4 ) order by gljcode"

        Dim dtMachine As DataTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strMachineSQl).Tables(0)
        ' One row per priced item (Priceid not -1) in sorts 2 and 3. These rows drive the main
        ' loop, the progress bar and the item rows of the sheet.
        Dim dtTotal As DataTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, "select treecode,sortid, Priceid ,treeid ,amount,unit from dbo.ProjTable where   Priceid<>-1 and sortid in(2,3) order by sortid,treecode").Tables(0)

        ' Rows whose treecode is exactly eight characters are written as heading rows. The NOT
        ' clause keeps out rows that dtNoPriceClProjTable lists instead.
        Dim dtProjTable As DataTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, " select treecode,sortid ,name from dbo.ProjTable where  len(treecode)=8 and  not(Priceid=-1 and Amount<>0 and Price<>0)   and sortid in(2,3) order by sortid,treecode  ").Tables(0)
        ' Items without a unit price but with a nonzero amount and price. They are listed in the
        ' second section with only their own total and no breakdown.
        Dim dtNoPriceClProjTable As DataTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, "select Name,unit,Amount, Price,total  from dbo.ProjTable where  Priceid=-1 and Amount<>0 and Price<>0 and sortid in(2,3) order by sortid,treecode ").Tables(0)

        Dim intSumGljTotalCount As Integer
        Dim intMacigeTotalCount As Integer
        ' These hold upper bounds, not counts. With 4 PriceManual rows intSumGljTotalCount is 3;
        ' an empty table gives -1, so every loop over it runs zero times and its arrays are empty.
        intSumGljTotalCount = dtSumGljCl.Rows.Count - 1
        intMacigeTotalCount = dtMachine.Rows.Count - 1

        Dim blnNoFile As Boolean = True

        ' With no stored option the user is first sent through SetReportFormat. The option is then
        ' reloaded, and if it is still Nothing the method returns False.
        Dim objOption As Object = LoadOption()
        If objOption Is Nothing Then
            SetReportFormat()
        End If

        Dim BlnShowAllSumGlj As Boolean = False

        objOption = LoadOption()
        If objOption Is Nothing Then
            Return False
        End If

        Dim arrEleItem() As String
        Dim arrOtherItem() As String

        '分解标准信息,对材料部分
        Dim strInfo As String = DirectCast(objOption, String).Split("^"c)(0)
        Dim spa() As String = Split(strInfo, "#")
        If spa.Length > 1 Then

            arrEleItem = spa(0).Split("&"c)
            BlnShowAllSumGlj = spa(1)
        Else

            arrEleItem = strInfo.Split("&"c)
        End If

        ' Segment 2 uses the same item syntax as segment 0 and feeds arrOtherItem; any text after
        ' "#" is ignored.
        Dim steachmachine As String = DirectCast(objOption, String).Split("^"c)(2)
        Dim sp As String() = Split(steachmachine, "#")
        If sp.Length > 1 Then

            arrOtherItem = sp(0).Split("&"c)
        Else

            arrOtherItem = steachmachine.Split("&"c)
        End If

        ' Segment 1 is a comma list of fee names matched against PriceAbalyseReport rows. Only
        ' entries 1 onward are matched and shown; entry 0 keeps its column at zero.
        Dim strOrbyID As String = DirectCast(objOption, String).Split("^"c)(1)
        Dim arrSumGljParam() As String = strOrbyID.Split(","c)

        Dim frmPb As New frmReportPB()

        Dim strTreeSql As String = " SELECT A.*,B.FeeSortID , [DBO].FUN_GetUnitPreNum(B.unit) unitnum, case c.sortid when 4 then 1 when 1 then 2 when 2 then 4 when 3 then 5 when 6 then 3  when 7 then 7 when 5 then 8 end as Aftersortid  FROM ProjTable A left join  ProjPrice B on  a.PriceID =B.priceID , ProjTablesort c  where   a.sortid=c.sortid and a.sortid in(1,4,6) order by Aftersortid ,A.Treecode "
        Dim dtTreeid As DataTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strTreeSql).Tables(0)
        frmPb.Show()

        '新建临时表格

        Dim strsql As String = ""
        ' Runs right after #T is created to empty it, leaving only the column structure.
        Dim strsql2 As String = "delete from  #T"
        Dim strColName As String = ""
        Dim strAddCol As String = ""
        ' Ends up as one "0" per Class column. It supplies the all-zero breakdown for headings,
        ' unpriced items and fixed rows.
        Dim strconsumIds As String = ""
        Dim strInsertItem As String = ""
        ' Stays empty unless a segment-0 item is named 其他材料. In that case it holds that item's
        ' Class column, which later receives each item's residual material cost; if several items
        ' carry the name, the last one wins.
        Dim strCHOther As String = ""

        Dim strInserSortID2 As String = ""
        Dim strInserSortID1 As String = ""
        Dim strInserSortID3 As String = ""
        Dim strInserSortID4 As String = ""
        Dim strInternationInsert As String = ""

        Dim strsuiji As String
        Dim dtsuiji As DataTable

        Dim intMachineCount As Integer = 0
        Dim intManualCount As Integer = 0
        Dim intMaterialIndex As Integer = 0
        Dim intMainConsumeCount As Integer = 0
        Dim intSubordinateConsumeCount As Integer = 0

        Dim intInserSortID1 As Integer
        Dim intInserSortID2 As Integer
        Dim intInserSortID3 As Integer
        Dim intInternationInsert As Integer
        Dim intInserSortID4 As Integer
        Dim intExportInsert As Integer

        Dim blnSuccess As Boolean

        ' Class columns are numbered consecutively by group: segment-0 items from Class0 (so
        ' intMaterialIndex stays 0), then segment-1 fee names, segment-2 items, PriceManual codes,
        ' machine codes and six summary columns. Each loop appends to three parallel lists: column
        ' definitions for creating #T, bare names for INSERT column lists, and SUM expressions for
        ' the total row.
        For Secondi As Integer = 0 To UBound(arrEleItem, 1)
            strColName &= "cast(0 as decimal(18,2)) as Class" & Secondi.ToString & ","
            strAddCol &= "Class" & Secondi.ToString & ","

            strInsertItem &= "sum(Class" & Secondi.ToString & ") as Class" & Secondi.ToString & ","
            strconsumIds &= "0,"

            '对其他材料
            If arrEleItem(Secondi).Split("|"c)(0) = "其他材料" Then
                strCHOther = "Class" & Secondi.ToString

            End If

        Next

        ' Each group's start offset is the cumulative length of the groups before it; UBound + 1
        ' equals an array's length.
        intMainConsumeCount = UBound(arrEleItem, 1) + 1

        For intGljCount As Integer = intMainConsumeCount To intMainConsumeCount + UBound(arrSumGljParam, 1)
            strColName &= "cast(0 as decimal(18,2)) as Class" & intGljCount.ToString & ","
            strAddCol &= "Class" & intGljCount.ToString & ","

            strInsertItem &= "sum(Class" & intGljCount.ToString & ") as Class" & intGljCount.ToString & ","
            strconsumIds &= "0,"

        Next
        intSubordinateConsumeCount = UBound(arrEleItem, 1) + 1 + UBound(arrSumGljParam, 1) + 1

        For intGljCount As Integer = intSubordinateConsumeCount To intSubordinateConsumeCount + UBound(arrOtherItem, 1)
            strColName &= "cast(0 as decimal(18,2)) as Class" & intGljCount.ToString & ","
            strInsertItem &= "sum(Class" & intGljCount.ToString & ") as Class" & intGljCount.ToString & ","
            strAddCol &= "Class" & intGljCount.ToString & ","
            strconsumIds &= "0,"

        Next
        intManualCount = UBound(arrEleItem, 1) + 1 + UBound(arrSumGljParam, 1) + 1 + UBound(arrOtherItem, 1) + 1

        For intGljCount As Integer = intManualCount To intManualCount + intSumGljTotalCount
            strColName &= "cast(0 as decimal(18,2)) as Class" & intGljCount.ToString & ","
            strAddCol &= "Class" & intGljCount.ToString & ","
            strInsertItem &= "sum(Class" & intGljCount.ToString & ") as Class" & intGljCount.ToString & ","
            strconsumIds &= "0,"

        Next
        intMachineCount = UBound(arrEleItem, 1) + 1 + UBound(arrSumGljParam, 1) + 1 + UBound(arrOtherItem, 1) + 1 + intSumGljTotalCount + 1

        For intGljCount As Integer = intMachineCount To intMachineCount + intMacigeTotalCount
            strColName &= "cast(0 as decimal(18,2)) as Class" & intGljCount.ToString & ","
            strAddCol &= "Class" & intGljCount.ToString & ","
            strInsertItem &= "sum(Class" & intGljCount.ToString & ") as Class" & intGljCount.ToString & ","
            strconsumIds &= "0,"

        Next

        ' The six summary columns are always added, so none of the lists is empty when its final
        ' comma is trimmed below.
        For intGljCount As Integer = intMachineCount + intMacigeTotalCount + 1 To intMachineCount + intMacigeTotalCount + 6
            strColName &= "cast(0 as decimal(18,2)) as Class" & intGljCount.ToString & ","
            strAddCol &= "Class" & intGljCount.ToString & ","
            strInsertItem &= "sum(Class" & intGljCount.ToString & ") as Class" & intGljCount.ToString & ","
            strconsumIds &= "0,"

        Next

        ' Example: with 3 segment-0 items, 2 fee names, 2 segment-2 items, 4 PriceManual rows and
        ' 5 machine rows, the groups start at Class0, Class3, Class5, Class7 and Class11. The
        ' summaries are Class16 (machine total), Class17 (PriceManual total), Class18 (segment-2
        ' total), Class19 (fee total), Class20 (material total less segment-2 total) and Class21
        ' (未计价装置性材料费).
        intInserSortID1 = intMachineCount + intMacigeTotalCount + 1
        intInserSortID2 = intMachineCount + intMacigeTotalCount + 2
        intInserSortID3 = intMachineCount + intMacigeTotalCount + 3
        intInternationInsert = intMachineCount + intMacigeTotalCount + 4
        intInserSortID4 = intMachineCount + intMacigeTotalCount + 5
        intExportInsert = intMachineCount + intMacigeTotalCount + 6
        strInserSortID1 = "Class" & intInserSortID1.ToString
        strInserSortID2 = "Class" & intInserSortID2.ToString
        strInserSortID3 = "Class" & intInserSortID3.ToString
        strInternationInsert = "Class" & intInternationInsert.ToString
        strInserSortID4 = "Class" & intInserSortID4.ToString

        strColName = strColName.Remove(strColName.Length - 1, 1)
        strAddCol = strAddCol.Remove(strAddCol.Length - 1, 1)
        strconsumIds = strconsumIds.Remove(strconsumIds.Length - 1, 1)
        strInsertItem = strInsertItem.Remove(strInsertItem.Length - 1, 1)

        Try
        ' SELECT ... INTO creates #T with one typed placeholder row, fixing the decimal(18,2) and
        ' varchar(100) types that every later insert relies on. #T must not already exist, which
        ' is why the Finally block drops it.
        strsql = "select 0 as sortid, 0 as treeid,  cast(''as varchar(100)) as treecode ,  cast(''as varchar(100)) as code ,  cast(''as varchar(100)) as unit  ,cast(''as varchar(100)) as name , " & strColName & ",cast(0 as decimal(18,2)) as Amount,cast(0 as decimal(18,2)) as Price,cast(0 as decimal(18,2)) as total ,-1 as TypeName  into #T"
        SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strsql)
        ' Removes the placeholder row so that #T starts empty.
        SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strsql2)

        ' Counts the data rows to make room for: headings, priced items and unpriced items. The
        ' three fixed section and total rows are not counted.
        Dim intRow As Integer = (dtTotal.Rows.Count) + (dtNoPriceClProjTable.Rows.Count) + dtProjTable.Rows.Count
        With cell
            ' Widens the template group by group from column 8 rightwards: PriceManual codes,
            ' segment-2 items, segment-0 items, machine codes, then segment-1 fee names less one
            ' for the unshown entry 0. Each insertion point is shifted past everything already
            ' inserted plus one column.
            .InsertCol(8, intSumGljTotalCount + 1, 0)
            .InsertCol(8 + intSumGljTotalCount + 1 + 1, arrOtherItem.Length, 0)
            .InsertCol(8 + intSumGljTotalCount + 1 + 1 + arrOtherItem.Length + 1, arrEleItem.Length, 0)

            .InsertCol(8 + intSumGljTotalCount + 1 + 1 + arrOtherItem.Length + 1 + arrEleItem.Length + 1, intMacigeTotalCount + 1, 0)
            .InsertCol(8 + intSumGljTotalCount + 1 + 1 + arrOtherItem.Length + 1 + arrEleItem.Length + 1 + intMacigeTotalCount + 1 + 1, arrSumGljParam.Length - 1, 0)


            ' Row 1 is merged across the full width. Each row-3 merge below spans one column group
            ' so that its caption covers the group; the last merge stops two columns before the
            ' end.
            .MergeCells(1, 1, .GetCols(0), 1)

            .MergeCells(7, 3, 7 + intSumGljTotalCount + 1, 3)

            .MergeCells(7 + intSumGljTotalCount + 1 + 1, 3, 7 + intSumGljTotalCount + 1 + 1 + arrOtherItem.Length, 3)

            .MergeCells(7 + intSumGljTotalCount + 1 + 1 + arrOtherItem.Length + 1, 3, 7 + intSumGljTotalCount + 1 + 1 + arrOtherItem.Length + 1 + arrEleItem.Length, 3)


            .MergeCells(7 + intSumGljTotalCount + 1 + 1 + arrOtherItem.Length + 1 + arrEleItem.Length + 1, 3, 7 + intSumGljTotalCount + 1 + 1 + arrOtherItem.Length + 1 + arrEleItem.Length + 1 + intMacigeTotalCount + 1, 3)


            .MergeCells(7 + intSumGljTotalCount + 1 + 1 + arrOtherItem.Length + 1 + arrEleItem.Length + 1 + intMacigeTotalCount + 1 + 1, 3, .GetCols(0) - 2, 3)

            '插入行
            .InsertRow(7, intRow, 0)

        End With



        ' The progress maximum counts only priced items, matching the one PBAdd call per item in
        ' the main loop.
        frmPb.setPB(dtTotal.Rows.Count, 0)

        For intProjRow As Integer = 0 To dtProjTable.Rows.Count - 1

            Dim drProjTable As DataRow = dtProjTable.Rows(intProjRow)


            Dim ssort As String
            ' Builds the heading's sort key: the last four treecode characters for sort 2, or "1"
            ' plus the last three for sort 3. For example, "00010203" in sort 2 gives "0203" and
            ' "00020105" in sort 3 gives "1105", so sort-3 keys start with 1.
            If drProjTable("sortid") = 3 Then
                ssort = "1" & CStr(drProjTable("treecode")).Substring(5, 3)
            Else
                ssort = CStr(drProjTable("treecode")).Substring(4, 4)
            End If


            ' Placeholder {2} does not occur in the template, so the name enters only through
            ' @name. Headings get sortid -100, treeid 0 and zeros in every amount and Class
            ' column, which keeps them out of the total row.
            Dim strProjInsert As String = "insert into #T (treecode,code,name,typeName,sortid,treeid ,Price,Amount,total,{9}) values('{0}','{1}',@name,{3},{4},{5},{6},{7},{8},{10})"


            ' The heading code is the Chinese numeral of the heading's 1-based position; the third
            ' heading, for example, gets 三.
            SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, String.Format(strProjInsert, "0001" & ssort, GetBigWrite(intProjRow + 1), drProjTable("Name"), -1, -100, 0, 0, 0, 0, strAddCol, strconsumIds), New SqlParameter("@name", drProjTable("Name")))

        Next

        Dim ConsumeIndex As Integer = 0
        For Each drTotal As DataRow In dtTotal.Rows
            ConsumeIndex += 1
            ' When PBAdd returns True the loop ends early, and items not yet processed are left
            ' out of #T and out of the totals.
            If frmPb.PBAdd(1) = True Then
                Exit For
            End If
            Dim ProId As Integer = Val(drTotal("PriceId") & "")
            Dim treeID As Integer = Val(drTotal("Treeid") & "")
            ' For percentage items the amount is divided by 100 for all cost arithmetic (5 becomes
            ' 0.05) and multiplied back before the row is written.
            Dim strAmount As Decimal = drTotal("Amount")

            If CStr(drTotal("unit") & "").Trim = "%" Then

                strAmount = strAmount / 100


            End If

            Dim Totalcode As String = ""

            ' The item key is the same four-character key as its heading, followed by ConsumeIndex
            ' padded to four digits. Example: treecode "0001020305" in sort 2 with ConsumeIndex 7
            ' gives "02030007", stored as "000102030007", which sorts directly after heading
            ' "00010203". Shorter treecodes use characters 0-3 (sort 2) or "1" plus characters 1-3
            ' (sort 3).
            If drTotal("sortid") = 2 Then
                If CStr(drTotal("treecode")).Length >= 8 Then
                    Totalcode = CStr(drTotal("treecode")).Substring(4, 4)
                Else
                    Totalcode = CStr(drTotal("treecode")).Substring(0, 4)
                End If

            Else
                If CStr(drTotal("treecode")).Length >= 8 Then
                    Totalcode = "1" & CStr(drTotal("treecode")).Substring(5, 3)
                Else
                    Totalcode = "1" & CStr(drTotal("treecode")).Substring(1, 3)
                End If
            End If

            ' An index of 10000 or more matches no branch below and gets no suffix.
            If ConsumeIndex < 10 Then
                Totalcode += "000" + ConsumeIndex.ToString
            End If

            If ConsumeIndex >= 10 And ConsumeIndex < 100 Then
                Totalcode += "00" + ConsumeIndex.ToString
            End If

            If ConsumeIndex >= 100 And ConsumeIndex < 1000 Then
                Totalcode += "0" + ConsumeIndex.ToString
            End If

            If ConsumeIndex >= 1000 And ConsumeIndex < 10000 Then
                Totalcode += ConsumeIndex.ToString
            End If

            ' The reference row is the first row sharing this price with a positive amount. Its
            ' TreeID is the node whose consumption is analysed, and its Amount is the divisor that
            ' scales that consumption down to one unit of amount.
            Dim dttempPrice As DataTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, String.Format("select top 1 TreeID ,Amount,unit from ProjTable where Priceid={0} and Amount >0", ProId)).Tables(0)

            Dim CaseTreeID As Integer = -1


            Dim TotalAmount As Decimal = 1
            Dim Totalunit As Decimal = 1
            Dim strUnit As String = ""
            If dttempPrice.Rows.Count >= 1 Then
                CaseTreeID = dttempPrice.Rows(0)(0)
                TotalAmount = dttempPrice.Rows(0)(1)

                ' strUnit comes from this reference row, not from the current item, and it is what
                ' the item row shows as its unit.
                strUnit = dttempPrice.Rows(0)("unit") & ""
                Totalunit = Val(strUnit)

                If Totalunit <= 0 Then
                    Totalunit = 1
                End If


            Else
                ' With no positive-amount row, any row of this price serves as reference and
                ' TotalAmount stays 1. At least the current row matches, because it was selected
                ' by this Priceid.
                CaseTreeID = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, String.Format("select top 1 TreeID  from ProjTable where Priceid={0}  ", ProId)).Tables(0).Rows(0)(0)
            End If
            Dim drSumGljRation As DataTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, String.Format("select unit,  FeeSortid ,Name,price from ProjPrice where Priceid={0}", ProId)).Tables(0)

            Dim intFeeSortID As Integer = drSumGljRation.Rows(0)("FeeSortid")
            Dim strRationunit As String = drSumGljRation.Rows(0)("unit") & ""
            ' Val reads the leading number of the price unit, defaulting to 1, and RationPrice is
            ' the price per single unit. Example: price 5000 on unit "100m3" gives 50.
            Dim strItemUnit As Decimal = Val(strRationunit)
            If strItemUnit <= 0 Then
                strItemUnit = 1
            End If

            Dim RationName As String = drSumGljRation.Rows(0)("Name")

            Dim RationPrice As Decimal = drSumGljRation.Rows(0)("Price") / strItemUnit

            ' The arrays are sized by upper bounds, so each has one slot per item, code or fee
            ' name, and every slot starts at zero.
            Dim arrmaterialValue(UBound(arrEleItem, 1)) As Decimal
            Dim arrotherManual(UBound(arrSumGljParam, 1)) As Decimal
            Dim arrSumGljValue(intSumGljTotalCount) As Decimal
            Dim ArrMachine(intMacigeTotalCount) As Decimal
            Dim arrOtherValue(UBound(arrOtherItem, 1)) As Decimal


            ' The stored procedure returns the consumption rows of the reference node; this code
            ' reads their gljcode, Price, Amount and unit.
            Dim dtconsume As DataTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, "exec PR_Report_TableSumGLj " & CaseTreeID).Tables(0)

            Dim materialTotal As Decimal = 0
            Dim materialTscm As Decimal = 0
            Dim otherTscm As Decimal = 0
            Dim manualTotal As Decimal = 0
            Dim machianeTolal As Decimal = 0
            Dim otherTotal As Decimal = 0
            Dim CSGCGF As Decimal = 0

            If dtconsume.Rows.Count > 0 Then
                '材料
                For Inti As Int16 = CShort(dtconsume.Rows.Count - 1) To 0 Step -1
                    If Trim(dtconsume.Rows(Inti)("gljcode") & "").ToUpper().StartsWith("C") Then
                        Dim strgljcost As String = Trim(dtconsume.Rows(Inti)("gljcode") & "")


                        ' CHNT codes are dropped from the table entirely, so they count toward no
                        ' total or column below.
                        If strgljcost.ToUpper.StartsWith("CHNT") Then
                            dtconsume.Rows.Remove(dtconsume.Rows(Inti))
                        Else


                            ' Rows whose code starts with C take the material table price, or its
                            ' limitPrice when that is nonzero; other codes keep the procedure's
                            ' price. A missing material row makes Rows(0) throw, which ends
                            ' generation through the outer Catch.
                            Dim dtGlj As DataTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, " select  unit,  case limitPrice when 0 then price else limitPrice  end as price from priceMaterial where gljcode=@gljcode ", New SqlParameter("@gljcode", dtconsume.Rows(Inti)("gljcode"))).Tables(0)

                            ' A material priced per kg but consumed in t has its price multiplied
                            ' by 1000, so that price and amount share units.
                            If dtGlj.Rows(0)("unit") = "kg" Or dtGlj.Rows(0)("unit") = "公斤" Then

                                If dtconsume.Rows(Inti)("unit") <> "t" Then
                                    dtconsume.Rows(Inti)("Price") = dtGlj.Rows(0)("Price")
                                Else
                                    dtconsume.Rows(Inti)("Price") = dtGlj.Rows(0)("Price") * 1000
                                End If
                            Else
                                dtconsume.Rows(Inti)("Price") = dtGlj.Rows(0)("Price")
                            End If

                            ' Each row's share for this item is amount × price × consumption ÷
                            ' reference amount. Example: item amount 20, price 3, consumption 200
                            ' and reference amount 50 give 20 × 3 × 200 ÷ 50 = 240.
                            materialTotal += strAmount * dtconsume.Rows(Inti)("Price") * dtconsume.Rows(Inti)("Amount") / TotalAmount
                        End If

                    End If

                Next
                '个指标
                For MaterialCount As Integer = 0 To UBound(arrEleItem, 1)

                    arrmaterialValue(MaterialCount) = 0
                    Dim strArr() As String = arrEleItem(MaterialCount).Split("|"c)
                    ' Only entries with exactly three "|" parts are evaluated; others keep 0.
                    ' Codes in the third part are compared with gljcode case-insensitively after
                    ' trimming, and a code listed in two items counts in both.
                    If UBound(strArr, 1) = 2 Then

                        Dim strArrEleItem() As String = strArr(2).Split(New Char() {"*"c})
                        For arrGljCount As Int16 = 0 To UBound(strArrEleItem, 1)
                            Dim dataCount As DataTable = dtconsume
                            For Int16j As Short = 0 To CShort(dtconsume.Rows.Count - 1)
                                If Trim(dataCount.Rows(Int16j)("gljcode") & "").ToUpper = strArrEleItem(arrGljCount).ToUpper Then
                                    arrmaterialValue(MaterialCount) = arrmaterialValue(MaterialCount) + strAmount * dataCount.Rows(Int16j)("Price") * dataCount.Rows(Int16j)("Amount") / TotalAmount

                                End If

                            Next

                            dataCount = Nothing
                        Next
                    End If
                Next

                ' materialTscm is the sum of all segment-0 item values; the 其他材料 column later
                ' receives what materialTotal has left over.
                For MaterialCount As Integer = 0 To UBound(arrEleItem, 1)

                    materialTscm += arrmaterialValue(MaterialCount)

                Next


                ' Applies the same matching to segment-2 items. Their sum, otherTscm, is later
                ' subtracted from materialTotal to give the material subtotal.
                For OtherCount As Integer = 0 To UBound(arrOtherItem, 1)

                    arrOtherValue(OtherCount) = 0

                    Dim strArr() As String = arrOtherItem(OtherCount).Split("|"c)
                    If UBound(strArr, 1) = 2 Then

                        Dim strArrOtherItem() As String = strArr(2).Split(New Char() {"*"c})
                        For arrGljCount As Int16 = 0 To UBound(strArrOtherItem, 1)
                            Dim dataCount As DataTable = dtconsume
                            For Int16j As Short = 0 To CShort(dtconsume.Rows.Count - 1)
                                If Trim(dataCount.Rows(Int16j)("gljcode") & "").ToUpper = strArrOtherItem(arrGljCount).ToUpper Then
                                    arrOtherValue(OtherCount) = arrOtherValue(OtherCount) + strAmount * dataCount.Rows(Int16j)("Price") * dataCount.Rows(Int16j)("Amount") / TotalAmount

                                End If

                            Next

                            dataCount = Nothing
                        Next
                    End If
                Next

                For OtherCount As Integer = 0 To UBound(arrOtherItem, 1)
                    otherTscm += arrOtherValue(OtherCount)
                Next


                ' Each PriceManual code gets the summed share of its matching consumption rows;
                ' codes absent from the consumption stay 0.
                For intSumCount As Integer = 0 To intSumGljTotalCount
                    arrSumGljValue(intSumCount) = 0
                    Dim strSumGlj As String = Trim(dtSumGljCl.Rows(intSumCount)("Gljcode") & "").ToUpper
                    Dim dataCount As DataTable = dtconsume
                    For Int16J As Short = 0 To CShort(dtconsume.Rows.Count - 1)
                        If Trim(dataCount.Rows(Int16J)("gljcode") & "").ToUpper = strSumGlj Then
                            arrSumGljValue(intSumCount) = arrSumGljValue(intSumCount) + strAmount * dataCount.Rows(Int16J)("Price") * dataCount.Rows(Int16J)("Amount") / TotalAmount

                        End If

                    Next
                    dataCount = Nothing
                Next

                For intSumCount As Integer = 0 To intSumGljTotalCount
                    manualTotal += arrSumGljValue(intSumCount)
                Next

                '机械部分
                For intMacigeCount As Integer = 0 To intMacigeTotalCount
                    ArrMachine(intMacigeCount) = 0
                    Dim strArrGlj As String = Trim(dtMachine.Rows(intMacigeCount)("Gljcode") & "").ToUpper
                    Dim dataCount As DataTable = dtconsume
                    For Int16J As Short = 0 To CShort(dtconsume.Rows.Count - 1)
                        If Trim(dataCount.Rows(Int16J)("gljcode") & "").ToUpper = strArrGlj Then
                            ArrMachine(intMacigeCount) = ArrMachine(intMacigeCount) + strAmount * dataCount.Rows(Int16J)("Price") * dataCount.Rows(Int16J)("Amount") / TotalAmount

                        End If

                    Next
                    dataCount = Nothing
                Next

                '机械汇总
                For intMacigeCount As Integer = 0 To intMacigeTotalCount
                    machianeTolal += ArrMachine(intMacigeCount)
                Next

            End If
            ' PriceAbalyseReport fills FeeSortAbalyse with the fee breakdown of this price under
            ' its FeeSortID. FeeAbalyse and FeeID are passed in but not read afterwards here.
            Dim FeeID As New Hashtable()
            Dim tblObject As New PriceAbalyseReport()
            tblObject.TheModule = _module
            Dim FeeSortAbalyse As DataTable
            Dim FeeAbalyse As DataTable
            tblObject.FeeSortID = intFeeSortID
            tblObject.GenPriceReportTable(ProId, FeeSortAbalyse, FeeAbalyse, FeeID)

            '计算其他材料
            If FeeSortAbalyse.Rows.Count > 0 Then

                ' Starts at 1, so entry 0 of segment 1 stays 0. Each fee total is scaled like the
                ' unit price, amount × total ÷ unit count; if several rows share a name, the last
                ' one counts.
                For ICount As Integer = 1 To UBound(arrSumGljParam, 1)

                    arrotherManual(ICount) = 0
                    Dim str As String = arrSumGljParam(ICount)
                    For iCounti As Integer = 0 To FeeSortAbalyse.Rows.Count - 1

                        If str = FeeSortAbalyse.Rows(iCounti)("name") Then


                            arrotherManual(ICount) = strAmount * FeeSortAbalyse.Rows(iCounti)("total") / strItemUnit

                        End If

                    Next
                Next

                For iCounti As Integer = 0 To FeeSortAbalyse.Rows.Count - 1

                    ' The 未计价装置性材料费 fee row feeds the right-most sheet column and is scaled the
                    ' same way.
                    If "未计价装置性材料费" = FeeSortAbalyse.Rows(iCounti)("name") Then


                        CSGCGF = strAmount * FeeSortAbalyse.Rows(iCounti)("total") / strItemUnit

                    End If

                Next

                For ICount As Integer = 0 To UBound(arrSumGljParam, 1)

                    otherTotal += arrotherManual(ICount)
                Next


            End If

            ' Values are appended in exactly the Class column order built above, so a change to
            ' the order of any group must be made in both places.
            Dim strInsert As String = ""
            For ICount As Integer = 0 To UBound(arrEleItem, 1)

                strInsert &= arrmaterialValue(ICount) & ","

            Next

            For ICount As Integer = 0 To UBound(arrSumGljParam, 1)
                strInsert &= arrotherManual(ICount) & ","
            Next
            For ICount As Integer = 0 To UBound(arrOtherItem, 1)

                strInsert &= arrOtherValue(ICount) & ","

            Next

            For ICount As Integer = 0 To intSumGljTotalCount

                strInsert &= arrSumGljValue(ICount) & ","

            Next
            For ICount As Integer = 0 To intMacigeTotalCount

                strInsert &= ArrMachine(ICount) & ","

            Next


            strInsert &= machianeTolal & ","

            strInsert &= manualTotal & ","

            strInsert &= otherTscm & ","

            strInsert &= otherTotal & ","
            ' The material subtotal excludes segment-2 items. When the 其他材料 item matches no codes,
            ' the residual update below makes the segment-0 columns add up to this value.
            strInsert &= materialTotal - otherTscm & ","

            strInsert &= CSGCGF


            Dim price As Decimal

            ' The item total uses the reduced percentage amount: a 5 % item with a per-unit price
            ' of 200 totals 10.
            price = strAmount * RationPrice

            ' Restores the amount as entered, so the sheet shows 5 rather than 0.05.
            If CStr(drTotal("unit") & "").Trim = "%" Then

                strAmount = strAmount * 100


            End If
            ' Item rows use sortid 0 and treeid = ConsumeIndex. The positive treeid is what puts
            ' them in the total row and lets the update below find this row.
            Dim strInsertbeg As String = "Insert into #T (sortid,treecode,code,unit,Name,Amount,Price,total,TypeName,{0},treeid)values(0,'{1}','{2}',@unit,@name,{5},{6},{7},{8},{9},{10})"

            strInsertbeg = String.Format(strInsertbeg, strAddCol, "0001" & Totalcode, ConsumeIndex.ToString, strUnit, RationName, strAmount, RationPrice, price, -1, strInsert, ConsumeIndex)


            ' Unit and name go in as parameters; the numeric values are formatted directly into
            ' the statement text.
            SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strInsertbeg, New SqlParameter("@unit", strUnit), New SqlParameter("@name", RationName))


            ' Overwrites the 其他材料 column with the material cost not claimed by segment-0 or
            ' segment-2 items. Example: materialTotal 1000, otherTscm 600 and materialTscm 300
            ' give 100.
            If strCHOther <> "" Then
                Dim strInternationUpdata As String = String.Format("UPDATE #T SET {0} ={1}  where treeid={2}", strCHOther, materialTotal - otherTscm - materialTscm, ConsumeIndex)
                SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strInternationUpdata)
            End If

        Next

        ' Unpriced items keep only their amount, price and total, and all of their Class columns
        ' are zero.
        For intNoPrice As Integer = 0 To dtNoPriceClProjTable.Rows.Count - 1

            Dim strname As String = dtNoPriceClProjTable.Rows(intNoPrice)("Name")
            Dim strNoPriceUnit As String = dtNoPriceClProjTable.Rows(intNoPrice)("UNit")
            Dim intAmount As Decimal = dtNoPriceClProjTable.Rows(intNoPrice)("Amount")
            Dim intPrice As Decimal = dtNoPriceClProjTable.Rows(intNoPrice)("Price")
            Dim intTotal As Decimal = dtNoPriceClProjTable.Rows(intNoPrice)("Price") * dtNoPriceClProjTable.Rows(intNoPrice)("Amount")

            ' For percentage unpriced items only the total is divided by 100, and the unit text
            ' must be exactly "%" because it is not trimmed.
            If strNoPriceUnit = "%" Then

                intTotal = intTotal / 100


            End If

            Dim Str3Code As String = ""

            ' The key is "9999" plus the index padded to four digits, placed under the "0003"
            ' section: index 12 gives "000399990012".
            If (intNoPrice < 10) Then
                Str3Code = "9999000" + intNoPrice.ToString
            End If

            If intNoPrice >= 10 And intNoPrice < 100 Then

                Str3Code = "999900" + intNoPrice.ToString
            End If
            If intNoPrice >= 100 And intNoPrice < 1000 Then

                Str3Code = "99990" + intNoPrice.ToString
            End If
            If intNoPrice >= 1000 And intNoPrice < 10000 Then

                Str3Code = "9999" + intNoPrice.ToString
            End If

            Dim strInsertItem3 As String = "Insert into #T (sortid,treecode,code,unit,Name,Amount,Price,total,TypeName,{0},treeid)values(-200,'{1}','{2}',@unit,@name,{5},{6},{7},{8},{9},{10})"

            ' Code and treeid continue the numbering after the last priced index. Sortid -200
            ' keeps these rows out of the total row even though their treeid is positive.
            strInsertItem3 = String.Format(strInsertItem3, strAddCol, "0003" + Str3Code, (ConsumeIndex + intNoPrice + 1).ToString, strNoPriceUnit, strname, intAmount, intPrice, intTotal, -1, strconsumIds, ConsumeIndex + intNoPrice + 1)


            SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strInsertItem3, New SqlParameter("@unit", strNoPriceUnit), New SqlParameter("@name", strname))
        Next


        ' The fixed rows use sortid -300. Ordering by treecode places 0001 (Ⅰ, the unit-price
        ' part) before its headings and items, then 0002 (the investment total, treeid -1000),
        ' then 0003 (Ⅱ, the indicator part) followed by the unpriced items.
        Dim strsql0 As String = "Insert into #T (sortid,treecode,code,unit,Name,Amount,Price,total,TypeName,{0},treeid)values(-300,'{1}','{2}','{3}','{4}',{5},{6},{7},{8},{9},{10})"

        strsql0 = String.Format(strsql0, strAddCol, "0001", "Ⅰ", "", "以单价计算部分", 0, 0, 0, -1, strconsumIds, 0)


        SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strsql0)

        Dim strsql3 As String = "Insert into #T (sortid,treecode,code,unit,Name,Amount,Price,total,TypeName,{0},treeid)values(-300,'{1}','{2}','{3}','{4}',{5},{6},{7},{8},{9},{10})"

        strsql3 = String.Format(strsql3, strAddCol, "0003", "Ⅱ", "", "以指标计算部分", 0, 0, 0, -1, strconsumIds, 0)


        SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strsql3)

        Dim strsql4 As String = "Insert into #T (sortid,treecode,code,unit,Name,Amount,Price,total,TypeName,{0},treeid)values(-300,'{1}','{2}','{3}','{4}',{5},{6},{7},{8},{9},{10})"

        strsql4 = String.Format(strsql4, strAddCol, "0002", "", "", "单价部分投资合计", 0, 0, 0, -1, strconsumIds, -1000)


        SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strsql4)

        ' Sums every Class column and total over priced item rows only. Headings and fixed rows
        ' have treeid 0 or -1000, and unpriced items are excluded by sortid -200.
        strsuiji = "SELECT " & strInsertItem & ",sum (total ) as total from #T where treeid>0 and sortid<>-200 "

        dtsuiji = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strsuiji).Tables(0)
        '更新汇总行
        Dim strupdateInser As String = ""
        For intCol As Integer = 0 To dtsuiji.Columns.Count - 1

            Dim objSum As Object = dtsuiji.Rows(0)(intCol)
            ' SUM over no rows yields NULL, which is written as 0.
            If IsDBNull(objSum) Then objSum = 0
            strupdateInser &= dtsuiji.Columns(intCol).ColumnName & "= " & CStr(objSum) & ","


        Next
        strupdateInser = strupdateInser.Remove(strupdateInser.Length - 1, 1)

        ' Copies each sum into the same-named column of the total row, found by treeid -1000; this
        ' works because the SELECT aliases are the #T column names.
        Dim strupdateSum As String = String.Format("Update #T set {0} where treeid=-1000", strupdateInser)

        SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strupdateSum)


        '读取数据库对数据表的数据进行排序
        Dim dtReport As DataTable

        ' Ordering by treecode gives the final layout: section Ⅰ, each heading followed by its
        ' items, the total row, section Ⅱ and the unpriced items.
        dtReport = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, "select * from #T order by treecode").Tables(0)

            With cell
                Dim intUpRow As Int16
                Dim intDownRow As Int16
                .PrintGetBottomTitle(intUpRow, intDownRow)
                Dim intSheet As Int16 = beginSheetIndex
                Dim intOneRowCount As Integer
                Dim intCountOnePage As Integer
                Dim intOnePageMaxRow As Integer
                Dim intMaxRow As Integer
                Dim arrSubtotalColum() As String
                Dim arrNumDigital() As Integer
                Dim intPageCount As Integer
                ' Supplies intMaxRow, the first data row, along with the page sizes used for the
                ' header and footer ranges.
                ReportCommon.ReportGetTableProperty(cell, intSheet, intOneRowCount, intCountOnePage, intOnePageMaxRow, intMaxRow, arrSubtotalColum, arrNumDigital, True)

                'Fill MainCell Data
                ReportCommon.ReportFillHeadBotton(_module, cell, intSheet, Nothing, intPageCount * intOneRowCount + 1, intPageCount * intOneRowCount + intMaxRow, intPageCount * intOneRowCount + intMaxRow + intCountOnePage, (intPageCount + 1) * intOneRowCount)

                ' Row 4 captions run left to right: PriceManual names, 小计, segment-2 names, 小计,
                ' segment-0 names, 小计, machine names, 小计, segment-1 fee names from entry 1, and
                ' 小计. The sheet order therefore differs from the Class order in #T.
                For lngindex As Integer = 0 To intSumGljTotalCount
                    .SetCellString(7 + lngindex, 4, 0, dtSumGljCl.Rows(lngindex)("Name"))
                Next
                .SetCellString(7 + intSumGljTotalCount + 1, 4, 0, "小计")

                For lngindex As Integer = 0 To arrOtherItem.Length - 1
                    Dim strArr() As String = arrOtherItem(lngindex).Split("|"c)

                    .SetCellString(7 + intSumGljTotalCount + 1 + 1 + lngindex, 4, 0, strArr(0))
                Next
                .SetCellString(7 + intSumGljTotalCount + 1 + arrOtherItem.Length + 1, 4, 0, "小计")

                For lngindex As Integer = 0 To UBound(arrEleItem, 1)
                    Dim strArr() As String = arrEleItem(lngindex).Split("|"c)
                    .SetCellString(7 + intSumGljTotalCount + 1 + arrOtherItem.Length + 1 + 1 + lngindex, 4, 0, strArr(0))
                Next
                .SetCellString(7 + intSumGljTotalCount + 1 + arrOtherItem.Length + 1 + 1 + UBound(arrEleItem, 1) + 1, 4, 0, "小计")
                For lngindex As Integer = 0 To intMacigeTotalCount
                    .SetCellString(7 + intSumGljTotalCount + 1 + arrOtherItem.Length + 1 + 1 + UBound(arrEleItem, 1) + 1 + 1 + lngindex, 4, 0, dtMachine.Rows(lngindex)("Name"))
                Next
                '插入小计
                .SetCellString(7 + intSumGljTotalCount + 1 + arrOtherItem.Length + 1 + 1 + UBound(arrEleItem, 1) + 1 + 1 + intMacigeTotalCount + 1, 4, 0, "小计")
                For lngindex As Integer = 1 To UBound(arrSumGljParam, 1)
                    .SetCellString(7 + intSumGljTotalCount + 1 + arrOtherItem.Length + 1 + 1 + UBound(arrEleItem, 1) + 1 + 1 + intMacigeTotalCount + 1 + lngindex, 4, 0, arrSumGljParam(lngindex))
                Next
                '其它部分
                .SetCellString(7 + intSumGljTotalCount + 1 + arrOtherItem.Length + 1 + 1 + UBound(arrEleItem, 1) + 1 + 1 + intMacigeTotalCount + 1 + UBound(arrSumGljParam, 1) + 1, 4, 0, "小计")

                ' A fixed divisor: the total and every breakdown value are divided by 10000 before
                ' writing, while amount and price are written as stored.
                Dim lngCurRow As Integer = intMaxRow
                Dim lngMaxCells As Integer = 10000
                Dim countIndex As Integer = 0

                For Each drv As DataRow In dtReport.Rows
                    ' Priced and unpriced items get a running number in display order; headings
                    ' and fixed rows show their stored code instead.
                    If drv("sortid") = 0 Or drv("sortid") = -200 Then
                        countIndex = countIndex + 1
                        .SetCellString(1, lngCurRow, 0, countIndex.ToString & "")
                    Else
                        .SetCellString(1, lngCurRow, 0, drv("code") & "")
                    End If

                    .SetCellString(2, lngCurRow, 0, drv("name") & "")
                    .SetCellString(3, lngCurRow, 0, drv("unit") & "")
                    .SetCellDouble(4, lngCurRow, 0, drv("amount"))
                    .SetCellDouble(5, lngCurRow, 0, drv("Price"))
                    .SetCellDouble(6, lngCurRow, 0, drv("total") / lngMaxCells)

                    For lngindex As Integer = 0 To intSumGljTotalCount
                        ' Each sheet column reads its #T column by offset: PriceManual values from
                        ' intManualCount, segment-2 from intSubordinateConsumeCount, segment-0
                        ' from intMaterialIndex, machines from intMachineCount and fee names from
                        ' intMainConsumeCount. Each group's 小计 column reads the matching summary
                        ' column.
                        .D(7 + lngindex, lngCurRow, 0, drv("Class" & (intManualCount + lngindex).ToString) / lngMaxCells)
                    Next
                    .D(7 + intSumGljTotalCount + 1, lngCurRow, 0, drv("Class" & intInserSortID2.ToString) / lngMaxCells)
                    For lngindex As Integer = 0 To arrOtherItem.Length - 1
                        .D(7 + intSumGljTotalCount + 1 + 1 + lngindex, lngCurRow, 0, drv("Class" & (intSubordinateConsumeCount + lngindex).ToString) / lngMaxCells)
                    Next
                    .D(7 + intSumGljTotalCount + 1 + arrOtherItem.Length + 1, lngCurRow, 0, drv("Class" & intInserSortID3.ToString) / lngMaxCells)
                    For lngindex As Integer = 0 To UBound(arrEleItem, 1)
                        .D(7 + intSumGljTotalCount + 1 + arrOtherItem.Length + 1 + 1 + lngindex, lngCurRow, 0, drv("Class" & (intMaterialIndex + lngindex).ToString) / lngMaxCells)
                    Next
                    .D(7 + intSumGljTotalCount + 1 + arrOtherItem.Length + 1 + 1 + UBound(arrEleItem, 1) + 1, lngCurRow, 0, drv("Class" & intInserSortID4.ToString) / lngMaxCells)

                    For lngindex As Integer = 0 To intMacigeTotalCount
                        .D(7 + intSumGljTotalCount + 1 + arrOtherItem.Length + 1 + 1 + UBound(arrEleItem, 1) + 1 + 1 + lngindex, lngCurRow, 0, drv("Class" & (intMachineCount + lngindex).ToString) / lngMaxCells)
                    Next
                    .D(7 + intSumGljTotalCount + 1 + arrOtherItem.Length + 1 + 1 + UBound(arrEleItem, 1) + 1 + 1 + intMacigeTotalCount + 1, lngCurRow, 0, drv("Class" & intInserSortID1.ToString) / lngMaxCells)


                    '小计
                    For lngindex As Integer = 1 To UBound(arrSumGljParam, 1)
                        .D(7 + intSumGljTotalCount + 1 + arrOtherItem.Length + 1 + 1 + UBound(arrEleItem, 1) + 1 + 1 + intMacigeTotalCount + 1 + lngindex, lngCurRow, 0, drv("Class" & (intMainConsumeCount + lngindex).ToString) / lngMaxCells)
                    Next
                    .D(7 + intSumGljTotalCount + 1 + arrOtherItem.Length + 1 + 1 + UBound(arrEleItem, 1) + 1 + 1 + intMacigeTotalCount + 1 + UBound(arrSumGljParam, 1) + 1, lngCurRow, 0, drv("Class" & intInternationInsert.ToString) / lngMaxCells)
                    '2008-1-23 未计价装置性材料费
                    .D(.GetCols(0) - 1, lngCurRow, 0, drv("Class" & intExportInsert.ToString) / lngMaxCells)


                    lngCurRow += 1
                Next

            End With
            blnSuccess = True
        Catch ex As Exception
            ' Any failure inside the Try block shows one generic message and yields False. Sheet
            ' content written before the failure stays in place.
            MessageBox.Show("生成报表出现错误，请检查后重新生成！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            blnSuccess = False
        Finally
            Try
                ' Dropping #T lets the next run create it again with SELECT ... INTO. A failed
                ' drop, for example when #T was never created, is ignored.
                SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, "drop table #T")

            Catch ex As Exception

            End Try
        End Try


        ' Reached on both the success and the failure path, so the progress form closes either
        ' way.
        frmPb.Close()
        frmPb = Nothing

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Returns True; the format step it stands for is SetReportFormat, which WriteWorkSheet also
    ''' calls itself when no option is stored.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows three dialogs to rebuild the option string and returns True only when SaveOption was
    ''' called. The current segments seed the dialogs: segment 2 for main materials, segment 0 for
    ''' secondary materials and segment 1 for the summary selection. Results go back into the same
    ''' positions, which WriteWorkSheet reads as arrOtherItem, arrEleItem and arrSumGljParam.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim objOption As Object = LoadOption()

        Dim otherGLJ2 As String
        Dim strSortSetup As String
        Dim strMainSetup As String
        Dim oldOption As Object
        Dim otherGLJ1 As String = ""
        Dim GLJ1 As String
        Dim GLJ2 As String
        Dim blnSave As Boolean
        Try
            ' With no stored option the dialogs start from Nothing and oldOption stays Nothing. A
            ' stored option with fewer than three segments throws inside this Try; the error is
            ' ignored and the later segments stay Nothing.
            If objOption Is Nothing Then
            Else

                otherGLJ1 = DirectCast(objOption, String).Split("^"c)(0)

                GLJ1 = DirectCast(objOption, String).Split("^"c)(1)

                GLJ2 = DirectCast(objOption, String).Split("^"c)(2)
                ' oldOption is rebuilt from the first three segments only, so any text after a
                ' third "^" counts as a difference and forces a save.
                oldOption = otherGLJ1 & "^" & GLJ1 & "^" & GLJ2
            End If
        Catch ex As Exception

        End Try

        Try

            '生成材料汇总表
            Dim frm1 As New frmSumGljSetup()
            ' The main-material dialog (lx 8) starts from segment 2, and its strSetup becomes the
            ' new segment 2.
            frm1.lx = 8
            frm1.Text = "选择主材"
            frm1.txtGlj = "所有主材："
            With frm1
                .loadSet(Me._module.Connection, GLJ2)
                .ShowDialog()
                strMainSetup = .strSetup
                .Dispose()

            End With

            ' The secondary-material dialog (lx 16) starts from segment 0, and its strSetup
            ' becomes the new segment 0.
            Dim frm As New frmSumGljSetup()
            frm.lx = 16
            frm.Text = "选择次要材料"
            frm.txtGlj = "所有次要材料："
            With frm
                .loadSet(Me._module.Connection, otherGLJ1)
                .ShowDialog()
                otherGLJ2 = .strSetup
                .Dispose()
            End With


            '选择材料汇总表
            Dim frmSumtsd As New frmReportSubentrySum
            With frmSumtsd
                .strSetup = GLJ1
                .intLx = 100
                .intLx001 = 100
                .sql = Me._module.Connection
                .loadData()
                .ShowDialog()
                strSortSetup = .strSetup
                .Dispose()
            End With

            ' Reassembled in fixed segment order. If any dialog throws first, objOption keeps the
            ' value loaded at the start.
            objOption = otherGLJ2 & "^" & strSortSetup & "^" & strMainSetup

        Catch ex As Exception

        End Try

        ' Saves when the result differs from the stored option. It also saves when the result is
        ' Nothing, which happens only when no option existed and a dialog threw before the new
        ' string was built.
        If objOption Is Nothing OrElse objOption.Equals(oldOption) = False Then
            SaveOption(objOption)
            blnSave = True
        End If


        Return blnSave
    End Function

    ''' <summary>
    ''' Replaces one {field} placeholder per cell in the header rows RowHeadBegin-RowHeadEnd and
    ''' footer rows RowBottonBegin-RowBottonEnd of one sheet, using price and dtRow values. For
    ''' {DECODEANDNUM} it also queries the database. A cell is rewritten only when its text changed,
    ''' and any exception ends the scan silently, leaving later cells untouched.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal conn As SqlConnection, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer, ByVal price As Decimal) As Object

        Try
            With cell
                For Row As Integer = RowHeadBegin To RowBottonEnd
                    ' Assigning the loop variable jumps from just past the header end straight to
                    ' the footer start, so the footer must start after the header ends.
                    If Row = RowHeadEnd + 1 Then Row = RowBottonBegin
                    For Col As Integer = 1 To .GetCols(curSheet) - 1
                        '(1)表内列计算
                        Dim strCellText As String = .GetCellString(Col, Row, curSheet) & ""
                        Dim strCellText_Old As String = strCellText
                        ' Only the first brace pair counts, and the first { must come before the
                        ' first }. The token includes both braces: "Unit {deunit}" yields
                        ' "{deunit}".
                        If InStr(strCellText, "{") > 0 And InStr(strCellText, "}") > 0 And InStr(strCellText, "{") < InStr(strCellText, "}") Then

                            Dim strFiled As String = strCellText.Substring(InStr(strCellText, "{") - 1, (InStr(strCellText, "}") - InStr(strCellText, "{")) + 1)
                            ' Both sides are upper-cased, so placeholder case in the template does
                            ' not matter; the {DECODE} and {DECODEANDNUM} tests compare with
                            ' upper-case literals to the same effect.
                            If strFiled.ToUpper = "{PRICE}".ToUpper Then

                                strCellText = Replace(strCellText, strFiled, price.ToString)

                            ElseIf strFiled.ToUpper = "{PRICE/unitnum}".ToUpper Then

                                ' Example: price 1234.5 with rationunit "100m3" gives 12.345. A
                                ' rationunit with no leading number leaves the price unchanged.
                                Dim intunitnum As Decimal = Val(dtRow("rationunit"))

                                If intunitnum > 0 Then
                                    intunitnum = Format(price / intunitnum, "0.000")
                                Else
                                    intunitnum = price
                                End If

                                strCellText = Replace(strCellText, strFiled, intunitnum.ToString)

                            ElseIf strFiled.ToUpper = "{debaseunit}".ToUpper Then
                                ' Strips the numeric count from the unit text: deunit "100m3" with
                                ' rationunit "100" becomes "m3". Every occurrence of that number
                                ' is removed.
                                Dim inDeUnitnum As Decimal = Val(dtRow("rationunit"))
                                Dim strDeunitText As String = dtRow("deunit")

                                If inDeUnitnum > 0 Then
                                    strDeunitText = Replace(strDeunitText, inDeUnitnum.ToString, "")
                                End If

                                strCellText = Replace(strCellText, strFiled, strDeunitText)
                            ElseIf strFiled.ToUpper = "{deunit}".ToUpper Then
                                strCellText = Replace(strCellText, strFiled, dtRow(strFiled.Substring(1, strFiled.Length - 2)))

                            ElseIf strFiled.ToUpper = "{DECODE}" Then

                                ' Codes longer than two characters lose up to two leading
                                ' non-digit characters: "GY0123" becomes "0123". Codes of two
                                ' characters or fewer are kept as they are.
                                Dim strName As String = Trim(dtRow("rationcode"))

                                Dim strTempPriceCode As String
                                If strName.Length > 2 Then
                                    If Left(strName, 1) <> "0" And Left(strName, 1) <> "1" And Left(strName, 1) <> "2" And Left(strName, 1) <> "3" And Left(strName, 1) <> "4" And Left(strName, 1) <> "5" And Left(strName, 1) <> "6" And Left(strName, 1) <> "7" And Left(strName, 1) <> "8" And Left(strName, 1) <> "9" Then
                                        strName = Right(strName, strName.Length - 1)
                                        If Left(strName, 1) <> "0" And Left(strName, 1) <> "1" And Left(strName, 1) <> "2" And Left(strName, 1) <> "3" And Left(strName, 1) <> "4" And Left(strName, 1) <> "5" And Left(strName, 1) <> "6" And Left(strName, 1) <> "7" And Left(strName, 1) <> "8" And Left(strName, 1) <> "9" Then
                                            strName = Right(strName, strName.Length - 1)
                                        End If

                                    End If

                                End If
                                ' strTempPriceCode starts as Nothing, so appending gives ",code";
                                ' the leading comma is then cut off, leaving the bare code.
                                strTempPriceCode &= "," & strName
                                If strTempPriceCode.Length > 0 Then
                                    strTempPriceCode = Right(strTempPriceCode, strTempPriceCode.Length - 1)
                                End If
                                strCellText = Replace(strCellText, strFiled, strTempPriceCode)

                            ElseIf strFiled.ToUpper = "{DECODEANDNUM}" Then

                                ' Lists every ration linked to this row's priceId together with
                                ' its amount.
                                Dim strSQl As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=@priceId"

                                Dim dtPriceGLj As DataTable = SqlHelper.ExecuteDataset(conn, CommandType.Text, strSQl, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)

                                Dim strTempPriceCode As String = ""
                                For Each dr As DataRow In dtPriceGLj.Rows
                                    Dim name As String = Trim(dr(0))
                                    If name.Length > 2 Then
                                        If Left(name, 1) <> "0" And Left(name, 1) <> "1" And Left(name, 1) <> "2" And Left(name, 1) <> "3" And Left(name, 1) <> "4" And Left(name, 1) <> "5" And Left(name, 1) <> "6" And Left(name, 1) <> "7" And Left(name, 1) <> "8" And Left(name, 1) <> "9" Then
                                            name = Right(name, name.Length - 1)
                                            If Left(name, 1) <> "0" And Left(name, 1) <> "1" And Left(name, 1) <> "2" And Left(name, 1) <> "3" And Left(name, 1) <> "4" And Left(name, 1) <> "5" And Left(name, 1) <> "6" And Left(name, 1) <> "7" And Left(name, 1) <> "8" And Left(name, 1) <> "9" Then
                                                name = Right(name, name.Length - 1)
                                            End If

                                        End If

                                    End If

                                    ' Each entry is the stripped code and the amount as read by
                                    ' Val, and entries are joined with commas: rows ("A1234", 2)
                                    ' and ("B0567", 0.5) give "1234*2,0567*0.5".
                                    strTempPriceCode &= "," & name & "*" & Val(Trim(dr(1) & ""))
                                Next
                                If strTempPriceCode.Length > 0 Then
                                    strTempPriceCode = Right(strTempPriceCode, strTempPriceCode.Length - 1)
                                End If
                                strCellText = Replace(strCellText, strFiled, strTempPriceCode)

                            End If
                        End If
                        If strCellText_Old <> strCellText Then .SetCellString(Col, Row, curSheet, strCellText)

                    Next
                Next
            End With

        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Writes one data row across columns 1 to ColCount. strFiled(Col) holds a braced field name
    ''' such as "{name}", whose braces are removed before reading DtRow. Memo fields, entries of two
    ''' characters or fewer and DBNull values are skipped. Numeric values with a digit count set are
    ''' written as numbers only when positive, rounded to that many decimals; other values are
    ''' written as text. Exceptions end the row silently.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        Try
            With cell
                Dim strName As String
                For Col As Integer = 1 To ColCount
                    If strFiled(Col).Length > 2 Then
                        strName = strFiled(Col).Substring(1, strFiled(Col).Length - 2)
                        If strName = "memo" Then Continue For

                        If DtRow(strName) Is DBNull.Value = False Then

                            If IsNumeric(DtRow(strName)) And intNumDigital(Col) > 0 Then
                                If DtRow(strName) > 0 Then
                                    Dim strDeDxmemo As String
                                    Dim dcValue As Decimal
                                    dcValue = DtRow(strName)
                                    strDeDxmemo = New String("0"c, intNumDigital(Col))

                                    '数字
                                    dcValue = Format(dcValue, "#." & strDeDxmemo)
                                    .SetCellDouble(Col, curRow, curSheet, dcValue)

                                End If
                            Else
                                Dim StrValue As String = DtRow(strName)
                                .SetCellString(Col, curRow, curSheet, StrValue)
                            End If

                        End If

                    End If
                Next

            End With
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Turns a heading position into Chinese numerals. Values up to 10 map directly. Above 10 only
    ''' the first and last digits are read, giving tens and units: 23 gives 二十三, 20 gives 二十 and 15
    ''' gives 一十五.
    ''' </summary>
    Public Function GetBigWrite(ByVal InputINt As Integer) As String

        ' Zero or negative input reaches getbb too and comes back as Nothing.
        If InputINt <= 10 Then

            GetBigWrite = getbb(InputINt)
        ElseIf InputINt > 10 Then

            Dim Strstring1 As Integer
            Dim Strstring2 As Integer
            Strstring1 = CInt(InputINt.ToString.Substring(0, 1))


            Strstring2 = CInt(InputINt.ToString.Substring(InputINt.ToString.Length - 1, 1))
            If Strstring2 = 0 Then
                GetBigWrite = getbb(Strstring1) + "十"

            Else
                GetBigWrite = getbb(Strstring1) + "十" + getbb(Strstring2)

            End If
        End If
    End Function
    ''' <summary>
    ''' Maps 1 to 10 to a single Chinese numeral; any other value matches no branch, and the result
    ''' is Nothing.
    ''' </summary>
    Private Function getbb(ByVal InputINt As Integer) As String

        If InputINt = 1 Then
            getbb = "一"
        ElseIf InputINt = 2 Then
            getbb = "二"
        ElseIf InputINt = 3 Then
            getbb = "三"

        ElseIf InputINt = 4 Then
            getbb = "四"
        ElseIf InputINt = 5 Then
            getbb = "五"
        ElseIf InputINt = 6 Then
            getbb = "六"
        ElseIf InputINt = 7 Then
            getbb = "七"
        ElseIf InputINt = 8 Then
            getbb = "八"

        ElseIf InputINt = 9 Then
            getbb = "九"
        ElseIf InputINt = 10 Then
            getbb = "十"

        End If

    End Function

End Class

' Builds a multi-page unit price analysis sheet in a cell-grid template. WriteWorkSheet loads the
' saved report options, prompting through SetReportFormat when none exist, queries the priced
' items and lets the user pick which to print. For each chosen item it copies a template page
' block, fills the block's header and footer placeholders, then writes one grid row per detail
' line. ReportFillHeadBottonOther expands brace placeholders in header and footer cells, and
' FillCellData writes a detail row field by field and returns which columns hold unit and amount.
' The dtMemo field caches memo lookups for one WriteWorkSheet run, and the database connection
' stays locked for the whole run.
Imports AxCELL50Lib
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports VbLibrary.DataLayer
Imports option_report
Imports System.Windows.Forms
''' <summary>
''' Report class whose three read-only properties supply the display name, group name and template
''' file name for this report.
''' </summary>
Public Class ReportProjPrice_Fundation_11
    Inherits ReportBase

    ''' <summary>
    ''' Memo lookup table, loaded lazily by FillCellData on first use and reset to Nothing at the
    ''' start of each WriteWorkSheet, so each run queries fresh data.
    ''' </summary>
    Private dtMemo As DataTable
    ''' <summary>
    ''' ReportWorkSheet classes
    ''' </summary>
    ''' <param name="theModule">ZalbeRex.PrjModule</param>
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    ''' <summary>
    ''' 设置报表名称
    ''' </summary>
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.11、建筑工程单价分析表(格式2)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_建筑工程单价分析表_2.cll"
        End Get
    End Property
    ''' <summary>
    ''' 填写Sheet内容
    ''' </summary>
    ''' <param name="cell">模板底板</param>
    ''' <param name="beginSheetIndex">开始sheet序号</param>
    ''' <param name="endSheetIndex">结尾sheet序号</param>
    ''' <returns>填写成功失败信息：true-成功；false-失败</returns>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        ' Template layout values filled by ReportGetTableProperty: rows per page block, header
        ' length, column count, per-column field names and decimal places; RowBottonLen is used
        ' below as the number of detail rows between header and footer.
        Dim RowCountPerPrice As Integer
        Dim RowHeadLen As Integer
        Dim RowBottonLen As Integer
        Dim ColCount As Integer
        Dim strFiled() As String
        Dim intNumDigital() As Integer
        Try
            ' Paired with UnLockConnection in the outer Finally, so every exit path, including
            ' errors and the early Return False, releases the connection.
            _module.LockConnection()
            Dim _selectPrice As ArrayList
            Dim dsItem As DataTable
            Dim dtg_page As Integer = 0
            ' Unit column, amount column and a spare slot, as returned by the last FillCellData
            ' call; the inner Finally block uses the first two to blank amounts.
            Dim ofsetItems() As Integer = {0, 0, 0}
            '报表用临时表
            Me.dtMemo = Nothing
            'get option
            Dim obj_option As Object = LoadOption()
            ' With no saved options the format dialog is shown first, and reloading afterwards
            ' picks up what SetReportFormat saved, so the cast below has an object to work on.
            If obj_option Is Nothing Then
                SetReportFormat()
                obj_option = LoadOption()
            End If

            Dim frm_option As frm_option = CType(obj_option, frm_option)
            Dim blnReport As Int16
            If frm_option.report = True Then
                blnReport = 1
            Else
                blnReport = 0
            End If
            Dim isEndTotal As Boolean
            isEndTotal = False
            isEndTotal = frm_option.isEndTotal

            Dim strSql As String
            ' The report flag is passed to the stored procedure as 1 or 0; its first result table
            ' becomes the item list.
            strSql = " exec PR_Report_ProjPrice  " & blnReport & ",'',1"
            dsItem = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)
            ' Adds priced items of sort 4 whose fee sort exists in ItemFetchFeeSort, with a blank
            ' code and zero amount so their shape matches the procedure rows; ImportRow keeps only
            ' columns that dsItem already has.
            Dim f_sql As String = "SELECT c.pricecode as pricecode , " & _
" c.priceid,c.feesortID, ''as code, c.name,c.unit ,0 as amount,c.price ,c.constructplan , c.unit as deunit   FROM   ItemFetchFeeSort A,  ProjPrice C " & _
" where   A.feesortid = c.feesortid  and c.pricesort=4 order by c.pricecode "
            Dim f_ds As DataTable
            f_ds = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, f_sql).Tables(0)
            Dim rowIndex As Integer = 0
            For rowIndex = 0 To f_ds.Rows.Count - 1
                dsItem.ImportRow(f_ds.Rows(rowIndex))
            Next

            ' The dialog returns the chosen price ids; an empty list means every item is printed,
            ' as the check inside the loop shows.
            Dim frm As New frmReportPriceSel(dsItem)
            frm.ShowDialog()
            _selectPrice = frm._selected
            frm.Dispose()

            Dim frmPBScreen As New frmReportPB
            frmPBScreen.Show()
            Dim nBegin As Integer = 1 ''定义开始纵向数据项的行号
            Try
                Dim sourceCell As AxCell = cell
                Dim sheetData As Int16 = beginSheetIndex
                ' Reads the layout of the template page on beginSheetIndex; all later copies and
                ' fills work on that same sheet.
                Call ReportCommon.ReportGetTableProperty(cell, sheetData, _
                        RowCountPerPrice, RowBottonLen, ColCount, RowHeadLen, strFiled, intNumDigital, True)
                frmPBScreen.setPB(dsItem.Rows.Count, 0)
                Dim blnFlagAddpar As Boolean = False

                ' The fee-base option is stored as "0" or "1"; any other value asks the user once
                ' and saves the answer, so later runs use it without asking.
                Dim isshowMeterial As String = MyBase.GeteOptionAddPar()
                If isshowMeterial = "0" Then
                    blnFlagAddpar = False
                ElseIf isshowMeterial = "1" Then
                    blnFlagAddpar = True
                Else
                    If (MessageBox.Show("费率部分显示取费基础?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes) Then
                        isshowMeterial = "1"
                        blnFlagAddpar = True
                    Else
                        isshowMeterial = "0"
                        blnFlagAddpar = False
                    End If
                    MyBase.SaveOptionAddPar(isshowMeterial)
                End If

                For Each dtRow As DataRow In dsItem.Rows
                    ' PBAdd advances the progress bar; a True result ends the loop early, and the
                    ' pages written so far are kept.
                    If frmPBScreen.PBAdd(1) Then Exit For
                    Dim curPriceID As Integer = CType(dtRow("priceid"), Integer)
                    ' Skips items not chosen in the selection dialog, unless nothing was chosen at
                    ' all.
                    If _selectPrice.Count > 0 AndAlso _selectPrice.IndexOf(curPriceID) < 0 Then
                        Continue For
                    End If
                    Dim dtResults As DataTable

                    Dim dsFees As DataTable
                    Dim tb_SemiPrice As New Hashtable
                    Dim feesortid As Integer = CType(dtRow("FeesortId"), Integer)
                    Dim se As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                    se.TheModule = _module
                    se.FeeSortID = feesortid
                    ' Produces the result lines (dtResults), the fee detail rows (dsFees) and a
                    ' name-to-sort lookup (tb_SemiPrice) for the current price under its fee sort.
                    se.GenPriceReportTable(curPriceID, dtResults, dsFees, tb_SemiPrice)

                    ' Adds a page block copied from the template for this item; block dtg_page
                    ' spans rows RowCountPerPrice * dtg_page + 1 to RowCountPerPrice * (dtg_page +
                    ' 1).
                    ReportCommon.InsertCopy(cell, sheetData, dtg_page, -1, RowCountPerPrice, RowBottonLen, RowHeadLen, ColCount, True)
                    'item cell replace field
                    Call ReportFillHeadBottonOther(_module, cell, sheetData, dtRow, _
                       RowCountPerPrice * dtg_page + 1, RowCountPerPrice * dtg_page + RowHeadLen, _
                       RowCountPerPrice * dtg_page + RowHeadLen + RowBottonLen, RowCountPerPrice * (dtg_page + 1))
                    ReportCommon.ReportFillHeadBotton(_module, cell, sheetData, dtRow, _
                        RowCountPerPrice * dtg_page + 1, RowCountPerPrice * dtg_page + RowHeadLen, _
                        RowCountPerPrice * dtg_page + RowHeadLen + RowBottonLen, RowCountPerPrice * (dtg_page + 1))

                    ' First detail row of the page block. Example: RowCountPerPrice 30, RowHeadLen
                    ' 6, RowBottonLen 20 and dtg_page 2 give row 66, and the detail area cleared
                    ' next covers rows 66 to 85.
                    Dim tempcurRow As Integer = RowCountPerPrice * dtg_page + RowHeadLen
                    cell.ClearArea(1, tempcurRow, ColCount, tempcurRow + RowBottonLen - 1, sheetData, 1)
                    For Each dtResultRow As DataRow In dtResults.Rows
                        ' When the fee base is shown, percentage lines are rewritten so that
                        ' amount holds the rate and price holds the base. Example: amount 2000 and
                        ' total 90 become amount 4.5 and price 2000. A zero base gives amount 0
                        ' and price 0, which avoids dividing by zero.
                        If blnFlagAddpar AndAlso dtResultRow("unit") = "%" Then
                            Dim dblamount As Object = dtResultRow("amount")
                            Dim dbltotal As Object = dtResultRow("total")
                            If dblamount <> 0 Then
                                dtResultRow("amount") = (dbltotal / dblamount) * 100
                                dtResultRow("price") = dblamount
                            Else
                                dtResultRow("amount") = 0
                                dtResultRow("price") = dblamount
                            End If
                        End If
                        If dtResultRow("ISSHOW") = True Then
                            ' A name missing from the lookup gives Nothing, and VB compares
                            ' Nothing as equal to "", so such a line is printed as a single row
                            ' and gets no detail rows.
                            Dim sortHs As String = tb_SemiPrice.Item(dtResultRow("name"))
                            '半成品单价
                            If sortHs <> CInt(ZalbeRex.[Static].FetchFeeType.SemiPrice).ToString Then
                                ' Lines of every sort except SemiPrice are printed as their own
                                ' row; SemiPrice lines appear only through their detail rows.
                                Call ReportCommon.InsertCopy(cell, sheetData, dtg_page, tempcurRow, RowCountPerPrice, RowBottonLen, RowHeadLen, ColCount, False)
                                ReportCommon.FillCellData(cell, sheetData, dtResultRow, tempcurRow, ColCount, strFiled, intNumDigital)
                                tempcurRow += 1
                            End If
                            Dim SemiPriceRows() As String = Nothing
                            ' For a SemiPrice line, UserCode holds space-separated codes that are
                            ' handed out in order to its detail rows. Example: "A1 B2" gives the
                            ' first detail row A1 and the second B2, and any further rows keep
                            ' their own UserCode.
                            If sortHs = CInt(ZalbeRex.[Static].FetchFeeType.SemiPrice).ToString Then
                                SemiPriceRows = CType(dtResultRow("UserCode"), String).Split(New Char() {" "c})
                            End If

                            If Not sortHs = "" And Not sortHs = CInt(ZalbeRex.[Static].FetchFeeType.OtherConstantFees).ToString Then
                                ' sortHs serves as the IN list of the filter, so it can name one
                                ' sort or a comma-separated set; lines of sort OtherConstantFees
                                ' get no detail rows.
                                dsFees.DefaultView.RowFilter = "GljSort in (" & sortHs & ")"
                                For i As Integer = 0 To dsFees.DefaultView.Count - 1
                                    If sortHs = CInt(ZalbeRex.[Static].FetchFeeType.SemiPrice).ToString AndAlso i < SemiPriceRows.Length Then
                                        dsFees.DefaultView.Item(i).Row("UserCode") = SemiPriceRows(i)
                                    End If
                                    Call ReportCommon.InsertCopy(cell, sheetData, dtg_page, tempcurRow, RowCountPerPrice, RowBottonLen, RowHeadLen, ColCount, False)
                                    ' Each detail row gets a fresh template row before it is
                                    ' filled; ofsetItems keeps the column positions from the last
                                    ' detail row written.
                                    ofsetItems = FillCellData(cell, sheetData, dsFees.DefaultView.Item(i).Row, tempcurRow, ColCount, strFiled, intNumDigital, curPriceID)
                                    tempcurRow += 1
                                Next
                            End If
                        End If
                    Next

                    ' Runs only when the detail rows stopped before the last row of the area, so
                    ' that a bottom row is free for the total.
                    If isEndTotal AndAlso tempcurRow <= RowCountPerPrice * dtg_page + RowHeadLen + RowBottonLen - 1 Then
                        Dim intTotal As Integer = cell.GetCols(sheetData)
                        ' The total column is the field whose name, without brackets and ignoring
                        ' case, is TOTAL; if no field matches, the column count is used.
                        For i As Integer = 0 To strFiled.Length - 1
                            If strFiled(i) IsNot Nothing AndAlso strFiled(i).Replace("[", "").Replace("]", "").ToUpper().Equals("TOTAL") Then
                                intTotal = i
                                Exit For
                            End If
                        Next
                        Dim dbl As Double = 0
                        Dim strTemp As String = "合计"

                        ' Scans upward from the second-to-last detail row for a row labelled as a
                        ' total in column 2, takes its value and clears that row, so the total
                        ' appears once, on the last detail row. With no labelled row, strTemp ends
                        ' as 合计 and 0 is written.
                        For intTemp As Integer = RowCountPerPrice * dtg_page + RowHeadLen + RowBottonLen - 2 To RowCountPerPrice * dtg_page + RowHeadLen Step -1
                            strTemp = cell.GetCellString(2, intTemp, sheetData).Replace(" ", "")
                            If strTemp.Equals("合计") Or strTemp.Equals("单价合计") Or strTemp.Equals("建筑工程单价") Or strTemp.Equals("安装工程单价") Then
                                dbl = cell.GetCellDouble(intTotal, intTemp, sheetData)
                                cell.ClearArea(0, intTemp, cell.GetCols(sheetData), intTemp, sheetData, 1)
                                Exit For
                            End If
                            strTemp = "合计"
                        Next

                        cell.SetCellDouble(intTotal, RowCountPerPrice * dtg_page + RowHeadLen + RowBottonLen - 1, sheetData, dbl)
                        cell.SetCellString(2, RowCountPerPrice * dtg_page + RowHeadLen + RowBottonLen - 1, sheetData, strTemp)
                    End If
                    tempcurRow += 1
                Next
            Catch ex As Exception
                ' The Finally block below still runs before False is returned.
                frmPBScreen.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                Try
                    With cell
                        ' Clean-up on sheet 0 over rows 0 to GetRows(0): where the unit cell is
                        ' blank or 元 and the amount reads exactly 100, the amount is blanked; any
                        ' error here is swallowed.
                        For i As Integer = 0 To .GetRows(0)
                            If (.GetCellString(ofsetItems(0), i, 0).Trim().Equals("") Or .GetCellString(ofsetItems(0), i, 0).Trim().Equals("元")) And .GetCellDouble(ofsetItems(1), i, 0) = 100 Then
                                .SetCellString(ofsetItems(1), i, 0, "")
                            End If
                        Next
                    End With
                Catch ex As Exception

                End Try
            End Try
            frmPBScreen.Close()
            frmPBScreen = Nothing
            ' Once at least one block has been added, the first block of RowCountPerPrice rows is
            ' removed from sheet 0.
            If dtg_page > 0 Then
                cell.DeleteRow(1, RowCountPerPrice, 0)
            End If
            WriteWorkSheet = True
            Return WriteWorkSheet
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try
        ' Reached only after an error in the outer Try, where WriteWorkSheet was never set and so
        ' is False.
        Return WriteWorkSheet
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows the format dialog, asks the fee-base question and saves the options; returns True only
    ''' when the options were saved.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim obj_option As Object = LoadOption()
        Dim obj_report As Object
        Dim f As New frmReportProjPrice()
        With f
            ' On first use the dialog starts with the report flag on and the end total off, and
            ' Cancel is disabled so the user must confirm a setting.
            If obj_option Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False
                .IsendTotal = False
            End If
            .loadSet()
            .ShowDialog()
            ' The option object is built from the dialog fields however the dialog was closed.
            Dim frm_option As New frm_option
            frm_option.report = f.blnReport
            frm_option.dblprice = f.dblPriceNum
            frm_option.isEndTotal = f.IsendTotal
            obj_report = frm_option
            .Dispose()
        End With

        '费率部分显示取费基础
        Dim isshowMeterial As String = "0"
        ' Unlike WriteWorkSheet, this always asks and overwrites the saved fee-base choice.
        If (MessageBox.Show("费率部分显示取费基础?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes) Then
            isshowMeterial = "1"
        End If
        MyBase.SaveOptionAddPar(isshowMeterial)

        ' Saves when no options existed or when the new object is not Equal to the loaded one.
        If obj_option Is Nothing OrElse Not obj_option.Equals(obj_report) Then
            SaveOption(obj_report)
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Expands brace placeholders in the header and footer rows of one page block and leaves the
    ''' rows between them alone; any error stops the scan silently.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ZalbeRex.PrjModule, _
                                                ByVal cell As AxCell, _
                                                ByVal curSheet As Integer, _
                                                ByVal dtRow As DataRow, _
                                                ByVal RowHeadBegin As Integer, _
                                                ByVal RowHeadEnd As Integer, _
                                                ByVal RowBottonBegin As Integer, _
                                                ByVal RowBottonEnd As Integer)

        Try
            Dim irowtmp As Integer
            Dim icoltmp As Integer
            Dim strValue As String
            Dim strGetValue As String
            Dim strTemp As String


            For irowtmp = RowHeadBegin To RowBottonEnd
                ' Jumping from RowHeadEnd + 1 to RowBottonBegin skips the rows between header and
                ' footer. Example: with a header of 61 to 66 and a footer from 86, the row handled
                ' after 66 is 86.
                If irowtmp = RowHeadEnd + 1 Then
                    irowtmp = RowBottonBegin
                End If
                ' Column 0 is not scanned.
                For icoltmp = 1 To cell.GetCols(curSheet) - 1
                    strValue = cell.GetCellString(icoltmp, irowtmp, curSheet) & ""
                    strTemp = strValue
                    If InStr(strTemp, "{") > 0 And InStr(strTemp, "}") > 0 And InStr(strTemp, "{") < InStr(strTemp, "}") Then
                        ' Takes the first {...} token including its braces; InStr is 1-based, so 1
                        ' is subtracted for Substring. Example: "x{DECODE}y" has braces at 2 and
                        ' 9, giving Substring(1, 8) = "{DECODE}". Only one placeholder per cell is
                        ' replaced.
                        strGetValue = strTemp.Substring(InStr(strTemp, "{") - 1, InStr(strTemp, "}") - InStr(strTemp, "{") + 1)
                        If strGetValue.ToUpper = "{deunit}".ToUpper Then
                            ' The braces are stripped and the rest is used as the column name, so
                            ' {deunit} takes the deunit column of the item row.
                            strValue = Replace(strTemp, strGetValue, dtRow(strGetValue.Substring(1, strGetValue.Length - 2)))
                        ElseIf strGetValue.ToUpper = "{DECODE}" Then
                            Dim dtDecode As DataTable
                            Dim tmpDecode As String
                            Dim rowDecode As DataRow
                            Dim strSql As String
                            Dim strTempCode As String = ""
                            strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                             " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                            ' Ration codes linked to the item are joined with commas, and the
                            ' leading comma is dropped below. Example: codes A1 and B2 give
                            ' "A1,B2"; an item with no rations gives an empty string.
                            dtDecode = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                            For Each rowDecode In dtDecode.Rows
                                tmpDecode = Trim(CType(rowDecode(0), String))
                                strTempCode = strTempCode + "," + tmpDecode
                            Next rowDecode
                            If strTempCode.Length > 0 Then
                                strTempCode = Right(strTempCode, strTempCode.Length - 1)
                            End If
                            strValue = Replace(strTemp, strGetValue, strTempCode)
                        ElseIf strGetValue.ToUpper = "{DECODEANDNUM}" Then
                            Dim dtDecode As DataTable
                            Dim tmpDecode As String
                            Dim rowDecode As DataRow
                            Dim strSql As String
                            Dim strTempCode As String = ""
                            strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                             " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                            dtDecode = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                            For Each rowDecode In dtDecode.Rows
                                tmpDecode = Trim(CType(rowDecode(0), String))
                                ' Works like {DECODE}, but each code carries its amount after "*",
                                ' for example "A1*2.5,B2*1"; Val turns a null or non-numeric
                                ' amount into 0.
                                strTempCode = strTempCode + "," + tmpDecode + "*" + CStr(Val(Trim(rowDecode(1) & "")))
                            Next rowDecode
                            If strTempCode.Length > 0 Then
                                strTempCode = Right(strTempCode, strTempCode.Length - 1)
                            End If
                            strValue = Replace(strTemp, strGetValue, strTempCode)
                        End If
                    End If
                    ' Writes back only cells whose text changed, so cells without a known
                    ' placeholder are left untouched.
                    If strTemp <> strValue Then
                        cell.SetCellString(icoltmp, irowtmp, curSheet, strValue)
                    End If
                Next icoltmp
            Next irowtmp
        Catch ex As Exception
        End Try

    End Function


    ''' <summary>
    ''' 将从数据库里取得的数据填写在cell的指定位置中, 并保存有几个数量单位
    ''' </summary>
    ''' <param name="cell">底版</param>
    ''' <param name="curSheet">指定的Sheet页面号,默认为0</param>
    ''' <param name="DtRow">数据表行</param>
    ''' <param name="curRow">当前操作行</param>
    ''' <param name="ColCount">总的列数</param>
    ''' <param name="strFiled">数据库字段名称数组</param>
    ''' <param name="intNumDigital">列数据位数数组</param>
    ''' <returns>数量单位 价格 单位所占有的列数</returns>
    Public Function FillCellData(ByVal cell As AxCell, _
                                   ByVal curSheet As Integer, _
                                   ByVal DtRow As DataRow, _
                                   ByVal curRow As Integer, _
                                   ByVal ColCount As Integer, _
                                   ByVal strFiled() As String, _
                                   ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()

        ' Three slots: unit column, amount column, and a third that stays 0; -1 means the field is
        ' not in the template.
        Dim intOffset(2) As Integer
        intOffset(0) = -1 ''单位索引
        intOffset(1) = -1 '数量索引
        Dim strTemp As String
        Dim strValue As String
        Try
            Dim i As Integer
            With cell
                For i = 1 To ColCount
                    ' Field names are wrapped in one character on each side, so names of two
                    ' characters or fewer are skipped and the rest lose those characters. Example:
                    ' "[amount]" becomes "amount".
                    If strFiled(i).Length > 2 Then

                        strTemp = strFiled(i).Substring(1, strFiled(i).Length - 2)
                        If strTemp = "unit" Then
                            intOffset(0) = i
                        End If
                        If strTemp = "amount" Then
                            intOffset(1) = i
                        End If
                        If strTemp = "memo" Then
                            ' The memo table covers all prices at once; it is queried once per run
                            ' and then filtered in memory by price and line name.
                            If dtMemo Is Nothing Then
                                Dim dsql As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , " & _
                                "(select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine  union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C" & _
                                " where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, dsql).Tables(0)
                            End If
                            ' Single quotes in the name are doubled so that the filter expression
                            ' stays valid; only the first matching memo is written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & DtRow("name").ToString().Replace("'", "''") & "'"
                            If (dtMemo.DefaultView.Count >= 1) Then
                                .SetCellString(i, curRow, curSheet, dtMemo.DefaultView.Item(0).Row("memo"))
                            End If
                        ElseIf DtRow.Table.Columns.Contains(strTemp) AndAlso DtRow.Item(strTemp) Is System.DBNull.Value = False Then
                            ' Numeric fields with a digit count are written as numbers rounded to
                            ' that many places, and only when positive, so zero and negative
                            ' values leave the cell blank. Example: 3.14159 with 2 digits gives
                            ' 3.14. All other values are written as text.
                            If IsNumeric(DtRow.Item(strTemp)) And intNumDigital(i) > 0 Then
                                If DtRow.Item(strTemp) > 0 Then
                                    Dim dblvalue As Decimal
                                    Dim tmpString As String
                                    dblvalue = DtRow.Item(strTemp)
                                    tmpString = New String("0"c, intNumDigital(i))
                                    dblvalue = Format(dblvalue, "#." & tmpString)
                                    .SetCellDouble(i, curRow, curSheet, dblvalue)
                                End If
                            Else
                                strValue = DtRow.Item(strTemp)
                                .SetCellString(i, curRow, curSheet, strValue)
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
        End Try
        ' An exception from any field ends the fill for this row but still returns the offsets
        ' found so far.
        FillCellData = intOffset
    End Function
End Class

' Builds a report sheet in which each block shows up to a configured number of unit prices side by
' side. WriteWorkSheet reads the pricesort 8 price rows and lets the user pick which ones to
' include. For each picked price it gets two analysis tables from PriceAbalyseReport. Each full
' group is merged by getSpecialTable and ChangeORinsertRows into one table, whose amount_N and
' total_N columns hold the second and later prices. The group is then written into the template:
' head and foot placeholders through ReportFillHeadBottonOther, detail rows through FillCellData.
' SetReportFormat stores the group size and grouping mode that WriteWorkSheet reads first, and
' dtMemo is a lookup shared between WriteWorkSheet and FillCellData.
Option Explicit On

Imports System.Text
Imports AxCELL50Lib
Imports System.Data
Imports System.Data.SqlClient
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports VbLibrary.DataLayer
Imports option_report
Imports ZalbeRex


''' <summary>
''' Supplies the report's name, category and template file to ReportBase, and fills the template
''' sheet itself.
''' </summary>
Public Class ReportProjPrice_SSL
    Inherits ReportBase

#Region " 构造方法和析构方法 "


    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

#End Region


    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.10_浙江、砂石料工序单价分析表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            ' The template's head cells carry text in braces that ReportFillHeadBottonOther
            ' replaces for each price.
            Return "概算附件附表_砂石料工序单价分析表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Memo lookup shared with FillCellData: it is set to Nothing at the start of each
    ''' WriteWorkSheet run, loaded at the first memo column, then reused for every later row.
    ''' </summary>
    Dim dtMemo As DataTable

    ''' <summary>
    ''' Order matters: the rows are read, the user picks prices, and each full group of prices is
    ''' merged into one table and written as one block. A failed fill returns False, and the
    ''' connection lock is always released in the outer Finally.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean


        Try
            _module.LockConnection()
            Dim Sheetgroy As Short
            dtMemo = Nothing

            ' Overwritten at once by the saved group size, which sets how many prices share one
            ' block.
            Dim rid As Short = 2

            Dim objOption As Object = LoadOption()
            ' With no saved option the settings dialog runs first, so that a group size exists
            ' before it is read.
            If objOption Is Nothing Then
                SetReportFormat()
                objOption = LoadOption()
            End If

            Dim frmOption As frm_option = CType(objOption, frm_option)

            ' Sheetgroy stays 0 unless the saved option sets report; with 0 each priceid takes a
            ' slot only once, with 1 every selected row takes its own slot.
            If frmOption.report Then
                Sheetgroy = 1
            End If
            rid = CType(frmOption.dblprice, Short)


            ' Declared with upper bound rid, so index rid is spare; slots 0 to rid-1 hold one
            ' price each until the block is flushed.
            Dim tableArray(rid) As DataTable
            Dim tblLast(rid) As DataTable

            '通过rid，可以知道工作表变量到底有几个 
            Dim DataRows(rid) As DataRow
            ' Replaced by the column indexes FillCellData returns: index 0 is the unit column and
            ' index 1 the amount column, both read by the clean-up in the inner Finally.
            Dim RowCode(rid + 1) As Integer
            Dim cIDs As ArrayList

            ' Pricesort 8 rows in pricecode order; code and amount are constant columns, and unit
            ' is repeated as deunit for the {deunit} head placeholder.
            Dim sql As String = " SELECT  c.pricecode  ,c.priceid,c.feesortID, ''as code, c.name,c.unit ,0 as amount,c.price ,c.constructplan , c.unit as deunit " & _
                      "    FROM   ItemFetchFeeSort A,  ProjPrice C  where   A.feesortid = c.feesortid  and c.pricesort=8 order by c.pricecode "
            Dim Ds As DataSet = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql)

            Dim dt As DataTable = Ds.Tables(0)


            ' An empty selection keeps every row, because skipRow needs cIDs to have items.
            Dim frmSel As New frmReportPriceSel(dt)
            frmSel.ShowDialog()
            cIDs = frmSel._selected
            frmSel.Dispose()

            '开始打开进度条
            Dim frm As New frmReportPB
            frm.Show()

            Dim curRow As Integer
            Dim rowCount As Integer
            Dim curRows As Integer
            Dim ColCount As Integer
            Dim rowBegin As Integer
            Dim strFiled() As String

            Dim numDigital() As Integer
            Dim blnFillOk As Boolean = True
            Try

                ' Reads the template layout: curRows is the height of one block, rowBegin places
                ' its data area within the block, rowCount is the number of data rows, and
                ' strFiled and numDigital give the field marker and decimals of each column.
                ReportCommon.ReportGetTableProperty(cell, CType(beginSheetIndex, Short), curRows, rowCount, ColCount, rowBegin, strFiled, numDigital, True)
                Dim rCount As Integer = dt.Rows.Count
                frm.setPB(rCount, 0)

                Dim copyHead As Boolean = True
                Dim dataIndex As Integer = 0
                Dim masterID As Integer
                Dim al As New ArrayList
                Dim pageDic As New Hashtable
                ' priceid of each slot, handed to PageMemoPriceId so that a merged row can find
                ' its memo.
                Dim pagePriceIds(rid - 1) As Integer
                For i As Integer = 0 To dt.Rows.Count - 1

                    Dim tempdr As DataRow
                    tempdr = dt.Rows(i)

                    ' PBAdd returning True ends the loop early; blocks already written stay on the
                    ' sheet.
                    If frm.PBAdd(1) Then
                        Exit For
                    End If
                    ' With cIDs = {5, 9}, a row with priceid 7 is skipped, but the next test still
                    ' lets it through when it is the last row and slots are pending, so the
                    ' partial group gets written.
                    Dim skipRow As Boolean = cIDs.Count > 0 AndAlso cIDs.IndexOf(CType(tempdr.Item("priceid"), Integer)) < 0
                    If skipRow AndAlso (i < dt.Rows.Count - 1 OrElse dataIndex = 0) Then
                        Continue For
                    End If
                    ' A skipped row leaves masterID at the last selected priceid, which the flush
                    ' then uses.
                    If Not skipRow Then masterID = CType(tempdr.Item("priceid"), Integer)

                    ' An unselected last row, and in this mode a priceid already seen, only
                    ' triggers a flush on the last row; it does not take a slot.
                    If skipRow Then
                        copyHead = False
                    ElseIf Sheetgroy = 0 Then
                        If al.Contains(masterID) Then
                            copyHead = False
                        Else
                            al.Add(masterID)
                            copyHead = True
                        End If
                    Else
                        copyHead = True
                    End If
                    ' The last row always enters so that a partly filled group is flushed; only
                    ' rows with copyHead fetch tables and take a slot.
                    If copyHead Or i = dt.Rows.Count - 1 Then
                        Dim dic As New Hashtable
                        Dim dtInstall As DataTable, dtOther As DataTable
                        If copyHead Then
                            Dim FeeSortId As Integer = CInt(tempdr("FeesortId"))
                            Dim prg As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                            prg.TheModule = _module
                            prg.FeeSortID = FeeSortId

                            ' Fills dtInstall, dtOther and dic; dic's name-to-GljSort entries are
                            ' merged into pageDic, which serves the whole block.
                            prg.GenPriceReportTable(masterID, dtInstall, dtOther, dic)
                            ReportProjPrice.MergePageCodes(pageDic, dic)

                            tableArray(dataIndex) = dtInstall
                            tblLast(dataIndex) = dtOther

                            DataRows(dataIndex) = tempdr
                            pagePriceIds(dataIndex) = masterID
                            dataIndex = dataIndex + 1
                        End If
                        ' Flush when every slot is filled, e.g. after the third taken slot when
                        ' rid = 3, or at the last row with however many slots are filled.
                        If dataIndex = rid Or i = dt.Rows.Count - 1 Then

                            dataIndex = 0
                            ' For dtInstall only names already in slot 0's table get values from
                            ' later slots; dtOther also gains rows for names found only in later
                            ' slots.
                            dtInstall = getSpecialTable(rid, tableArray, True)
                            '把第2个到最后一个单价的数据全部追加到第1个单价的数据表里...
                            dtOther = getSpecialTable(rid, tblLast, False)

                            ' Emptied so that a Nothing slot marks the end of a partial group,
                            ' both in getSpecialTable and in the head loop below.
                            For ii As Integer = 0 To rid - 1
                                tableArray(ii) = Nothing
                                tblLast(ii) = Nothing
                            Next

                            ReportCommon.InsertCopy(cell, CType(beginSheetIndex, Short), curRow, -1, curRows, rowCount, rowBegin, ColCount, True)
                            Dim Methrr As Integer = 0
                            ' Methrr is the placeholder column of the previous slot; at the first
                            ' empty slot the head cells right of it are cleared and the loop
                            ' stops.
                            For fid As Integer = 0 To rid - 1
                                If DataRows(fid) Is Nothing Then
                                    Try
                                        cell.ClearArea(Methrr + 1, curRow * curRows + 1, cell.GetCols(CType(beginSheetIndex, Short)) - 1, curRow * curRows + rowBegin - 2, CType(beginSheetIndex, Short), 1)
                                    Catch ex As Exception
                                    End Try
                                    Exit For
                                End If
                                Methrr = ReportFillHeadBottonOther(_module, cell, CType(beginSheetIndex, Short), DataRows(fid), curRow * curRows + 1, curRow * curRows + rowBegin, curRow * curRows + rowBegin + rowCount, (curRow + 1) * curRows)
                                ReportCommon.ReportFillHeadBotton_1(_module, cell, CType(beginSheetIndex, Short), DataRows(fid), curRow * curRows + 1, curRow * curRows + rowBegin, curRow * curRows + rowBegin + rowCount, (curRow + 1) * curRows, Methrr)
                            Next
                            ' Cleared so the next flush sees only its own slots.
                            For fid As Integer = 0 To rid - 1
                                DataRows(fid) = Nothing
                            Next
                            ' est starts at the first data row of the current block and moves down
                            ' one row per row written.
                            Dim est As Integer = (curRow) * curRows + rowBegin

                            cell.ClearArea(1, est, ColCount, est + rowCount - 1, CShort(beginSheetIndex), 1)


                            ' Resource rows come first, picked by the GljSort list that the block's
                            ' prices map to each visible summary name.
                            For Each row As DataRow In dtInstall.Rows
                                If row.Item("ISSHOW") = True Then
                                    ' A name missing from pageDic gives "", so it is skipped.
                                    Dim strKey As String = CStr(pageDic(row.Item("name")))
                                    ' Entries equal to OtherConstantFees get no resource rows.
                                    If strKey <> "" And strKey <> ZalbeRex.[Static].FetchFeeType.OtherConstantFees.ToString Then
                                        ' If pageDic maps a name to "1,2", only dtOther rows with
                                        ' GljSort 1 or 2 are written for it.
                                        dtOther.DefaultView.RowFilter = "GljSort in (" & strKey & ")"
                                        For i1 As Integer = 0 To dtOther.DefaultView.Count - 1
                                            ReportCommon.InsertCopy(cell, CType(beginSheetIndex, Short), curRow, est, curRows, rowCount, rowBegin, ColCount, False)

                                            ' RowCode takes the unit and amount columns found; the
                                            ' memo priceid comes from PageMemoPriceId, using the
                                            ' slot list and the current masterID.
                                            RowCode = FillCellData(cell, CShort(beginSheetIndex), dtOther.DefaultView(i1).Row, est, ColCount, strFiled, numDigital, ReportProjPrice_Fundation.PageMemoPriceId(dtOther.DefaultView(i1).Row, pagePriceIds, masterID), rid)
                                            est = est + 1
                                        Next
                                    End If
                                End If
                            Next

                            ' Summary rows follow all resource rows and are filled by
                            ' ReportCommon.FillCellData, which writes no memo.
                            For Each row As DataRow In dtInstall.Rows
                                If row.Item("ISSHOW") = True Then
                                    ReportCommon.InsertCopy(cell, CType(beginSheetIndex, Short), curRow, est, curRows, rowCount, rowBegin, ColCount, False)
                                    ReportCommon.FillCellData(cell, CShort(beginSheetIndex), row, est, ColCount, strFiled, numDigital)
                                    est = est + 1
                                End If
                            Next
                            ' One blank row separates blocks, and pageDic is renewed so the next
                            ' block sees only its own prices' entries.
                            est = est + 1
                            pageDic = New Hashtable
                        End If
                    End If

                Next
            Catch ex As Exception
                ' A fill error closes the progress bar and makes the result False; the clean-up in
                ' Finally still runs.
                blnFillOk = False
                frm.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Try
                    With cell
                        For irow As Integer = 0 To .GetRows(0)
                            ' On sheet 0, where the unit column is blank or 元 and the amount
                            ' column holds exactly 100, the amount is cleared; RowCode holds the
                            ' columns from the last FillCellData call, and errors here are
                            ' swallowed.
                            If (.GetCellString(RowCode(0), irow, 0).Trim.Equals("") Or .GetCellString(RowCode(0), irow, 0).Trim.Equals("元")) And .GetCellDouble(RowCode(1), irow, 0) = 100 Then
                                .SetCellString(RowCode(1), irow, 0, "")
                            End If
                        Next
                    End With
                Catch ex As Exception
                End Try
            End Try
            frm.Close()
            frm = Nothing
            If curRow > 0 Then
                cell.DeleteRow(1, curRows, 0)
            End If
            ' Only reached after the inner block; an error outside it leaves the result at its
            ' default, False.
            WriteWorkSheet = blnFillOk
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on every path, matching the lock taken at the start.
            _module.UnLockConnection()
        End Try

    End Function

    ''' <summary>
    ''' Replaces {deunit}, {DECODE} and {DECODEANDNUM} in the head and foot rows of one block for
    ''' one price row. Returns the column of the first placeholder found on the last row scanned.
    ''' Errors are swallowed and the value found so far is returned.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer) As Integer

        Dim ColumnBegin As Integer
        Dim rColumnBegin As Integer
        Dim placeholderCol As Integer = 0
        Dim cellValue As String
        Dim str1 As String
        Dim strs As Integer
        Dim cellvalueI As String
        Dim cellvalueOut As String
        Dim strWhere As String
        Dim dtlist As DataTable
        Dim units As String
        Dim cbd As String
        Dim ityX As String
        Dim dtrowX As DataRow
        Dim dtlist1 As DataTable
        Dim ationname As String
        Dim itymeX As String
        Dim Retem As String
        Dim drXme As DataRow
        Try
            With cell
                ' The loop variable is a row number: it runs through the head rows, then jumps
                ' from RowHeadEnd + 1 to RowBottonBegin, so the data rows in between are not
                ' touched.
                For ColumnBegin = RowHeadBegin To RowBottonEnd

                    If ColumnBegin = RowHeadEnd + 1 Then
                        ColumnBegin = RowBottonBegin
                    End If
                    If ColumnBegin = (RowHeadEnd + 1) Then
                        ColumnBegin = RowBottonBegin
                    End If
                    ' The first column with a { before a } becomes placeholderCol; a row without
                    ' one keeps the previous row's value, and only columns up to it are rewritten.
                    For rColumnBegin = 1 To .GetCols(curSheet) - 1
                        cellValue = .GetCellString(rColumnBegin, ColumnBegin, curSheet) & ""
                        str1 = cellValue
                        If (InStr(cellValue, "{") > 0) And (InStr(cellValue, "}") > 0) And InStr(cellValue, "{") < InStr(cellValue, "}") Then
                            placeholderCol = rColumnBegin
                            Exit For
                        End If
                    Next

                    For strs = 1 To placeholderCol
                        cellvalueI = .GetCellString(strs, ColumnBegin, curSheet) & ""
                        cellvalueOut = cellvalueI
                        If (InStr(cellvalueI, "{") > 0) And (InStr(cellvalueI, "}") > 0) And InStr(cellvalueI, "{") < InStr(cellvalueI, "}") Then
                            ' Cuts out the first brace pair, e.g. 单位:{deunit} has { at 4 and } at
                            ' 11, so Substring(3, 8) gives {deunit}; only that first pair in a
                            ' cell is replaced.
                            strWhere = cellvalueI.Substring(InStr(cellvalueI, "{") - 1, InStr(cellvalueI, "}") - InStr(cellvalueI, "{") + 1)
                            ' Compared without case; the name inside the braces is read as a
                            ' column of dtRow, here deunit from the selection query.
                            If strWhere.ToUpper = "{deunit}".ToUpper Then
                                cellvalueI = Replace(cellvalueI, strWhere, CStr(dtRow(strWhere.Substring(1, strWhere.Length - 2))))
                            ElseIf strWhere.ToUpper = "{DECODE}" Then
                                ' {DECODE} becomes the ration codes linked to this price, joined
                                ' by commas, e.g. A1,B2; the leading comma is cut off below.
                                ityX = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                dtlist = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, ityX).Tables(0)
                                units = ""
                                For Each dtrowX In dtlist.Rows
                                    ationname = Trim(CStr(dtrowX(0)))
                                    units = units & "," & ationname
                                Next
                                If Len(units) > 0 Then
                                    units = Right(units, units.Length - 1)
                                End If
                                cellvalueI = Replace(cellvalueI, strWhere, units)
                            ElseIf strWhere.ToUpper = "{DECODEANDNUM}" Then
                                ' {DECODEANDNUM} joins code*amount instead, e.g. A1*2,B2*0.5, and
                                ' Val turns an empty amount into 0.
                                itymeX = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                dtlist1 = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, itymeX).Tables(0)
                                cbd = ""
                                For Each drXme In dtlist1.Rows
                                    Retem = Trim(CStr(drXme(0)))
                                    cbd = cbd & "," & Retem & "*" & Val(Trim(drXme(1) & ""))
                                Next
                                If Len(cbd) > 0 Then
                                    cbd = Right(cbd, cbd.Length - 1)
                                End If
                                cellvalueI = Replace(cellvalueI, strWhere, cbd)

                            End If
                        End If
                        ' The cell is written only when a replacement changed its text.
                        If cellvalueOut <> cellvalueI Then
                            .SetCellString(strs, ColumnBegin, curSheet, cellvalueI)
                        End If
                    Next
                Next

            End With
        Catch ex As Exception
        End Try
        Return placeholderCol

    End Function


    ''' <summary>
    ''' Writes one data row and returns the unit and amount column indexes. A field DtRow lacks is
    ''' skipped; any other error stops the row and returns what was found so far.
    ''' </summary>
    Function FillCellData(ByVal cell As AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, _
                ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer, ByVal PpriceNum As Integer) As Integer()
        ' Length PpriceNum + 2; indexes 0 to PpriceNum start at -1, so a column not found stays
        ' -1, and the last index stays 0.
        Dim Filedorher() As Integer

        Dim ID As Integer

        ReDim Filedorher(PpriceNum + 1)

        For ID = 0 To PpriceNum
            Filedorher(ID) = -1
        Next

        Try
            Dim iBeginColumn As Integer
            Dim filedValue As String
            With cell
                ' The field name is the column's marker without its first and last characters;
                ' markers of two characters or fewer are ignored.
                For iBeginColumn = 1 To ColCount
                    If strFiled(iBeginColumn).Length > 2 Then
                        filedValue = strFiled(iBeginColumn).Substring(1, strFiled(iBeginColumn).Length - 2)

                        If filedValue = "unit" Then
                            Filedorher(0) = iBeginColumn

                        End If
                        If filedValue = "amount" Then
                            Filedorher(1) = iBeginColumn

                        End If

                        ' amount_2 maps to index 2; only the last character is read, so this works
                        ' for suffixes 2 to 9 and needs PpriceNum to be at least that digit.
                        If filedValue.StartsWith("amount") And filedValue <> "amount" Then
                            Filedorher(CInt(filedValue.Substring(filedValue.Length - 1))) = iBeginColumn
                        End If

                        If filedValue = "memo" Then
                            ' Loaded once per run and then filtered for each row.
                            If dtMemo Is Nothing Then
                                Dim str As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , " &
                                    "(select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine  union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C where a.rationid=b.rationid " &
                                    " and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, str).Tables(0)
                            End If
                            ' Quotes in the name are doubled for the filter; only the first
                            ' matching memo is written, and the column is finished whether or not
                            ' one matches.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow.Item("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(iBeginColumn, curRow, CInt(curSheet), CType(dtMemo.DefaultView(0).Row.Item("memo"), String))
                            End If
                            Continue For
                        End If

                        If Not DtRow.Table.Columns.Contains(filedValue) OrElse DtRow(filedValue) Is System.DBNull.Value Then
                            Continue For
                        End If
                        ' Decimals apply only when the column's count is above 0, and only
                        ' positive values are written: with 2 decimals the format is #.00, so
                        ' 3.456 becomes 3.46. Zero or negative numbers leave the cell as it is;
                        ' with 0 decimals a number is written as text.
                        If IsNumeric(DtRow(filedValue)) And CInt(intNumDigital(iBeginColumn)) > 0 Then
                            If DtRow(filedValue) > 0 Then
                                Dim AmountDemo As Decimal = CType(DtRow(filedValue), Decimal)
                                Dim strSql As String = (New StringBuilder).Append("#.").Append((New String("0"c, CInt(intNumDigital(iBeginColumn))))).ToString
                                AmountDemo = CDec(Format(AmountDemo, strSql))
                                .SetCellDouble(iBeginColumn, curRow, CInt(curSheet), CDbl(AmountDemo))
                            End If
                        Else
                            Dim cellFiledValue As String
                            cellFiledValue = CType(DtRow(filedValue), String)
                            .SetCellString(iBeginColumn, curRow, CInt(curSheet), cellFiledValue)
                        End If

                    End If
                Next
            End With
        Catch ex As Exception
        End Try
        Return Filedorher
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Shows the price-count dialog and saves a new frm_option with its grouping flag and price
    ''' count. Returns True when it saves, that is when nothing was stored yet or the new option
    ''' does not equal the stored one. With no stored option the dialog starts with blnReport True
    ''' and Cancel disabled.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim oFrm As Object = LoadOption()
        Dim frmRep As New frmReportProjPrice
        With frmRep
            If oFrm Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False
            End If
            .loadSet()
            .ShowDialog()
        End With
        Dim frmOption As New frm_option
        frmOption.report = frmRep.blnReport
        frmOption.dblprice = frmRep.dblPriceNum
        frmRep.Dispose()
        Dim oSave As Object = frmOption
        If oFrm Is Nothing OrElse Not oFrm.Equals(oSave) Then
            SaveOption(oSave)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Merges a group into the table in slot 0, which is changed in place and returned. For
    ''' PpriceNum = 3 it adds amount_2, total_2, amount_3 and total_3, then passes the rows of slots
    ''' 1 and 2 to ChangeORinsertRows, stopping at the first empty slot. Slot 0 must hold a table.
    ''' </summary>
    Public Function getSpecialTable(ByVal PpriceNum As Short, ByVal tbArray() As DataTable, _
                                        ByVal isfrm As Boolean) As DataTable
        Dim col As DataColumn
        Dim i As Integer
        Dim ii As Integer
        For i = 1 To PpriceNum - 1
            col = New DataColumn("amount_" & CStr(i + 1), Type.GetType("System.Decimal"), "")
            tbArray(0).Columns.Add(col)
            col = New DataColumn("total_" & CStr(i + 1), Type.GetType("System.Decimal"), "")
            tbArray(0).Columns.Add(col)
        Next
        For i = 1 To PpriceNum - 1
            If tbArray(i) Is Nothing Then Exit For
            For ii = 0 To tbArray(i).Rows.Count - 1
                ChangeORinsertRows(i, tbArray(i).Rows(ii), tbArray(0), isfrm)
            Next
        Next
        getSpecialTable = tbArray(0)
    End Function
    ''' <summary>
    ''' Puts dtRow's amount and total into amount_ and total_ numbered PpricenumID + 1 of the first
    ''' row with the same name, e.g. slot 1 writes amount_2. With no match and isfrm False a new row
    ''' is built; a row whose unit is % is appended, any other is inserted at the top, so such rows
    ''' land above existing ones in reverse order of arrival.
    ''' </summary>
    Public Sub ChangeORinsertRows(ByVal PpricenumID As Integer, ByVal dtRow As DataRow, ByRef tbArray As DataTable, ByVal isfrm As Boolean)
        Dim i As Integer
        Dim selRow As DataRow
        For i = 0 To tbArray.Rows.Count - 1
            If dtRow.Item("name").Equals(tbArray.Rows(i).Item("name")) Then '有存在相同的设备名称
                tbArray.Rows(i).Item("amount_" & CStr(PpricenumID + 1)) = dtRow.Item("amount")

                tbArray.Rows(i).Item("total_" & CStr(PpricenumID + 1)) = dtRow.Item("total")
                tbArray.Rows(i).AcceptChanges()
                Exit Sub
            End If
        Next
        If Not isfrm Then

            selRow = tbArray.NewRow
            selRow.Item("ID") = dtRow.Item("ID")
            selRow.Item("UserCode") = dtRow.Item("UserCode")
            selRow.Item("name") = dtRow.Item("name")
            selRow.Item("unit") = dtRow.Item("unit")
            selRow.Item("amount_" & CStr(PpricenumID + 1)) = dtRow.Item("amount")
            selRow.Item("price") = dtRow.Item("price")
            selRow.Item("total_" & CStr(PpricenumID + 1)) = dtRow.Item("Total")
            selRow.Item("Custom") = dtRow.Item("Custom")
            selRow.Item("GljSort") = dtRow.Item("GljSort")
            If "%".Equals(dtRow.Item("unit")) Then
                tbArray.Rows.Add(selRow)
            Else
                tbArray.Rows.InsertAt(selRow, 0)
            End If
        End If

    End Sub
End Class

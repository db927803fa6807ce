''' <summary>
''' For each sand and gravel price (pricesort 8) chosen in the selection dialog, or each one when
''' none is chosen, a copy of the template block is made and filled with its header, detail rows
''' and a total row.
''' </summary>
Public Class ReportProjPrice_SSL
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase
    ''' <summary>
    ''' Caches the memo rows for every price. It is loaded on the first "memo" column that
    ''' FillCellData meets and is then reused for all later rows and prices for as long as this
    ''' instance lives. Each lookup narrows it with a RowFilter on priceid and name.
    ''' </summary>
    Private dtMemo As DataTable
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)


    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.10、砂石料工序单价分析表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_砂石料工序单价分析表_1.cll"
        End Get
    End Property


    ''' <summary>
    ''' Builds one copy of the template block per printed sand-and-gravel price and fills its
    ''' header, section rows, detail rows and total row. It then blanks amount cells of 100 that
    ''' have no unit and deletes the original template block. The connection stays locked for the
    ''' whole run and is released in Finally.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            Me._module.LockConnection()


            Dim List1 As ArrayList
            Dim s_List(2) As Integer
            Dim dtpriceid As DataTable
            ' The constant columns (empty code, zero amount, and unit repeated as deunit) give
            ' each row the field names that the header placeholders read. For example, {deunit} is
            ' resolved from dtRow("deunit") in ReportFillHeadBottonOther.
            Dim strPriceSel As String = " SELECT   c.pricecode  ,c.priceid,c.feesortID, ''as code, c.name,c.unit ,0 as amount,c.price ,c.constructplan , c.unit as deunit     FROM   ItemFetchFeeSort A,  ProjPrice C  where   A.feesortid = c.feesortid  and c.pricesort=8 order by c.pricecode "
            dtpriceid = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strPriceSel).Tables(0)
            Dim frmPS As New frmReportPriceSel(dtpriceid)
            frmPS.ShowDialog()
            ' List1 holds the chosen priceids. When it is empty, every row of dtpriceid is printed
            ' (see the Continue For below).
            List1 = frmPS._selected
            frmPS.Dispose()
            Dim i As Integer
            Dim TableColCount As Integer ' 列数
            Dim TableHeigh As Integer
            Dim TableLoopHeigh As Integer
            Dim TableHeadHeigh As Integer
            Dim LoopInfoNum As Integer
            Dim strFiledCol() As String

            Dim intDigital() As Integer
            Dim CurPriceID As Integer
            Dim CurFeeSortID As Integer
            Dim DtPriceSort As DataTable
            Dim DtMainDetail As DataTable
            Dim blnReportLog As Boolean
            Dim PB As frmReportPB
            PB = New frmReportPB
            Call PB.Show()
            Dim ok As Integer = 1
            Try
                With cell
                    Dim TmpSheetIndex As Short = beginSheetIndex '主要报表页的索引
                    ' 获取表格的属性
                    Call ReportCommon.ReportGetTableProperty(cell, TmpSheetIndex, TableHeigh, TableLoopHeigh, TableColCount, TableHeadHeigh, strFiledCol, intDigital, True)
                    ' The maximum is the count of all price rows, not only the selected ones,
                    ' because the bar advances for skipped rows too.
                    PB.setPB(dtpriceid.Rows.Count, 0) '设置进度条的最大和最小值
                    Dim TmptableLeft As New ArrayList
                    Dim BoolFirst As Boolean = True


                    For Each RowPriceDetail As DataRow In dtpriceid.Rows
                        ' When PBAdd returns True the loop ends, and the blocks already written
                        ' are kept.
                        If PB.PBAdd(1) = True Then
                            Exit For
                        End If
                        CurPriceID = CInt(RowPriceDetail("priceid"))
                        ' IndexOf compares the entries against the Integer priceid, so an entry
                        ' only matches if it holds an Integer of the same value.
                        If List1.Count > 0 AndAlso List1.IndexOf(CurPriceID) < 0 Then Continue For
                        CurFeeSortID = CInt(RowPriceDetail("FeesortId"))
                        Dim Tmptable As New Hashtable
                        Dim ProjPriceAbalyseReport As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                        ProjPriceAbalyseReport.TheModule = Me._module
                        ProjPriceAbalyseReport.FeeSortID = CurFeeSortID
                        ' DtPriceSort (section rows), DtMainDetail (detail rows) and Tmptable
                        ' (section name to GljSort list or fee-type name) are declared outside the
                        ' loop. They get their contents from this call and are read by everything
                        ' below.
                        ProjPriceAbalyseReport.GenPriceReportTable(CurPriceID, DtPriceSort, DtMainDetail, Tmptable)
                        ' Block rows are computed from LoopInfoNum, which this method never
                        ' assigns itself. With TableHeigh 20, TableHeadHeigh 5, TableLoopHeigh 10
                        ' and LoopInfoNum 1, the head is rows 21..25 and the bottom is rows
                        ' 35..40.
                        Call ReportCommon.InsertCopy(cell, TmpSheetIndex, LoopInfoNum, -1, TableHeigh, TableLoopHeigh, TableHeadHeigh, TableColCount, True)
                        ' Runs before ReportFillHeadBotton so that {deunit}, {decode} and
                        ' {decodeandnum} are already replaced when the common filler sees the head
                        ' and bottom cells.
                        Call ReportFillHeadBottonOther(Me._module, cell, TmpSheetIndex, RowPriceDetail, LoopInfoNum * TableHeigh + 1, LoopInfoNum * TableHeigh + TableHeadHeigh, LoopInfoNum * TableHeigh + TableHeadHeigh + TableLoopHeigh, (LoopInfoNum + 1) * TableHeigh)
                        Call ReportCommon.ReportFillHeadBotton(Me._module, cell, TmpSheetIndex, RowPriceDetail, LoopInfoNum * TableHeigh + 1, LoopInfoNum * TableHeigh + TableHeadHeigh, LoopInfoNum * TableHeigh + TableHeadHeigh + TableLoopHeigh, (LoopInfoNum + 1) * TableHeigh)

                        ' In the example, absRow is 25 and ClearArea blanks the loop rows 25..34
                        ' of the copied template before any data is written.
                        Dim absRow As Integer = LoopInfoNum * TableHeigh + TableHeadHeigh
                        .ClearArea(1, absRow, TableColCount, absRow + TableLoopHeigh - 1, TmpSheetIndex, 1)
                        For Each row As DataRow In DtPriceSort.Rows
                            '打印详细信息
                            If row.Item("ISSHOW") = True Then
                                ' A section amount of exactly 100 becomes 0. FillCellData writes
                                ' digit-formatted numbers only when they are above zero, so that
                                ' cell stays empty.
                                If row.Item("AMOUNT") = 100 Then
                                    row.Item("AMOUNT") = 0
                                End If
                                ' A section name missing from Tmptable gives Nothing. Nothing
                                ' falls to Case Else, so the section row is still printed, and it
                                ' equals "" at the check below, so no detail rows follow.
                                Dim tmp As String = Tmptable(row.Item("name"))
                                ' SemiPrice sections get no row of their own; only their detail
                                ' rows are printed. Every other section inserts a row at absRow,
                                ' fills it and moves absRow down one.
                                Select Case tmp
                                    Case ZalbeRex.Static.FetchFeeType.SemiPrice.ToString
                                    Case Else
                                        Call ReportCommon.InsertCopy(cell, TmpSheetIndex, LoopInfoNum, absRow, TableHeigh, TableLoopHeigh, TableHeadHeigh, TableColCount, False)
                                        ReportCommon.FillCellData(cell, TmpSheetIndex, row, absRow, TableColCount, strFiledCol, intDigital)
                                        absRow += 1
                                End Select
                                Dim strVar() As String = Nothing
                                Select Case tmp
                                    Case ZalbeRex.Static.FetchFeeType.SemiPrice.ToString
                                        Dim vartemp As String = row.Item("UserCode")
                                        ' UserCode is split on spaces. The pieces are later
                                        ' assigned in order to the filtered detail rows, so "A B"
                                        ' sets the first two rows and leaves any further rows
                                        ' unchanged.
                                        strVar = vartemp.Split(" "c)

                                End Select

                                ' OtherConstantFees sections and sections with no Tmptable entry
                                ' print no detail rows. Otherwise tmp is placed directly inside
                                ' the "GljSort in (...)" filter.
                                If tmp <> "" And tmp <> ZalbeRex.Static.FetchFeeType.OtherConstantFees.ToString Then
                                    DtMainDetail.DefaultView.RowFilter = "GljSort in (" & tmp & ")"
                                    For i = 0 To DtMainDetail.DefaultView.Count - 1
                                        If tmp = ZalbeRex.Static.FetchFeeType.SemiPrice.ToString() Then
                                            If i < strVar.Length Then
                                                DtMainDetail.DefaultView.Item(i).Row.Item("UserCode") = strVar(i)
                                            End If
                                        End If
                                        ' Detail rows whose own GljSort is OtherConstantFees are
                                        ' skipped, even when the filter list contains other types
                                        ' as well.
                                        If CInt(DtMainDetail.DefaultView.Item(i).Row.Item("GljSort")) <> ZalbeRex.Static.FetchFeeType.OtherConstantFees Then
                                            Call ReportCommon.InsertCopy(cell, TmpSheetIndex, LoopInfoNum, absRow, TableHeigh, TableLoopHeigh, TableHeadHeigh, TableColCount, False)
                                            ' s_List is overwritten on each call, so the final
                                            ' clean-up pass uses the unit and amount column
                                            ' indexes from the last detail row written.
                                            s_List = FillCellData(cell, TmpSheetIndex, DtMainDetail.DefaultView.Item(i).Row, absRow, TableColCount, strFiledCol, intDigital, CurPriceID)
                                            absRow += 1
                                        End If
                                    Next
                                End If
                            End If
                        Next

                        ' The total row is built only while absRow has not passed the original
                        ' last loop row (34 in the example). That is the case when fewer than
                        ' TableLoopHeigh rows were written.
                        If absRow <= LoopInfoNum * TableHeigh + TableHeadHeigh + TableLoopHeigh - 1 Then
                            ' Total defaults to the sheet's column count and is replaced by the
                            ' index of the first field named TOTAL, ignoring brackets and case.
                            Dim Total As Integer = .GetCols(TmpSheetIndex)
                            For k As Integer = 0 To strFiledCol.Length - 1
                                If strFiledCol(k) IsNot Nothing Then
                                    If strFiledCol(k).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                                        Total = k
                                        Exit For
                                    End If
                                End If
                            Next
                            Dim TotalValue As Double = 0
                            ' Scans upward from the second-to-last loop row for a row whose column
                            ' 2 reads 合计 or 单价合计 (spaces ignored). It takes that row's total,
                            ' clears the row, and moves the value to the last loop row. If no such
                            ' row is found, 0 is written.
                            For r As Integer = LoopInfoNum * TableHeigh + TableHeadHeigh + TableLoopHeigh - 2 To LoopInfoNum * TableHeigh + TableHeadHeigh Step -1
                                If .GetCellString(2, r, TmpSheetIndex).Replace(" ", "").Equals("合计") Or .GetCellString(2, r, TmpSheetIndex).Replace(" ", "").Equals("单价合计") Then
                                    TotalValue = .GetCellDouble(Total, r, TmpSheetIndex)
                                    .ClearArea(0, r, .GetCols(TmpSheetIndex), r, TmpSheetIndex, 1)
                                    Exit For
                                End If
                            Next
                            .SetCellDouble(Total, LoopInfoNum * TableHeigh + TableHeadHeigh + TableLoopHeigh - 1, TmpSheetIndex, TotalValue)
                            .SetCellString(2, LoopInfoNum * TableHeigh + TableHeadHeigh + TableLoopHeigh - 1, TmpSheetIndex, "合计")
                        End If
                        absRow += 1
                    Next

                    '清楚量的单位问题
                    For row As Integer = 0 To .GetRows(TmpSheetIndex)
                        If .GetCellString(s_List(0), row, TmpSheetIndex).Trim.Equals("") And .GetCellDouble(s_List(1), row, TmpSheetIndex) = 100 Then
                            .SetCellString(s_List(1), row, TmpSheetIndex, "")
                        End If
                    Next


                End With
                blnReportLog = True
            Catch ex As Exception
                blnReportLog = False
                PB.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            PB.Close()
            PB = Nothing
            ' When LoopInfoNum is above zero, the first TableHeigh rows (the untouched template
            ' block) are deleted, so only the filled copies remain.
            If (LoopInfoNum > 0) Then
                cell.DeleteRow(1, TableHeigh, 0)
            End If

            ' False when the inner Catch was reached.
            Return blnReportLog
        Catch ex As Exception
            ' No Return is reached on this path, so the function gives back the Boolean default,
            ' False.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me._module.UnLockConnection()
        End Try


    End Function
    ''' <summary>
    ''' 向表中插入内容,主要用于{Deunit},{Decode},{Decodeandnum}的替换
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try
            Dim i, j As Integer
            Dim NewValue, OldValue, FindStr As String
            With cell
                ' Visits the head rows, then jumps from RowHeadEnd+1 straight to RowBottonBegin,
                ' so the loop area between them is never touched.
                For i = RowHeadBegin To RowBottonEnd
                    If i = RowHeadEnd + 1 Then
                        i = RowBottonBegin
                    End If
                    For j = 1 To .GetCols(curSheet) - 1
                        NewValue = .GetCellString(j, i, curSheet) & ""
                        OldValue = NewValue
                        ' Only the first {...} pair in a cell is examined, and only when "{" comes
                        ' before "}".
                        If InStr(NewValue, "{", CompareMethod.Binary) > 0 And InStr(NewValue, "}", CompareMethod.Binary) > 0 And InStr(NewValue, "{", CompareMethod.Binary) < InStr(NewValue, "}", CompareMethod.Binary) Then
                            ' For "单位:{deunit}", "{" is at position 4 and "}" at position 11, so
                            ' Substring(3, 8) gives "{deunit}".
                            FindStr = NewValue.Substring(InStr(NewValue, "{", CompareMethod.Binary) - 1, InStr(NewValue, "}", CompareMethod.Binary) - InStr(NewValue, "{", CompareMethod.Binary) + 1)
                            If FindStr.ToUpper() = "{deunit}".ToUpper Then
                                ' The column name is the text inside the braces, matched without
                                ' regard to case. Every occurrence of the placeholder in the cell
                                ' is replaced by that column's value.
                                NewValue = Replace(NewValue, FindStr, dtRow(FindStr.Substring(1, FindStr.Length - 2)), 1, -1, CompareMethod.Binary)
                            ElseIf FindStr.ToUpper = "{DECODE}" Then
                                Dim dt As DataTable
                                Dim value As String = ""
                                Dim strSql As String
                                Dim strFindCode As String
                                Dim dr As DataRow
                                ' Lists the rations linked to this price. {DECODE} becomes their
                                ' trimmed codes joined by commas, for example "A1,A2". With no
                                ' rations it becomes an empty string.
                                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                dt = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                                For Each dr In dt.Rows
                                    strFindCode = Trim(dr(0))
                                    value = value & "," & strFindCode
                                Next
                                If value.Length > 0 Then
                                    ' Drops the leading comma that the loop puts before the first
                                    ' code.
                                    value = Right(value, value.Length - 1)
                                End If

                                NewValue = Replace(NewValue, FindStr, value, 1, -1, CompareMethod.Binary)
                            ElseIf FindStr.ToUpper = "{DECODEANDNUM}" Then
                                Dim dt As DataTable
                                Dim value As String = ""
                                Dim strSql As String
                                Dim strFindCode As String
                                Dim dr As DataRow
                                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                dt = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                                For Each dr In dt.Rows
                                    strFindCode = Trim(dr(0))
                                    ' Each entry is code*amount, with the amount read through Val,
                                    ' for example "A1*2.5,A2*1".
                                    value = value & "," & strFindCode & "*" & Val(Trim(dr(1) & ""))
                                Next
                                If value.Length > 0 Then
                                    value = Right(value, value.Length - 1)
                                End If
                                NewValue = Replace(NewValue, FindStr, value, 1, -1, CompareMethod.Binary)
                            End If
                        End If
                        ' A cell is written back only when a replacement changed it.
                        If OldValue <> NewValue Then
                            .SetCellString(j, i, curSheet, NewValue)
                        End If
                    Next
                Next
            End With

        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' 用来填充cell单元格的数据
    ''' </summary>
    ''' <param name="cell">cell控件</param>
    ''' <param name="curSheet">当前sheet</param>
    ''' <param name="DtRow">DataRow行</param>
    ''' <param name="curRow">cell当前行</param>
    ''' <param name="ColCount">cell列</param>
    ''' <param name="strFiled">数据库字段名数组</param>
    ''' <param name="intNumDigital">数据库字段精度数组</param>
    ''' <param name="PriceID">单价id</param>
    ''' <returns>用来返回cell中单价和量的列索引的数组</returns>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()
        ' Index 0 receives the "unit" column and index 1 the "amount" column. Each stays -1 when
        ' no such field exists, and a later match overwrites an earlier one.
        Dim retarr(2) As Integer
        retarr(0) = -1
        retarr(1) = -1
        Try
            With cell
                Dim strName As String
                Dim i As Integer
                Dim strValue As String            'cell中的数据

                ' Columns run 1..ColCount inclusive, so strFiled and intNumDigital need at least
                ' ColCount+1 entries.
                For i = 1 To ColCount
                    ' Field names are stored in brackets, such as "[unit]". Names of two
                    ' characters or fewer are ignored, and the brackets are stripped from the
                    ' rest.
                    If strFiled(i).Length > 2 Then
                        strName = strFiled(i).Substring(1, strFiled(i).Length - 2)
                        If strName = "unit" Then retarr(0) = i
                        If strName = "amount" Then retarr(1) = i
                        If strName = "memo" Then
                            If dtMemo Is Nothing Then
                                Dim str As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , (select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine  union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, str).Tables(0)
                            End If
                            ' Single quotes in the name are doubled for the filter expression, so
                            ' a'b becomes a''b. Only the first matching memo is written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & CStr(PriceID) & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(i, curRow, curSheet, dtMemo.DefaultView.Item(0).Row("memo"))
                            End If

                        ElseIf DtRow.Table.Columns.Contains(strName) AndAlso DtRow.Item(strName) IsNot DBNull.Value Then
                            ' Numeric values with a digit count above zero are written only when
                            ' positive, so zero and negative values leave the cell blank.
                            If IsNumeric(DtRow(strName)) And intNumDigital(i) > 0 Then
                                If DtRow(strName) > 0 Then
                                    Dim decTmp As Decimal = CDec(DtRow.Item(strName))
                                    Dim strFormat As String = New String("0"c, intNumDigital(i))
                                    ' Rounds through a format string. With 2 digits, 3.14159
                                    ' becomes "3.14" and is converted back to Decimal 3.14.
                                    decTmp = Format(decTmp, "#." & strFormat)
                                    .SetCellDouble(i, curRow, curSheet, decTmp)
                                End If
                            Else
                                ' Text values, and numbers whose digit count is 0, are written as
                                ' strings.
                                strValue = DtRow.Item(strName)
                                .SetCellString(i, curRow, curSheet, strValue)
                            End If

                        End If
                    End If
                Next

            End With
        Catch ex As Exception
        End Try
        Return retarr
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean

    End Function


End Class

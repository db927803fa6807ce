' Builds the installation-work unit price analysis report in a Cell spreadsheet control.
' WriteWorkSheet reads a saved display option, asking for one through SetReportFormat if none is
' stored. It then runs PR_Report_ProjPrice and lets the user choose price items. For each chosen
' item it copies a template block and fills its header and footer with ReportFillHeadBottonOther
' and the ReportCommon helpers. It writes the analysis rows through FillCellData, which returns
' the unit and amount column positions used by a last clean-up pass. The project connection stays
' locked for the whole run.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports VbLibrary
Imports VbLibrary.DataLayer
Imports system.Data
Imports Static_obj = ZalbeRex.[Static]
Public Class ReportProjPrice
    Inherits ReportBase
    ''' <summary>
    ''' Cache of ration-detail memos. WriteWorkSheet resets it to Nothing, so each run queries it at
    ''' most once, when FillCellData first meets a memo column.
    ''' </summary>
    Private dtMemo As DataTable
    Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    ''' <summary>
    '''     报表名称
    ''' </summary>
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.12、安装工程单价分析表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    ''' <summary>
    '''     报表模板文件名称
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            ' ReportGetTableProperty in WriteWorkSheet reads the block layout from this template.
            Return "概算附件附表_安装工程单价分析表_1.cll"
        End Get
    End Property
    ''' <summary>
    '''     写电子表格
    ''' </summary>
    ''' <param name="cell">电子表格指针</param>
    ''' <param name="beginSheetIndex">开始表格编号</param>
    ''' <param name="endSheetIndex">截至表格编号</param>
    ''' <returns></returns>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        ' The outer Try ensures Finally always unlocks the connection. When this level catches an
        ' exception, the function returns its default value, False.
        Try
            _module.LockConnection()
            ' Receives the unit and amount column indexes from the most recent FillCellData call.
            ' It stays all zeros if no component row was written.
            Dim ColPrice(2) As Integer '单位列，消耗量列
            dtMemo = Nothing
            Dim j As Integer
            Dim RowH As Integer, ColCount As Integer
            Dim RowTail As Integer, ColHead As Integer, ColFiled() As String, ColNumDigit() As Integer
            Dim RowCount As Integer
            Dim jj As Integer, obj As Object, ViewType As Short, ReNum As Short

            Dim BegSheet As Short, Result As Boolean
            Dim Total As Double

            Dim ExeclText As String
            Dim prjdt As DataTable, frmTemp As frmReportPriceSel, TempList As ArrayList
            Dim bt As frmReportPB, z As Integer, AllSelectNum As Integer
            Dim dtPriceAbalyse As DataTable, FeeSortID As Integer, PriceID As Integer
            Dim dtNCRate As DataTable


            ' The saved option is the bit value built by SetReportFormat: 1 for CheckBox1, 2 for
            ' CheckBox2, 3 for both.
            obj = Me.LoadOption

            ' With no saved option, the format dialog is shown with Cancel disabled, so a value
            ' exists when the option is read again.
            If obj Is Nothing Then
                Me.SetReportFormat()
                obj = Me.LoadOption()
            End If
            ' A saved 0 (both boxes cleared) matches no case, so ViewType stays 0. ViewType is the
            ' first argument passed to the procedure.
            Select Case CShort(obj)
                Case 1
                    ViewType = 1
                Case 2
                    ReNum = 1
                Case 3
                    ViewType = 1
                    ReNum = 1
            End Select

            ExeclText = " exec PR_Report_ProjPrice  " & ViewType & ",'',2"
            ' The first result table supplies one row per price item, with priceid, FeesortId and
            ' the fields used by the header and footer fillers.
            prjdt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, ExeclText).Tables(0)
            frmTemp = New frmReportPriceSel(prjdt)
            frmTemp.ShowDialog()
            TempList = frmTemp._selected
            frmTemp.Dispose()
            bt = New frmReportPB
            ' The progress form lets the user stop the loop: PBAdd returning True exits it, and
            ' blocks already written are kept.
            bt.Show()
            Try

                BegSheet = beginSheetIndex
                ' Fills RowH (block height), ColHead, RowTail, ColCount, the per-column field
                ' names and the decimal digits by reference. All later row arithmetic depends on
                ' these values.
                ReportCommon.ReportGetTableProperty(cell, BegSheet, RowH, RowTail, ColCount, ColHead, ColFiled, ColNumDigit, True)
                'END 获取标题和尾巴行,确定好了列...
                bt.setPB(prjdt.Rows.Count, 0)
                For Each prjRow As DataRow In prjdt.Rows
                    If bt.PBAdd(1) Then
                        Exit For
                    End If
                    PriceID = CInt(prjRow("priceid"))
                    ' An empty selection means no filter, so every item from the procedure is
                    ' printed.
                    If TempList.Count > 0 Then
                        If TempList.IndexOf(PriceID) < 0 Then Continue For
                    End If
                    Dim htMaterialDec As New Hashtable
                    '更新价格分析表 begin
                    FeeSortID = CInt(prjRow("FeesortId")) '获取专业
                    Dim PriceAbalyseReport As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                    PriceAbalyseReport.TheModule = _module
                    PriceAbalyseReport.FeeSortID = FeeSortID
                    'get PriceAbalyse Table
                    PriceAbalyseReport.GenPriceReportTable(PriceID, dtPriceAbalyse, dtNCRate, htMaterialDec) '获取单价构成的两个表
                    '更新价格分析表 end

                    ReportCommon.InsertCopy(cell, BegSheet, AllSelectNum, -1, RowH, RowTail, ColHead, ColCount, True)
                    '填表头表尾
                    ReportFillHeadBottonOther(_module, cell, BegSheet, prjRow, AllSelectNum * RowH + 1, AllSelectNum * RowH + ColHead, AllSelectNum * RowH + ColHead + RowTail, (AllSelectNum + 1) * RowH)
                    ' Example: with RowH=20, ColHead=5, RowTail=12 and AllSelectNum=0, header rows
                    ' run 1–5 and footer rows 17–20. The body clear below covers rows 5–16. The
                    ' extra placeholders are handled before the common filler runs.
                    ReportCommon.ReportFillHeadBotton(_module, cell, BegSheet, prjRow, AllSelectNum * RowH + 1, AllSelectNum * RowH + ColHead, AllSelectNum * RowH + ColHead + RowTail, (AllSelectNum + 1) * RowH)
                    RowCount = AllSelectNum * RowH + ColHead
                    '清空这个脚标的所有行
                    cell.ClearArea(1, RowCount, ColCount, RowCount + RowTail - 1, BegSheet, 1)

                    For Each dtRowITem As DataRow In dtPriceAbalyse.Rows
                        ' Rows not flagged for display are skipped together with their component
                        ' rows.
                        If dtRowITem("ISSHOW") <> True Then
                            Continue For
                        End If
                        If dtRowITem("AMOUNT") = 100 Then '有些等于零的数据可从后台抽回来的时候是100 
                            dtRowITem("AMOUNT") = 0
                        End If

                        Dim strType As String, strFeeType() As String
                        ' strType is empty when the name is not in htMaterialDec. In that case
                        ' only the row itself is written.
                        strType = htMaterialDec(dtRowITem("name"))
                        ' Semi-price rows are not printed themselves; only their components are.
                        ' Each component gets the next space-separated code from the row's
                        ' UserCode. For example, UserCode "A B" gives "A" to the first component
                        ' and "B" to the second, and any further component keeps its own code.
                        If strType <> Static_obj.FetchFeeType.SemiPrice.ToString Then
                            ReportCommon.InsertCopy(cell, BegSheet, AllSelectNum, RowCount, RowH, RowTail, ColHead, ColCount, False)
                            ReportCommon.FillCellData(cell, BegSheet, dtRowITem, RowCount, ColCount, ColFiled, ColNumDigit)
                            RowCount = RowCount + 1
                        End If
                        strFeeType = Nothing
                        If strType = Static_obj.FetchFeeType.SemiPrice.ToString Then
                            strFeeType = CStr(dtRowITem("UserCode")).Split(" "c)
                        End If

                        If strType <> "" And strType <> Static_obj.FetchFeeType.OtherConstantFees.ToString Then

                            ' strType is placed inside the IN list of the view filter, so it must
                            ' read as one or more comma-separated filter values.
                            dtNCRate.DefaultView.RowFilter = "GljSort in (" & strType & ")"
                            For z = 0 To dtNCRate.DefaultView.Count - 1
                                If strType = Static_obj.FetchFeeType.SemiPrice.ToString AndAlso z < strFeeType.Length Then
                                    dtNCRate.DefaultView(z).Row("UserCode") = strFeeType(z)
                                End If

                                ReportCommon.InsertCopy(cell, BegSheet, AllSelectNum, RowCount, RowH, RowTail, ColHead, ColCount, False)
                                ' Each call overwrites ColPrice, so the last written component
                                ' decides the columns used in the final pass.
                                ColPrice = FillCellData(cell, BegSheet, dtNCRate.DefaultView(z).Row, RowCount, ColCount, ColFiled, ColNumDigit, PriceID)
                                RowCount = RowCount + 1
                            Next
                        End If
                    Next
                    ' Runs only when the rows written did not pass the last body row. The total
                    ' row is then moved to that last body row.
                    If RowCount <= AllSelectNum * RowH + ColHead + RowTail - 1 Then
                        ' If no column's field is TOTAL, jj keeps the column count.
                        jj = cell.GetCols(BegSheet)
                        For j = 0 To ColFiled.Length - 1
                            If Not ColFiled(j) Is Nothing Then
                                If ColFiled(j).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                                    jj = j
                                    Exit For
                                End If
                            End If
                        Next
                        Total = 0
                        '总价行定义在ColHead + RowTail - 1
                        For j = AllSelectNum * RowH + ColHead + RowTail - 2 To AllSelectNum * RowH + ColHead Step -1
                            ' Scans upward from the second-to-last body row for a label in column
                            ' 2 of 合计 or 单价合计, ignoring spaces. The first match found reads the
                            ' total and clears that row. If nothing matches, Total stays 0.
                            If cell.GetCellString(2, j, BegSheet).Replace(" ", "").Equals("合计") Or cell.GetCellString(2, j, BegSheet).Replace(" ", "").Equals("单价合计") Then
                                Total = cell.GetCellDouble(jj, j, BegSheet)
                                cell.ClearArea(0, j, cell.GetCols(BegSheet), j, BegSheet, 1)
                                Exit For
                            End If
                        Next
                        cell.SetCellDouble(jj, AllSelectNum * RowH + ColHead + RowTail - 1, BegSheet, Total)
                        cell.SetCellString(2, AllSelectNum * RowH + ColHead + RowTail - 1, BegSheet, "合计")

                    End If
                    RowCount = RowCount + 1
                Next

                ' Final pass over every row, including the row numbered GetRows. A row with a
                ' blank unit cell and an amount of exactly 100 gets its amount cleared.
                For jj = 0 To cell.GetRows(BegSheet)
                    If cell.GetCellString(ColPrice(0), jj, BegSheet).Trim.Equals("") And cell.GetCellDouble(ColPrice(1), jj, BegSheet) = 100 Then
                        cell.SetCellString(ColPrice(1), jj, BegSheet, "")
                    End If
                Next

            Catch ex As Exception
                ' Errors while filling close the progress form and return False. Rows already
                ' written stay in the sheet.
                bt.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
            ' Once any block has been added, the first RowH rows of sheet 0 are deleted.
            If AllSelectNum > 0 Then
                cell.DeleteRow(1, RowH, 0)

            End If
            Result = True
            bt.Close()
            bt = Nothing
            Return Result
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try
    End Function
    ''' <summary>
    ''' True marks this report as having format options, which SetReportFormat provides.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides Function SetReportFormat() As Boolean
        Dim obj As Object = Me.LoadOption
        Dim a As New frmReportProjPrice
        With a
            ' With nothing stored, the dialog starts with the first choice set and Cancel
            ' disabled, which forces a choice.
            If obj Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False
            Else
                Select Case CShort(obj)
                    Case 1
                        .blnReport = True
                    Case 2
                        .blnDEunit = True
                    Case 3
                        .blnReport = True
                        .blnDEunit = True
                    ' Unknown stored values are shown as option 1.
                    Case Else
                        .blnReport = True
                End Select
            End If
        End With
        a.loadSet()
        a.ShowDialog()
        ' Encodes the choices as bits: CheckBox1 adds 1 and CheckBox2 adds 2, so both checked
        ' gives 3. WriteWorkSheet's Select Case reads the same encoding.
        Dim b As Short = 0
        If a.CheckBox1.Checked Then
            b = 1
        End If
        If a.CheckBox2.Checked Then
            b = b + 2
        End If
        a.Dispose()
        ' Saves only when nothing was stored or the value changed. The function returns True only
        ' in that case.
        If obj Is Nothing OrElse Not obj.Equals(b) Then
            Me.SaveOption(b)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Replaces {deunit}, {DECODE} and {DECODEANDNUM} placeholders in the header and footer rows of
    ''' one block. Errors are swallowed, and the function returns Nothing.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        '填表头
        Dim i As Integer, j As Integer, strCon As String, strFiled As String, StrCell As String
        Try

            Dim strOld As String, dtList As DataTable
            Dim strDecode As String = ""
            Dim dtList1 As DataTable

            Dim strList As String, strList1 As String, strTemp As String
            Dim strDecodeNum As String = ""
            ' After the last header row, i jumps to RowBottonBegin, so body rows are never
            ' scanned.
            For i = RowHeadBegin To RowBottonEnd
                If i = RowHeadEnd + 1 Then
                    i = RowBottonBegin
                End If
                For j = 1 To cell.GetCols(curSheet) - 1 '主要为了鲁棒性
                    StrCell = CStr(cell.GetCellString(j, i, curSheet) & "")
                    strCon = StrCell
                    ' Only the first {…} pair in a cell is examined. Any other placeholder is left
                    ' unchanged for ReportCommon.ReportFillHeadBotton.
                    If InStr(StrCell, "{") > 0 And InStr(StrCell, "}") > 0 And InStr(StrCell, "{") < InStr(StrCell, "}") Then
                        '对于{}的直接替换
                        strFiled = StrCell.Substring(InStr(StrCell, "{") - 1, InStr(StrCell, "}") - InStr(StrCell, "{") + 1)
                        ' {deunit}, {DECODE} and {DECODEANDNUM} match in any case.
                        If strFiled.ToUpper = "{deunit}".ToUpper Then
                            ' The text inside the braces, in the case written in the cell, is used
                            ' as the column name of dtRow.
                            StrCell = Replace(StrCell, strFiled, dtRow(strFiled.Substring(1, strFiled.Length - 2)))
                        ElseIf strFiled.ToUpper = "{DECODE}" Then
                            ' Produces the item's ration codes joined by commas, for example
                            ' "A1,B2". Right drops the leading comma.
                            strOld = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                            dtList = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strOld).Tables(0)
                            strDecode = ""
                            For Each dtraderRow As DataRow In dtList.Rows
                                strTemp = Trim(dtraderRow(0))
                                strDecode = strDecode & "," & strTemp
                            Next
                            If strDecode.Length > 0 Then
                                strDecode = Microsoft.VisualBasic.Right(strDecode, strDecode.Length - 1)
                            End If

                            StrCell = Replace(StrCell, strFiled, strDecode)
                        ElseIf strFiled.ToUpper = "{DECODEANDNUM}" Then
                            strList = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                            dtList1 = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strList).Tables(0)
                            strDecodeNum = ""
                            For Each dtraderRow As DataRow In dtList1.Rows
                                strList1 = Trim(dtraderRow(0))
                                ' Each entry is code*amount, for example "A1*2,B2*0.5". Val turns
                                ' a blank amount into 0.
                                strDecodeNum = strDecodeNum & "," & strList1 & "*" & CStr(Val(Trim(dtraderRow(1) & "")))
                            Next
                            If strDecodeNum.Length > 0 Then
                                strDecodeNum = Microsoft.VisualBasic.Right(strDecodeNum, strDecodeNum.Length - 1)
                            End If
                            StrCell = Replace(StrCell, strFiled, strDecodeNum)
                        End If
                    End If
                    ' A cell is written only when its text changed.
                    If strCon <> StrCell Then
                        cell.SetCellString(j, i, curSheet, StrCell)
                    End If
                Next
            Next
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Writes one data row. Each column's bracketed field name is mapped to a column of DtRow or to
    ''' the memo cache. Returns the unit and amount column indexes.
    ''' </summary>
    Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()
        Dim ColPriceType(2) As Integer, TypeField As String
        ColPriceType(0) = -1 '单位
        ColPriceType(1) = -1 '消耗量
        Dim j As Integer, numValue As Decimal, rstr As String
        Dim sql As String
        Try

            With cell
                For j = 1 To ColCount
                    ' Field names carry one enclosing character on each side; names of two
                    ' characters or fewer are ignored.
                    If strFiled(j).Length > 2 Then
                        TypeField = strFiled(j).Substring(1, strFiled(j).Length - 2)
                        ' The "unit" and "amount" matches are case-sensitive.
                        If TypeField = "unit" Then
                            ColPriceType(0) = j
                        End If
                        If TypeField = "amount" Then
                            ColPriceType(1) = j
                        End If
                        If TypeField = "memo" Then
                            '取备注
                            If dtMemo Is Nothing Then
                                sql = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , (select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine  union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
                            End If
                            ' Single quotes in the name are doubled so the filter literal stays
                            ' valid. The first matching memo is written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & CStr(DtRow("name") & "").Replace("'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(j, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                            End If
                        Else
                            ' Fields that are missing or DBNull leave the cell unchanged.
                            If DtRow.Table.Columns.Contains(TypeField) AndAlso DtRow(TypeField) IsNot DBNull.Value Then
                                '如果是数字
                                If IsNumeric(DtRow(TypeField)) And intNumDigital(j) > 0 Then
                                    '将数字处理成intNumDigital(j)个小数
                                    If DtRow(TypeField) > 0 Then
                                        ' With digits set, only positive numbers are written, so
                                        ' zero or negative values leave the cell blank. Example:
                                        ' 12.3456 with 2 digits is formatted with "#.00" as
                                        ' "12.35" and stored as 12.35.
                                        numValue = DtRow(TypeField)
                                        rstr = New String("0"c, intNumDigital(j))
                                        numValue = Format(numValue, "#." & rstr)
                                        .SetCellDouble(j, curRow, curSheet, CDbl(numValue))
                                    End If
                                Else
                                    ' Non-numeric values, and numeric values in columns with 0
                                    ' digits, are written as text.
                                    rstr = DtRow(TypeField)
                                    .SetCellString(j, curRow, curSheet, rstr)
                                End If
                            End If
                        End If
                    End If
                Next

            End With
        Catch ex As Exception
        End Try
        ' Index -1 means the column was not found. An exception partway through keeps whatever
        ' indexes were found before it.
        FillCellData = ColPriceType
    End Function


End Class

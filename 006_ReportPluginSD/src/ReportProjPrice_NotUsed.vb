' Builds a unit-price analysis sheet in a cell grid control, one block per project price.
' WriteWorkSheet first queries prices with pricesort 1 that are absent from ProjTable and lets the
' user narrow them in a selection dialog. For each remaining price it copies a template block and
' fills the header and footer placeholders, first through ReportFillHeadBottonOther and then
' through ReportCommon. It then writes the shown detail items and their expanded sub-items through
' the instance FillCellData. FillCellData caches memo text in the dtMemo field, which
' WriteWorkSheet clears at the start of each run. The module connection stays locked for the whole
' run and is released in the outer Finally, and a progress form lets the user stop the loop early.
Imports VbLibrary.DataLayer
Imports System.Data
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports ZalbeRex.Static
Public Class ReportProjPrice_NotUsed
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase
    ''' <summary>
    ''' Memo rows keyed by price id and item name. FillCellData loads them on first need, and
    ''' WriteWorkSheet resets the field so each run reads them again.
    ''' </summary>
    Dim dtMemo As DataTable
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.15、建筑工程单价分析表(未使用)"
        End Get
    End Property


    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property


    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_建筑工程单价分析表_1.cll"
        End Get
    End Property
    ''' <summary>
    ''' Returns True only when the fill loop ends without an exception. Errors inside the fill show
    ''' a message and return False; errors raised elsewhere show a message and leave the function's
    ''' default False. Only beginSheetIndex is read.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            Try
                ' The lock lasts until the outer Finally, so the queries here and those issued by
                ' ReportFillHeadBottonOther and FillCellData all run while it is held.
                _module.LockConnection()
                Dim arr As ArrayList
                Dim headRows As Integer, headCols As Integer, bodyRows As Integer, _
              bodyCols As Integer, strFields() As String, intNumDigitals() As Integer
                ' Replaced by every FillCellData call. After the loop it holds the unit and amount
                ' column indexes from the last sub-item row written, which the final blank-row
                ' pass relies on.
                Dim intColListToCal() As Integer = New Integer(2) {}
                Dim tableIndex As Integer
                Dim currSheet As Short
                Dim rowNum As Integer

                dtMemo = Nothing

                Dim SQL As String
                ' The constant code and amount columns, and deunit copied from unit, give each
                ' price row the fields that the header and footer placeholders look up.
                SQL = " SELECT pricecode,priceid,feesortID,''as code,name,unit,0 as amount, price,constructplan,unit as deunit from ProjPrice where priceid not in(select priceid from ProjTable)  and pricesort=1 order by pricesort,smallorder"
                Dim dtPrices As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, SQL).Tables(0)

                '选择条件

                Dim frmSel As New frmReportPriceSel(dtPrices)
                frmSel.ShowDialog()
                ' Holds the chosen priceids. An empty list means no filtering, so every price is
                ' printed.
                arr = frmSel._selected
                frmSel.Dispose()

                Dim pb As New frmReportPB
                pb.Show()
                Dim curRow As Integer
                Dim PriceID As Integer
                rowNum = 1  ''累加统一行号方便查找
                Try
                    With cell
                        ' The 1 - 1 offset leaves currSheet equal to beginSheetIndex.
                        currSheet = 1 - 1 + beginSheetIndex
                        ' The values read here become block geometry below. A block starts at
                        ' tableIndex*headRows+1, its header ends bodyRows rows in, and its footer
                        ' starts headCols rows later. For example, with headRows 20, bodyRows 4,
                        ' headCols 15 and tableIndex 1, the header is rows 21..24 and the footer
                        ' is rows 39..40.
                        ReportCommon.ReportGetTableProperty(cell, currSheet, headRows, headCols, bodyCols, bodyRows, strFields, intNumDigitals, True)

                        ' The bar counts every price, including those the selection later skips.
                        pb.setPB(dtPrices.Rows.Count, 0)
                        For Each dtRow As DataRow In dtPrices.Rows
                            ' A True result stops the loop. Blocks already written stay, and the
                            ' function still returns True.
                            If pb.PBAdd(1) Then
                                Exit For
                            End If
                            PriceID = dtRow("priceid")
                            ''按照最后一级判断
                            If arr.Count > 0 Then
                                ' ArrayList.IndexOf compares with Equals on boxed values, so a
                                ' match needs the list entries to be Integer like PriceID.
                                If arr.IndexOf(PriceID) < 0 Then
                                    Continue For
                                End If
                            End If
                            '解析出本单价的所有明细
                            Dim hs As New Hashtable
                            Dim FeeSortID As Integer = dtRow("FeesortId")
                            Dim pa As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                            pa.TheModule = _module
                            pa.FeeSortID = FeeSortID
                            Dim dtmas As DataTable, dtgljs As DataTable
                            ' Fills dtmas with the main item rows, dtgljs with the sub-item rows,
                            ' and hs with a map from item name to fee-type name. pa must have
                            ' TheModule and FeeSortID set first.
                            pa.GenPriceReportTable(PriceID, dtmas, dtgljs, hs)

                            '切换为行为单位增加表格，因为本表格过长.

                            ReportCommon.InsertCopy(cell, currSheet, tableIndex, -1, headRows, headCols, bodyRows, bodyCols, True)
                            '填写标题和底部
                            ReportFillHeadBottonOther(_module, cell, currSheet, dtRow, (tableIndex) * headRows + 1, (tableIndex) * headRows + bodyRows, (tableIndex) * headRows + bodyRows + headCols, (tableIndex + 1) * headRows)
                            '填写标题和底部
                            ReportCommon.ReportFillHeadBotton(_module, cell, currSheet, dtRow, (tableIndex) * headRows + 1, (tableIndex) * headRows + bodyRows, (tableIndex) * headRows + bodyRows + headCols, (tableIndex + 1) * headRows)
                            ' Detail rows start at the last header row. The ClearArea call blanks
                            ' headCols rows from there across the body columns, which empties the
                            ' body between header and footer.
                            curRow = tableIndex * headRows + bodyRows
                            cell.ClearArea(1, curRow, bodyCols, curRow + headCols - 1, CType(currSheet, Short), 1)


                            '开始填写明细
                            For Each gljrow As DataRow In dtmas.Rows
                                ' Rows whose ISSHOW is not True are skipped entirely, with no line
                                ' and no sub-items.
                                If gljrow("ISSHOW") = True Then
                                    ' An amount of exactly 100 is printed as 0. The final pass of
                                    ' WriteWorkSheet also blanks 100s in the amount column on rows
                                    ' with an empty unit.
                                    If gljrow("AMOUNT") = 100 Then
                                        gljrow("AMOUNT") = 0
                                    End If
                                    ' A name missing from hs yields Nothing. In VB string
                                    ' comparison Nothing equals "", so such rows fall into the
                                    ' skip case further down.
                                    Dim gljType As String = hs.Item(gljrow.Item("name"))
                                    Select Case gljType
                                        ' Semi-finished items get no line of their own; only their
                                        ' sub-items are printed.
                                        Case FetchFeeType.SemiPrice.ToString
                                        Case Else
                                            ReportCommon.InsertCopy(cell, currSheet, tableIndex, curRow, headRows, headCols, bodyRows, bodyCols, False)
                                            '填写明细不包括半成品
                                            ReportCommon.FillCellData(cell, currSheet, gljrow, curRow, bodyCols, strFields, intNumDigitals)
                                            curRow += 1
                                    End Select

                                    '添加半成品

                                    Dim sArr() As String = Nothing
                                    Select Case gljType
                                        Case FetchFeeType.SemiPrice.ToString
                                            ' UserCode holds space-separated codes. The i-th code
                                            ' is later assigned to the i-th filtered sub-item row.
                                            Dim sGLJs As String = gljrow.Item("UserCode")
                                            sArr = sGLJs.Split(" "c)
                                    End Select
                                    Select Case gljType
                                        ' Types without sub-items (empty, missing or
                                        ' OtherConstantFees) go straight to the next main row once
                                        ' their own line is written.
                                        Case "", FetchFeeType.OtherConstantFees.ToString
                                            Continue For
                                    End Select

                                    ' The filter limits the default view to rows of this fee type.
                                    ' Item(i) below indexes that filtered view, not the underlying
                                    ' table.
                                    dtgljs.DefaultView.RowFilter = "GljSort in (" & gljType & ")"
                                    Dim iCount As Integer = dtgljs.DefaultView.Count
                                    For i As Integer = 0 To iCount - 1
                                        Select Case gljType
                                            Case FetchFeeType.SemiPrice.ToString
                                                ' When there are fewer codes than sub-item rows, the
                                                ' extra rows keep their existing UserCode.
                                                If i < sArr.Length Then
                                                    dtgljs.DefaultView.Item(i).Row("UserCode") = sArr(i)
                                                End If
                                        End Select

                                        ReportCommon.InsertCopy(cell, currSheet, tableIndex, curRow, headRows, headCols, bodyRows, bodyCols, False)
                                        ' Calls this class's FillCellData, which also fills memo
                                        ' cells and returns the unit and amount column positions.
                                        intColListToCal = FillCellData(cell, currSheet, dtgljs.DefaultView.Item(i).Row, curRow, bodyCols, strFields, intNumDigitals, PriceID)
                                        curRow += 1
                                    Next


                                End If
                            Next
                            ''处理合计把所有的查找到 = 0，求和一下最后一个
                            ''并将100的数量赋值为0  
                            If curRow <= tableIndex * headRows + bodyRows + headCols - 1 Then
                                ' Stays at the column count when no template field is named TOTAL.
                                Dim totalCol As Integer = cell.GetCols(currSheet)
                                For iCol As Integer = 0 To strFields.Length - 1
                                    If strFields(iCol) IsNot Nothing Then
                                        ' Template fields look like [total]. The brackets are
                                        ' removed and the name is compared without regard to case.
                                        If strFields(iCol).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                                            totalCol = iCol
                                            Exit For
                                        End If
                                    End If
                                Next
                                Dim totalValue As Double = 0
                                ' Scans upward from two rows above the footer to the last header
                                ' row, so the lowest row labelled 合计 or 单价合计 in column 2 wins.
                                For iRow As Integer = tableIndex * headRows + bodyRows + headCols - 2 To tableIndex * headRows + bodyRows Step -1
                                    If cell.GetCellString(2, iRow, currSheet).Replace(" ", "").Equals("合计") Or cell.GetCellString(2, iRow, currSheet).Replace(" ", "").Equals("单价合计") Then
                                        totalValue = cell.GetCellDouble(totalCol, iRow, currSheet)
                                        ' The found row is cleared so the total appears only once,
                                        ' in the row written below.
                                        cell.ClearArea(0, iRow, cell.GetCols(currSheet), iRow, currSheet, 1)
                                        Exit For
                                    End If
                                Next iRow
                                cell.SetCellDouble(totalCol, tableIndex * headRows + bodyRows + headCols - 1, currSheet, totalValue)
                                cell.SetCellString(2, tableIndex * headRows + bodyRows + headCols - 1, currSheet, "合计")
                            End If

                            curRow = curRow + 1
                        Next

                        '最后处理人材机的空行
                        For iRow As Integer = 0 To cell.GetRows(currSheet)
                            If cell.GetCellString(intColListToCal(0), iRow, currSheet).Trim.Equals("") And cell.GetCellDouble(intColListToCal(1), iRow, currSheet) = 100 Then
                                cell.SetCellString(intColListToCal(1), iRow, currSheet, "")
                            End If
                        Next

                    End With
                Catch ex As Exception
                    ' Closes the progress form and returns False. The outer Finally still unlocks
                    ' the connection.
                    pb.Close()
                    MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                Finally
                    '最后处理数量-减去一行,统一删掉
                End Try


                If tableIndex > 0 Then

                    ' Once at least one block exists, headRows rows starting at row 1 are deleted
                    ' on sheet 0, which is one block's height from the top.
                    cell.DeleteRow(1, headRows, 0)
                End If
                ' Reached only when the fill loop finished without an error.
                WriteWorkSheet = True
                pb.Close()
                pb = Nothing
            Catch ex As Exception
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Finally
            _module.UnLockConnection()
        End Try
    End Function


    ''' <summary>
    ''' No extra formatting pass is requested, and SetReportFormat below does nothing but return
    ''' True.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Replaces the {deunit}, {DECODE} and {DECODEANDNUM} placeholders in one block's header and
    ''' footer rows. Other placeholders are left as they are for ReportCommon.ReportFillHeadBotton,
    ''' which WriteWorkSheet calls next.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try
            Dim row As Integer, col As Integer, s As String, s1 As String, sField As String
            With cell
                For row = RowHeadBegin To RowBottonEnd
                    ' Jumps over the body. With header rows 21..24 and footer rows 39..40, the
                    ' rows visited are 21, 22, 23, 24, 39 and 40.
                    If row = RowHeadEnd + 1 Then
                        row = RowBottonBegin
                    End If
                    ' Column 0 and the last column are never examined.
                    For col = 1 To .GetCols(curSheet) - 1
                        s = .GetCellString(col, row, curSheet) & ""
                        s1 = s
                        ' Only the first brace pair in a cell is handled, so a second placeholder
                        ' in the same cell stays untouched here.
                        If InStr(s, "{") > 0 And InStr(s, "}") > 0 And InStr(s, "{") < InStr(s, "}") Then
                            ' InStr is 1-based and Substring is 0-based, hence the -1. For "Unit:
                            ' {deunit}", "{" is at 7 and "}" at 14, so Substring(6, 8) gives
                            ' "{deunit}".
                            sField = s.Substring(InStr(s, "{") - 1, InStr(s, "}") - InStr(s, "{") + 1)
                            ' Matches any letter case. The value comes from the dtRow column named
                            ' by the text inside the braces.
                            If sField.ToUpper = "{deunit}".ToUpper Then
                                s = Replace(s, sField, dtRow.Item(sField.Substring(1, sField.Length - 2)))
                            ElseIf sField.ToUpper = "{DECODE}" Then
                                Dim strDe As String = ""
                                Dim sqlde As String
                                ' Collects the ration codes linked to this price, and the loop
                                ' below joins them with commas.
                                sqlde = "select A.rationcode , B.amount " & _
                                      " from ProjRation A, ProjPriceAndRation B " & _
                                      " where   a.rationid=B.rationid" & _
                                      " and  B.priceid=" & CInt(dtRow.Item("priceId"))
                                Dim dtre As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlde).Tables(0)
                                For Each drrATION As DataRow In dtre.Rows
                                    Dim rationcode As String
                                    rationcode = Trim(drrATION(0))
                                    strDe = strDe & "," & rationcode
                                Next
                                If strDe.Length > 0 Then
                                    ' Drops the leading comma, so ",A1,B2" becomes "A1,B2". With
                                    ' no rations the placeholder becomes empty.
                                    strDe = Microsoft.VisualBasic.Right(strDe, strDe.Length - 1)
                                End If
                                s = Replace(s, sField, strDe, 1, -1)
                            ElseIf sField.ToUpper = "{DECODEANDNUM}" Then
                                Dim strDe As String = ""
                                Dim sqlde As String
                                sqlde = "select A.rationcode , B.amount " & _
                                      " from ProjRation A, ProjPriceAndRation B " & _
                                      " where   a.rationid=B.rationid" & _
                                      " and  B.priceid=" & CInt(dtRow.Item("priceId"))
                                Dim dtre As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlde).Tables(0)
                                For Each drrATION As DataRow In dtre.Rows
                                    Dim rationcode As String
                                    rationcode = Trim(drrATION(0))
                                    ' Each entry is code*amount. Val turns an empty or non-numeric
                                    ' amount into 0, so the result looks like "A1*2.5,B2*0".
                                    strDe = strDe & "," & rationcode & "*" & Val(Trim(drrATION(1) & ""))
                                Next
                                If strDe.Length > 0 Then
                                    strDe = Microsoft.VisualBasic.Right(strDe, strDe.Length - 1)
                                End If
                                s = Replace(s, sField, strDe, 1, -1)
                            End If
                        End If
                        ' Writes back only cells whose text changed.
                        If s1 <> s Then
                            .SetCellString(col, row, curSheet, s)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception
            ' Passes the error to WriteWorkSheet, whose inner Catch reports it and returns False.
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Writes one row's template fields into curRow for columns 1..ColCount. It returns the unit
    ''' column in slot 0 and the amount column in slot 1, with -1 where the template lacks that
    ''' field, and slot 2 left at 0.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, _
    ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()
        Dim intColListToCalAmount(2) As Integer
        '初始化类
        intColListToCalAmount(0) = -1
        intColListToCalAmount(1) = -1
        Try
            With cell
                Dim s As String, strTmp As String
                Dim value As Decimal
                For j As Integer = 1 To ColCount
                    ' Fields of two characters or fewer are skipped. A Nothing entry throws, and
                    ' the exception is rethrown to the caller.
                    If Not strFiled(j).Length <= 2 Then
                        ' Strips the first and last characters, so "[amount]" becomes "amount".
                        ' The name comparisons that follow are case-sensitive.
                        strTmp = strFiled(j).Substring(1, strFiled(j).Length - 2)
                        If strTmp = "unit" Then
                            intColListToCalAmount(0) = j
                        End If
                        If strTmp = "amount" Then
                            intColListToCalAmount(1) = j
                        End If
                        If strTmp = "memo" Then
                            If dtMemo Is Nothing Then
                                Dim SQLMemo As String
                                ' Pairs each non-blank ration-detail memo with its price id and an
                                ' item name taken from the union of the price tables and the
                                ' pricesort-4 project prices.
                                SQLMemo = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A " & _
                                               " , ProjPriceAndRation B" & _
                                               " , (select gljcode,name from PriceManual " & _
                                               " union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine " & _
                                               " union select  gljcode,name from priceassort" & _
                                               " union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C" & _
                                               " where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, SQLMemo).Tables(0)
                            End If

                            ' Single quotes in the name are doubled so the filter expression stays
                            ' valid. When several rows match, the first one supplies the memo.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(j, curRow, curSheet, dtMemo.DefaultView(0).Row.Item("memo"))

                            End If
                        Else
                            ' Fields missing from the row, or holding DBNull, leave the cell
                            ' unchanged.
                            If DtRow.Table.Columns.Contains(strTmp) AndAlso Not DtRow.Item(strTmp) Is DBNull.Value Then
                                ' Numeric values with a positive digit count are rounded to that
                                ' many places, so 12.3456 with 2 digits becomes 12.35. Numbers of
                                ' zero or less are not written at all, and numbers with a zero
                                ' digit count go through the text path.
                                If IsNumeric(DtRow.Item(strTmp)) And intNumDigital(j) > 0 Then
                                    If DtRow.Item(strTmp) > 0 Then
                                        value = DtRow.Item(strTmp)
                                        Dim zeroDigits As String = New String("0"c, intNumDigital(j))
                                        value = Format(value, "#." & zeroDigits)
                                        .SetCellDouble(j, curRow, curSheet, value)
                                    End If
                                Else
                                    s = DtRow.Item(strTmp)
                                    .SetCellString(j, curRow, curSheet, s)
                                End If

                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            ' Rethrown so the caller's handler reports the error.
            Throw
        End Try
        Return intColListToCalAmount
    End Function


End Class

' Builds an installation unit-price analysis sheet, with one template block per selected price
' item. It lists `ProjPrice` rows of `pricesort` 2 that are not in `ProjTable` and lets the user
' pick among them. For each pick, `PriceAbalyseReport` supplies fee title rows and detail rows.
' Title rows and their matching detail rows are written in order by copying template rows and
' filling them through `FillCellData`. `ReportFillHeadBottonOther` expands `{…}` placeholders in
' header and footer cells. The sum row is then moved to the bottom of the body. The `dtMemo` field
' caches memo lookups between `FillCellData` calls within one run.
Imports ZalbeRex
Imports ZalbeRex.DataAccess.PrjReport
Imports ZalbeRex.Dialog.EngineePrice
Imports ZalbeRex.[Static]
Imports System
Imports System.Data
Imports AxCELL50Lib
Imports System.Windows.Forms
Imports VbLibrary.DataLayer

Public Class ReportProjPriceFixNoused
    Inherits DataAccess.PrjReport.ReportClass.ReportBase

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.16、安装工程单价分析表(未使用)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_安装工程单价分析表_1.cll"
        End Get
    End Property

    ''' <summary>
    ''' Memo lookup table, loaded on first use by `FillCellData` and cleared at the start of each
    ''' `WriteWorkSheet` run so it is not reused from an earlier run.
    ''' </summary>
    Dim dtMemo As DataTable
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim pb As frmReportPB = Nothing
        Try

            _module.LockConnection()
            ' Holds the unit and amount column indexes returned by the last `FillCellData` call.
            ' Until then both are 0.
            Dim colsOutnum() As Integer = New Integer(2) {}
            dtMemo = Nothing
            Dim strSql As String
            Dim dt As DataTable
            strSql = _
                " SELECT pricecode,priceid,feesortID,''as code,name,unit,0 as amount, price,constructplan,unit as deunit from ProjPrice where priceid not in(select priceid from ProjTable) " & _
                " and pricesort=2 order by pricesort,smallorder"

            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)

            ' The dialog returns the chosen `priceid` values. An empty list means every row is
            ' printed.
            Dim selForm As New frmReportPriceSel(dt)
            selForm.ShowDialog()
            Dim priceidlist As ArrayList = selForm._selected
            selForm.Dispose()
            pb = New frmReportPB
            pb.Show()
            Dim iCount As Integer = 1
            Dim intRowTop As Integer   '模板表头标题总行数
            Dim rowNum As Integer
            Try
                With cell
                    Dim bigsheet As Short
                    bigsheet = beginSheetIndex

                    Dim intRowHead As Integer     ' 模板行数
                    Dim intRowBotton As Integer   '  模板底部总行数
                    Dim StrFiled() As String  '各列所代表的列名数组
                    Dim intNumDigital() As Integer  '数组
                    Dim RowBeginTitle As Integer ' 表头开始的行数

                    ReportCommon.ReportGetTableProperty(cell, bigsheet, intRowTop, intRowHead, intRowBotton, RowBeginTitle, StrFiled, intNumDigital, True)

                    ' The progress range is the full candidate count, including rows later skipped
                    ' by the selection.
                    pb.setPB(dt.Rows.Count, 0)
                    For Each dr As DataRow In dt.Rows
                        ' When `PBAdd` returns True, the loop stops and the rows written so far
                        ' are kept.
                        If pb.PBAdd(1) Then Exit For
                        Dim PriceID As Integer = CType(dr("priceid"), Integer)

                        If (priceidlist.Count > 0) Then
                            If priceidlist.IndexOf(PriceID) < 0 Then
                                Continue For
                            End If
                        End If

                        Dim _htFess As New Hashtable
                        Dim FeeSortID As Integer = CType(dr("FeesortId"), Integer)
                        Dim ReportFunc As New PriceAbalyseReport
                        ReportFunc.TheModule = _module
                        ReportFunc.FeeSortID = FeeSortID
                        Dim tableTitle As DataTable
                        Dim tableData As DataTable
                        ' Fills `tableTitle` with fee title rows and `tableData` with detail rows.
                        ' `_htFess` maps a title's name to its `GljSort` list as a string.
                        ReportFunc.GenPriceReportTable(PriceID, tableTitle, tableData, _htFess)

                        '表头行和后面的定额表放在一起
                        ReportCommon.InsertCopy(cell, bigsheet, rowNum, -1, intRowTop, intRowHead, RowBeginTitle, intRowBotton, True)
                        ' Each block's rows are offset by `rowNum` times the template height. For
                        ' example, with `intRowTop` 20 and `rowNum` 1, the header starts at row
                        ' 21.
                        ReportFillHeadBottonOther(_module, cell, bigsheet, dr, rowNum * intRowTop + 1, rowNum * intRowTop + RowBeginTitle, rowNum * intRowTop + RowBeginTitle + intRowHead, (rowNum + 1) * intRowTop)
                        ReportCommon.ReportFillHeadBotton(_module, cell, bigsheet, dr, rowNum * intRowTop + 1, rowNum * intRowTop + RowBeginTitle, rowNum * intRowTop + RowBeginTitle + intRowHead, (rowNum + 1) * intRowTop)
                        Dim iCurRow As Integer = rowNum * intRowTop + RowBeginTitle

                        ' Empties the body of the block before rows are written from its first
                        ' body row.
                        .ClearArea(1, iCurRow, intRowBotton, iCurRow + intRowHead - 1, bigsheet, 1)

                        For Each drinnner As DataRow In tableTitle.Rows
                            If drinnner("ISSHOW") = True Then
                                ' An amount of exactly 100 on a title row is written as 0.
                                If drinnner("AMOUNT") = 100 Then drinnner("AMOUNT") = 0
                                Dim gljSortID As String
                                ' A name with no entry yields Nothing. In VB string comparison
                                ' this equals "", so such titles are written but get no detail
                                ' rows.
                                gljSortID = CType(_htFess(drinnner("name")), String)
                                Select Case gljSortID
                                    Case FetchFeeType.SemiPrice.ToString
                                        '半成品部分需要在定额表中找到所用的半成品构造（后面要提取）
                                    Case Else
                                        '将取费名称加到下一列，（====下一行的第一列
                                        ReportCommon.InsertCopy(cell, bigsheet, rowNum, iCurRow, intRowTop, intRowHead, RowBeginTitle, intRowBotton, False)
                                        ReportCommon.FillCellData(cell, bigsheet, drinnner, iCurRow, intRowBotton, StrFiled, intNumDigital)
                                        iCurRow = iCurRow + 1
                                End Select
                                Dim strSplit As String()
                                strSplit = Nothing
                                ' A semi-finished item's `UserCode` may hold several codes
                                ' separated by spaces. These are later handed out one per detail
                                ' row.
                                Select Case gljSortID
                                    Case FetchFeeType.SemiPrice.ToString
                                        Dim strtempCode As String
                                        strtempCode = CType(drinnner("UserCode"), String)
                                        strSplit = strtempCode.Split(" "c)
                                End Select
                                ' `OtherConstantFees` titles are written without detail rows.
                                If gljSortID <> "" And gljSortID <> FetchFeeType.OtherConstantFees.ToString Then
                                    'gljSortID 里存放的是 用在表头的gljSortID。
                                    '这里现在是在定额表中要使用同样的顺序
                                    tableData.DefaultView.RowFilter = "GljSort in (" & gljSortID & ")"
                                    For i As Integer = 0 To tableData.DefaultView.Count - 1
                                        Select Case gljSortID
                                            Case FetchFeeType.SemiPrice.ToString
                                                '半成品的话，可能一个表头中有几个半成品
                                                '理论上应该分开
                                                If i < strSplit.Length Then
                                                    tableData.DefaultView.Item(i).Row.Item("UserCode") = strSplit(i)
                                                End If
                                        End Select
                                        ReportCommon.InsertCopy(cell, bigsheet, rowNum, iCurRow, intRowTop, intRowHead, RowBeginTitle, intRowBotton, False)
                                        ' Each detail row is written below the one before it. The
                                        ' unit and amount column indexes returned are used after
                                        ' all blocks are done.
                                        colsOutnum = FillCellData(cell, bigsheet, tableData.DefaultView.Item(i).Row, iCurRow, intRowBotton, StrFiled, intNumDigital, PriceID)
                                        iCurRow = iCurRow + 1
                                    Next
                                End If

                            End If
                        Next

                        '删除多余的行
                        If iCurRow < rowNum * intRowTop + RowBeginTitle + intRowHead Then
                            ' Defaults to the column count when no "[TOTAL]" field is found in the
                            ' template.
                            Dim SumUnitCol As Integer

                            SumUnitCol = .GetCols(bigsheet)
                            For ni_2 As Integer = 0 To StrFiled.Length - 1
                                If StrFiled(ni_2) IsNot Nothing Then
                                    If StrFiled(ni_2).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                                        SumUnitCol = ni_2
                                        Exit For
                                    End If
                                End If
                            Next

                            Dim dblsumUni As Double = 0

                            ' Scans upward from the second-to-last body row for a "合计" or "单价合计"
                            ' label in column 2. It takes that row's total and clears the row.
                            For ni As Integer = rowNum * intRowTop + RowBeginTitle + intRowHead - 2 To rowNum * intRowTop + RowBeginTitle Step -1
                                If .GetCellString(2, ni, bigsheet).Replace(" ", "").Equals("合计") Or .GetCellString(2, ni, bigsheet).Replace(" ", "").Equals("单价合计") Then
                                    dblsumUni = .GetCellDouble(SumUnitCol, ni, bigsheet)
                                    .ClearArea(0, ni, .GetCols(bigsheet), ni, bigsheet, 1)
                                    Exit For
                                End If
                            Next

                            ' The total goes on the last body row with a fresh label. If no label
                            ' row was found, 0 is written.
                            .SetCellDouble(SumUnitCol, rowNum * intRowTop + RowBeginTitle + intRowHead - 1, bigsheet, dblsumUni)
                            .SetCellString(2, rowNum * intRowTop + RowBeginTitle + intRowHead - 1, bigsheet, "合计")
                        End If

                        iCurRow = iCurRow + 1

                    Next

                    ' Across the whole sheet, an amount of 100 on a row with an empty unit is
                    ' blanked.
                    For cellR As Integer = 0 To .GetRows(bigsheet)
                        If .GetCellString(colsOutnum(0), cellR, bigsheet).Trim.Equals("") And CType(.GetCellDouble(colsOutnum(1), cellR, bigsheet), Double) = 100 Then
                            .SetCellString(colsOutnum(1), cellR, bigsheet, "")
                        End If
                    Next

                End With
            Catch ex As Exception
                Throw
            End Try
            ' When at least one block was offset, the first template block at the top is deleted.
            If rowNum > 0 Then cell.DeleteRow(1, intRowTop, 0)
            Dim blng As Boolean = True
            pb.Close()
            pb = Nothing
            Return blng

        Catch ex As Exception
            ' The progress form may be open when the error occurs, so it is closed before the
            ' message.
            If pb IsNot Nothing Then pb.Close()
            MessageBox.Show(ex.Message)
            Return False
        Finally
            _module.UnLockConnection()

        End Try
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Scans the header rows `RowHeadBegin`..`RowHeadEnd`, then jumps straight to
    ''' `RowBottonBegin`..`RowBottonEnd`, skipping the body. Each cell's first `{…}` placeholder is
    ''' replaced from `dtRow` or the database.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Try

            Dim i As Integer
            Dim j As Integer
            Dim str As String
            Dim strNewStr As String
            Dim strType As String
            With cell
                For i = RowHeadBegin To RowBottonEnd
                    ' Moving the loop variable skips the body rows between header and footer.
                    If i = RowHeadEnd + 1 Then i = RowBottonBegin
                    For j = 1 To .GetCols(curSheet) - 1
                        str = .GetCellString(j, i, curSheet) & ""
                        strNewStr = str
                        If InStr(str, "{", CompareMethod.Binary) > 0 And InStr(str, "}", CompareMethod.Binary) > 0 And InStr(str, "{", CompareMethod.Binary) < InStr(str, "}", CompareMethod.Binary) Then
                            ' Only the first `{` and the first `}` are used, so a second
                            ' placeholder in the same cell stays as it is.
                            strType = str.Substring(InStr(str, "{", CompareMethod.Binary) - 1, InStr(str, "}", CompareMethod.Binary) - InStr(str, "{", CompareMethod.Binary) + 1)

                            ' {deunit}, {DECODE} and {DECODEANDNUM} match in any case.
                            If strType.ToUpper = "{deunit}".ToUpper Then
                                ' The placeholder name without braces is used as the column name
                                ' in `dtRow`.
                                str = Replace(str, strType, dtRow(strType.Substring(1, strType.Length - 2)))
                            ElseIf strType.ToUpper = "{DECODE}" Then
                                Dim strSql As String
                                Dim dtItem As DataTable
                                Dim drItem As DataRow
                                Dim Code As String
                                Dim strName As String = ""
                                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))

                                dtItem = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                                For Each drItem In dtItem.Rows
                                    Code = Trim(CType(drItem.Item(0), String))
                                    strName = strName & "," & Code
                                Next
                                ' Removes the leading comma added before the first code.
                                If strName.Length > 0 Then strName = Right(strName, strName.Length - 1)
                                str = Replace(str, strType, strName)
                            ElseIf strType.ToUpper = "{DECODEANDNUM}" Then
                                Dim strSql As String
                                Dim dtItem As DataTable
                                Dim drItem As DataRow
                                Dim Code As String
                                Dim strName As String = ""
                                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))

                                dtItem = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                                For Each drItem In dtItem.Rows
                                    Code = Trim(CType(drItem.Item(0), String))
                                    ' For example, codes A1 with amount 2 and B3 with amount 0.5
                                    ' give "A1*2,B3*0.5". `Val` turns a blank amount into 0.
                                    strName = strName & "," & Code & "*" & Val(Trim(drItem.Item(1) & ""))
                                Next
                                If strName.Length > 0 Then strName = Right(strName, strName.Length - 1)
                                str = Replace(str, strType, strName)
                            End If
                        End If
                        ' Writes back only changed cells, so template text without placeholders is
                        ' untouched.
                        If strNewStr <> str Then
                            .SetCellString(j, i, curSheet, str)
                        End If

                    Next
                Next
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes one data row into `curRow` for columns 1..`ColCount`, using bracketed field names. It
    ''' returns the column indexes of the "[unit]" and "[amount]" fields, or -1 where absent. An
    ''' exception stops the fill but still returns the indexes found so far.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()
        ' ----------由列名得到列序号
        Dim colsOutnum(2) As Integer
        colsOutnum(0) = -1
        colsOutnum(1) = -1
        Try
            Dim StrOut As String
            Dim cellColIndex As Integer
            Dim dce As Decimal

            With cell
                For cellColIndex = 1 To ColCount
                    ' Field specs of two characters or fewer are skipped.
                    If strFiled(cellColIndex).Length > 2 Then

                        StrOut = strFiled(cellColIndex).Substring(1, strFiled(cellColIndex).Length - 2)

                        If StrOut = "unit" Then colsOutnum(0) = cellColIndex
                        If StrOut = "amount" Then colsOutnum(1) = cellColIndex
                        If StrOut = "memo" Then
                            ' The memo table is loaded once per run. It covers every price, and
                            ' each later call only filters it.
                            If Me.dtMemo Is Nothing Then
                                Dim strSql As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , (select gljcode,name from PriceManual " & _
                                " union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine  union select  gljcode,name from priceassort " & _
                                "union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C" & _
                                " where a.rationid=b.rationid " & _
                                " and a.memo<>'' and ltrim(rtrim(a.memo))<>''" & _
                                " and a.gljcode=c.gljcode"

                                Me.dtMemo = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSql).Tables(0)
                            End If
                            ' Matches on price and item name. Single quotes are doubled so names
                            ' containing them stay valid in the filter expression.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & (DtRow("name") & "").Replace("'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(cellColIndex, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                            End If

                        Else
                            ' Fields the row lacks, or that are null, leave the cell as it is.
                            If DtRow.Table.Columns.Contains(StrOut) AndAlso DtRow(StrOut) Is DBNull.Value = False Then
                                If IsNumeric(DtRow(StrOut)) And intNumDigital(cellColIndex) > 0 Then
                                    ' Only positive numbers are written when a digit count is set.
                                    ' Zero and negative values leave the cell blank.
                                    If DtRow(StrOut) > 0 Then
                                        dce = CType(DtRow(StrOut), Decimal)

                                        Dim endstring As String = New String("0", intNumDigital(cellColIndex))
                                        dce = Format(dce, "#." & endstring)
                                        .SetCellDouble(cellColIndex, curRow, curSheet, CDbl(dce))
                                    End If
                                Else
                                    Dim strout02 As String

                                    strout02 = DtRow(StrOut)
                                    .SetCellString(cellColIndex, curRow, curSheet, strout02)
                                End If

                            End If
                        End If

                    End If
                Next
            End With
        Catch ex As Exception
        End Try
        Return colsOutnum
    End Function
End Class

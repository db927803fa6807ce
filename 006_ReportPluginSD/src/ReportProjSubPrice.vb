' Fills a cell-control report sheet with one row per price of pricesort 1, optionally grouped
' under fee-sort heading rows. WriteWorkSheet reads the saved option string, picks one of three
' queries, widens the template with one column per chosen fee name and writes each price's code or
' serial number, ration-code list from getDeCodeNum, unit, and per-column totals taken from a
' price analysis. SetReportFormat is the dialog that produces and saves that option string.
' WriteWorkSheet opens it itself when no option is saved yet and then reloads the option.
Imports ZalbeRex
Imports VbLibrary.DataLayer
Imports AxCELL50Lib
Imports ReportPluginSD.ReportCommon

Public Class ReportProjSubPrice
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.new(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "2.1、建筑工程单价汇总表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "2、概算附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_建筑工程单价汇总表.cll"
        End Get
    End Property
    ''' <summary>
    ''' Writes only into sheet beginSheetIndex. Returns False when no option can be loaded or when
    ''' any step throws, and True otherwise, including the early stop below where nothing is
    ''' written.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Dim intUnionRow As Short, intTemplateRow As Short
        Dim m As Integer
        Dim arrTableHead() As String
        Dim arrTableSampleRow() As Integer
        Dim intHeadRow As Integer
        Dim intSampleTableCols As Integer
        Dim intSampleTableAllRow As Integer
        Dim intSampleTableRow As Integer
        ' Any pricesort 1 price whose FeeSortID is still -1 stops the report before any further
        ' query or cell write, after telling the user to pick a fee first.
        If ((SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, " SELECT  *  from  ProjPrice   where  FeeSortID=-1 and pricesort=1").Tables(0).Rows.Count) > 0) Then


            MessageBox.Show("建筑工程单价中有单价未选择取费,请选择之后重新生成！")
            Return True

        End If
        ' With no saved option the format dialog runs once and the option is read again. If it is
        ' still missing the report gives up with False.
        Dim temp As Object = LoadOption()

        If temp Is Nothing Then
            SetReportFormat()
        End If

        temp = LoadOption()
        If temp Is Nothing Then
            Return False
        End If
        Dim str As String = temp
        Dim showdetail As Boolean = True
        Dim showused As Boolean = True
        ' The option is a comma list of column names plus flag tokens. "_False" turns off
        ' showdetail and "_UsedFalse" turns off showused; either token anywhere in the list
        ' counts.
        Dim sp() As String = str.Split(",")
        If Array.IndexOf(sp, "_False") >= 0 Then showdetail = False Else showdetail = True
        If Array.IndexOf(sp, "_UsedFalse") >= 0 Then showused = False Else showused = True
        ' Only flag tokens preceded by a comma are stripped. What is left becomes the column
        ' names, and strTemp(0) is never used as a column, since every loop below starts at index
        ' 1.
        Dim strCondition As String = str.Replace(",_False", "").Replace(",_True", "").Replace(",_UsedTrue", "").Replace(",_UsedFalse", "")
        Dim strTemp() As String = strCondition.Split(",")

        Dim cols As Integer = strTemp.Length + 4 - 1

        Dim frmPB As New frmReportPB

        Dim sql As String
        Dim dtProjPrice As DataTable
        ' showused limits rows to prices referenced from ProjTable. showdetail keeps ProjTable's
        ' own rows and order, while turning it off groups prices by fee sort instead.
        If showused Then

            sql = " SELECT A.* , B.FeeSortID ,[DBO].FUN_GetUnitPreNum(B.unit) unitnum   FROM ProjTable A , ProjPrice B  where a.PriceID=B.priceID and b.pricesort=1 order by A.sortId,A.Treecode "

            If Not showdetail Then
                ' Each fee sort yields a heading row with priceid -1 and smallorder -1, so
                ' ordering by FeeSortID then smallorder puts it above that fee sort's prices. The
                ' unit column drops the leading number returned by FUN_GetUnitPreNum when that
                ' number is neither 0 nor 1.
                sql = " select -1 as priceid,'' as  Pricecode,Feesort as name,0 as price,'' as unit,FeeSortID,1 as unitnum ,-1 as smallorder  from dbo.ItemFetchFeesort where  feesortid in (select distinct FeeSortID from ProjPrice where pricesort=1 and priceid in(select priceid from ProjTable where priceid<>-1 ) )    union select  priceid,pricecode  ,name,price,case [DBO].FUN_GetUnitPreNum(unit) when 0 then unit  when 1 then  unit else right(ltrim(unit),len(ltrim(unit))-len([DBO].FUN_GetUnitPreNum(unit)))  end as unit,FeeSortID,[DBO].FUN_GetUnitPreNum(unit) as unitnum,smallorder from ProjPrice   where pricesort=1 and priceid in(select priceid from ProjTable where priceid<>-1 ) order by FeeSortID, smallorder "
            End If
        Else

            ' Same grouped union as above, but over every pricesort 1 price, whether or not
            ' ProjTable uses it.
            sql = " select -1 as priceid,'' as  Pricecode,Feesort as name,0 as price,'' as unit,FeeSortID,1 as unitnum ,-1 as smallorder  from dbo.ItemFetchFeesort where  feesortid in (select distinct FeeSortID from ProjPrice where pricesort=1 )    union select  priceid,pricecode  ,name,price,case [DBO].FUN_GetUnitPreNum(unit) when 0 then unit  when 1 then  unit else right(ltrim(unit),len(ltrim(unit))-len([DBO].FUN_GetUnitPreNum(unit)))  end as unit,FeeSortID,[DBO].FUN_GetUnitPreNum(unit) as unitnum,smallorder from ProjPrice   where pricesort=1  order by FeeSortID, smallorder "
        End If
        dtProjPrice = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
        frmPB.Show()

        Dim bolResult As Boolean
        Try

            With cell
                cell.PrintGetBottomTitle(intUnionRow, intTemplateRow)

                '临时加的一行
                Dim sheetCur As Short = beginSheetIndex
                Dim lngLeft, lngRight As Integer
                '下面的功能是向右插入数据列
                lngRight = 1
                lngLeft = 4
                ' Data columns are lngLeft+1 to lngLeft+UBound(strTemp). With five option entries,
                ' three columns are inserted at column 6 and the sheet is set to 9 columns, so the
                ' data lands in columns 5 through 8.
                .InsertCol(lngLeft + 2, strTemp.Length - 1 - 1, 0)
                '设置表格行列 ，隐藏行列
                .SetCols(strTemp.Length + lngLeft, sheetCur)

                '头	尾	列数	总行数	标题内容	插入行
                Call ReportGetTableProperty(cell, sheetCur, intSampleTableCols, _
                                                intSampleTableAllRow, m, intHeadRow, _
                                                arrTableHead, arrTableSampleRow, True)
                Dim strDecode As String = ""
                ' An index of 0 is not counted. If both markers are present, "[DECODEANDNUM]" wins
                ' because it is checked last.
                If Array.IndexOf(arrTableHead, "[DECODE]") > 0 Then
                    strDecode = "[DECODE]"
                End If
                If (Array.IndexOf(arrTableHead, "[DECODEANDNUM]") > 0) Then
                    strDecode = "[DECODEANDNUM]"
                End If
                ' intSampleTableRow is never assigned and stays 0, so this passes 1, intHeadRow,
                ' intHeadRow + intSampleTableAllRow and intSampleTableCols.
                Call ReportFillHeadBotton(_module, cell, sheetCur, Nothing, _
                                            intSampleTableRow * intSampleTableCols + 1, _
                                            intSampleTableRow * intSampleTableCols + intHeadRow, _
                                            intSampleTableRow * intSampleTableCols + intHeadRow + intSampleTableAllRow, _
                                            (intSampleTableRow + 1) * intSampleTableCols)


                Dim i As Integer
                ' Column names go into the upper of the two header rows (intHeadRow - 2). A plain
                ' name is merged down over both rows, while the two fee columns share a grouped
                ' header.
                For i = 1 To UBound(strTemp)
                    .SetCellString(i + lngLeft, intHeadRow - 2, 0, strTemp(i))

                    ' The column to the left is relabelled as a group with "合计" below it, and the
                    ' top row is merged across that column, this one and the next. The next column
                    ' is expected to be "二类费", whose lower cell is filled in the branch below.
                    If strTemp(i) = "一类费" Then
                        '  修改表头的固定数据，使其符合所需要求

                        .UnmergeCells(i + lngLeft - 1, intHeadRow - 2, i + lngLeft - 1, intHeadRow - 1)
                        .SetCellString(i + lngLeft - 1, intHeadRow - 2, 0, "机械使用费")
                        .SetCellString(i + lngLeft - 1, intHeadRow - 1, 0, "合计")
                        .SetCellString(i + lngLeft, intHeadRow - 1, 0, "一类费")
                        .MergeCells(i + lngLeft - 1, intHeadRow - 2, i + lngLeft + 1, intHeadRow - 2)

                    ElseIf strTemp(i) = "二类费" Then
                        .SetCellString(i + lngLeft, intHeadRow - 1, 0, "二类费")
                    Else
                        .MergeCells(i + lngLeft, intHeadRow - 2, i + lngLeft, intHeadRow - 1)
                    End If
                Next


                ' Row 2 is merged across every column, including the ones inserted above, so it
                ' spans the widened table.
                .MergeCells(1, 2, .GetCols(0) - 1, 2)
                '清除表头
                .ClearArea(1, intHeadRow, m, intHeadRow + intSampleTableAllRow, 0, 1)
                ' Rows are added until the sheet holds the smallest multiple of the template row
                ' count that fits every row. With 20 template rows and 45 rows of data, j is 2 and
                ' rem is 5, so 40 rows are inserted (60 in all). With 40 rows of data, rem is 0
                ' and 20 rows are inserted.
                If (dtProjPrice.Rows.Count) > intSampleTableAllRow Then
                    Dim [rem] As Integer = 0
                    Dim j As Integer = 0
                    Dim TotalNum As Integer = 0
                    j = Math.DivRem(dtProjPrice.Rows.Count, intSampleTableAllRow, [rem])
                    If [rem] = 0 Then
                        TotalNum = dtProjPrice.Rows.Count - intSampleTableAllRow
                    Else
                        TotalNum = intSampleTableAllRow * j
                    End If
                    .InsertRow(intHeadRow + 1, TotalNum, sheetCur)
                End If
                frmPB.setPB(dtProjPrice.Rows.Count, 0)

                Dim lngCurRow As Integer
                lngCurRow = intHeadRow
                Dim index As Integer = 1 '序号列

                Dim dr As DataRow
                For Each dr In dtProjPrice.Rows
                    ' When PBAdd returns True the loop stops and the remaining rows stay empty,
                    ' yet the result is still True.
                    If frmPB.PBAdd(1) Then Exit For
                    Dim nPriceID As Integer
                    Dim nFeeSortID As Integer
                    Dim sTempName As String = Nothing

                    nPriceID = dr("priceid")
                    ' Val of an empty or null value gives 0.
                    nFeeSortID = Val(dr("FeesortId") & "")

                    ' Fee-sort heading rows get only their name, in column 2, and do not advance
                    ' the serial number.
                    If nPriceID = -1 Then
                        .SetCellString(2, lngCurRow, 0, dr("name"))

                    Else
                        Dim dtTemp, dtTemp2 As DataTable


                        Dim AnalRowCount As DataTable


                        Dim unitrnum As Single
                        ' The leading unit number divides every fee value below, so a unit led by
                        ' 100 reports per single unit.
                        unitrnum = Val(dr("unitNum") & "")


                        ' Row 0 of the procedure result must exist. Its first field is the price
                        ' used for "一类费" and its second is the analysis row name used for "二类费",
                        ' and a null in either leaves 0 or Nothing.
                        dtTemp = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & nPriceID).Tables(0)

                        Dim price As Single = 0
                        If dtTemp.Rows(0)(0) Is System.DBNull.Value Then
                        Else
                            price = dtTemp.Rows(0)(0)
                        End If
                        If dtTemp.Rows(0)(1) Is System.DBNull.Value Then
                        Else
                            sTempName = dtTemp.Rows(0)(1)
                        End If

                        ' Column 1 shows the price code when the template's second head entry is
                        ' "[pricecode]". Otherwise it shows a serial number counted over price
                        ' rows only.
                        If arrTableHead(1).ToLower = "[pricecode]" Then
                            .SetCellString(1, lngCurRow, 0, dr("pricecode"))
                        Else
                            .SetCellString(1, lngCurRow, 0, index.ToString)
                        End If

                        .SetCellString(3, lngCurRow, 0, dr("name"))

                        .SetCellString(2, lngCurRow, 0, getDeCodeNum(_module, dr, strDecode))
                        .SetCellString(4, lngCurRow, 0, dr("unit"))
                        index = index + 1

                        ' The fee columns below read analysis rows from AnalRowCount as this call
                        ' leaves it, matching each row by its name field.
                        If nPriceID > 0 Then

                            Dim htParam As New Hashtable
                            Dim dlgAnal As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                            dlgAnal.TheModule = _module
                            dlgAnal.FeeSortID = nFeeSortID
                            dlgAnal.GenPriceReportTable(nPriceID, AnalRowCount, dtTemp2, htParam)

                            Dim j As Integer
                            Dim dblTempValueAnal As Double
                            For j = 1 To UBound(strTemp)
                                dblTempValueAnal = 0


                                ' This rewrites strTemp itself, so every later row looks up "合计"
                                ' directly. The header text was written earlier and still reads
                                ' "单价".
                                If strTemp(j) = "单价" Then
                                    strTemp(j) = "合计"
                                End If
                                ' Format rounds to two decimals as text, and the assignment
                                ' converts it back to a number.
                                If strTemp(j) = "一类费" Then
                                    dblTempValueAnal = Format(price, "0.00")

                                ElseIf strTemp(j) = "二类费" Then
                                    Dim rowAnal As DataRow
                                    For Each rowAnal In AnalRowCount.Rows
                                        If rowAnal("name") = sTempName Then
                                            ' The second fee is the named analysis total minus the
                                            ' first fee, both rounded. A total of 125.456 and a
                                            ' price of 80.004 give 125.46 - 80.00 = 45.46. Without
                                            ' a matching row it stays 0.
                                            dblTempValueAnal = Format(rowAnal("total"), "0.00") - Format(price, "0.00")
                                            Exit For
                                        End If
                                    Next
                                Else
                                    Dim rowAnal As DataRow
                                    For Each rowAnal In AnalRowCount.Rows
                                        If rowAnal("name") = strTemp(j) Then
                                            dblTempValueAnal = Format(rowAnal("total"), "0.00")
                                            Exit For
                                        End If
                                    Next

                                End If

                                ' Zero or negative values leave the cell blank. Otherwise 45.46
                                ' with a unit number of 100 is written as 0.4546.
                                If dblTempValueAnal > 0 Then
                                    .SetCellDouble(j + lngLeft, lngCurRow, 0, dblTempValueAnal / unitrnum)
                                End If

                            Next
                        End If


                    End If

                    ' Every query row, heading or price, takes exactly one sheet row.
                    lngCurRow = lngCurRow + 1
                Next


                .SetTopRow(1)
            End With


            bolResult = True
        Catch ex As Exception
            ' Any error keeps what was already written, is shown and returns False. The progress
            ' form is closed first, so that it does not cover the message.
            bolResult = False
            frmPB.Close()
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
        ' On the error path the form was already closed in the handler, and this closes it again.
        frmPB.Close()
        frmPB = Nothing
        Return bolResult

    End Function
    '为code解码
    Public Shared Function getDeCodeNum(ByVal item As ZalbeRex.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        ' Returns a comma-joined list of the ration codes linked to dtRow's price ID, in the two
        ' marker formats. For any other key, or on a null key, it returns Nothing or an empty
        ' string without querying.
        Try
            Dim strRet As String
            Dim sql As String
            Dim dtTemp As DataTable
            Dim rowTemp As DataRow
            Dim s As String
            If strKey.ToUpper = "[DECODE]" Then


                sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")


                dtTemp = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)


                For Each rowTemp In dtTemp.Rows

                    s = Trim(rowTemp(0))
                    ' Codes longer than two characters lose up to two leading non-digit
                    ' characters. "AB1234" becomes "1234", "A01" becomes "01", "ABC5" becomes
                    ' "C5", and "AB" is kept as is.
                    If s.Length > 2 Then
                        If Left(s, 1) <> "0" And Left(s, 1) <> "1" And Left(s, 1) <> "2" And Left(s, 1) <> "3" _
                          And Left(s, 1) <> "4" And Left(s, 1) <> "5" And Left(s, 1) <> "6" And Left(s, 1) <> "7" _
                           And Left(s, 1) <> "8" And Left(s, 1) <> "9" Then
                            s = Right(s, s.Length - 1)
                            If Left(s, 1) <> "0" And Left(s, 1) <> "1" And Left(s, 1) <> "2" And Left(s, 1) <> "3" _
                            And Left(s, 1) <> "4" And Left(s, 1) <> "5" And Left(s, 1) <> "6" And Left(s, 1) <> "7" _
                             And Left(s, 1) <> "8" And Left(s, 1) <> "9" Then
                                s = Right(s, s.Length - 1)
                            End If
                        End If
                    End If
                    strRet = strRet & "," & s

                Next
                ' With no linked rations strRet is still Nothing, so reading its Length throws and
                ' the handler returns an empty string.
                If strRet.Length > 0 Then strRet = Right(strRet, strRet.Length - 1)

            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then


                sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")


                dtTemp = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)


                For Each rowTemp In dtTemp.Rows

                    s = Trim(rowTemp(0))
                    If s.Length > 2 Then
                        If Left(s, 1) <> "0" And Left(s, 1) <> "1" And Left(s, 1) <> "2" And Left(s, 1) <> "3" _
                          And Left(s, 1) <> "4" And Left(s, 1) <> "5" And Left(s, 1) <> "6" And Left(s, 1) <> "7" _
                           And Left(s, 1) <> "8" And Left(s, 1) <> "9" Then
                            s = Right(s, s.Length - 1)
                            If Left(s, 1) <> "0" And Left(s, 1) <> "1" And Left(s, 1) <> "2" And Left(s, 1) <> "3" _
                            And Left(s, 1) <> "4" And Left(s, 1) <> "5" And Left(s, 1) <> "6" And Left(s, 1) <> "7" _
                             And Left(s, 1) <> "8" And Left(s, 1) <> "9" Then
                                s = Right(s, s.Length - 1)
                            End If
                        End If
                    End If
                    ' Each code is followed by "*" and its numeric amount. Codes "AB1234" (amount
                    ' 2.5) and "X0567" (amount 1) give "1234*2.5,0567*1".
                    strRet = strRet & "," & s & "*" & Val(Trim(rowTemp(1) & ""))

                Next
                If strRet.Length > 0 Then strRet = Right(strRet, strRet.Length - 1)

            End If

            Return strRet
        Catch ex As Exception
            Return ""
        End Try

    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Shows the column-choice dialog, with the current option string and intLx 1, while the
    ''' connection is locked. It saves the returned string and returns True, or returns False when
    ''' nothing changed or an exception is swallowed.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Try
            _module.LockConnection()
            Dim frmOption As New frmReportSubentrySum
            Dim o As Object = LoadOption()
            Dim str As String
            With frmOption
                .strSetup = o
                .intLx = 1
                .sql = _module.Connection
                .loadData()
                .ShowDialog()
                str = .strSetup
                .Dispose()
            End With
            ' An unchanged option is not saved again. With no earlier option, whatever the dialog
            ' returns is saved, even if nothing was chosen.
            If Not o Is Nothing AndAlso o.Equals(str) Then
                Return False
            End If
            SaveOption(str)
            Return True
        Catch ex As Exception

        Finally
            ' The unlock runs on every path, so the lock taken at the start never outlives the
            ' dialog.
            _module.UnLockConnection()
        End Try
        Return False
    End Function
End Class

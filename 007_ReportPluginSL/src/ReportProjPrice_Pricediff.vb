' Produces a spreadsheet report that analyses each project price item together with its
' price-difference rows. WriteWorkSheet loads the saved report options, calling SetReportFormat
' first when none exist. It runs a stored procedure for the price list and lets the user choose
' items. For each chosen item it prepares a template block, fills header and footer placeholders
' through ReportFillHeadBottonOther and ReportCommon, and writes detail rows through FillCellData.
' dtMemo is a per-run cache: WriteWorkSheet resets it and FillCellData loads it lazily, and the
' module connection stays locked until the outer Finally.
Imports AxCELL50Lib
Imports ZalbeRex
Imports VbLibrary.DataLayer
Imports ZalbeRex.Dialog
Imports ZalbeRex.DataAccess

Imports ZalbeRex.Dialog.EngineePrice
Imports ZalbeRex.Static
Imports ZalbeRex.DataAccess.PrjReport
Imports ZalbeRex.DataAccess.PrjReport.ReportClass



Public Class ReportProjPrice_Pricediff
    Inherits ReportBase


    ''' <summary>
    ''' Cache of every memo row for all prices. It is set to Nothing at the start of each
    ''' WriteWorkSheet so a run queries it at most once, and FillCellData narrows it by priceid and
    ''' name.
    ''' </summary>
    Private dtMemo As DataTable

    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.12、安装工程单价分析表(价差)"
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

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Returns True after the loop finishes. It returns False when the inner block throws, and the
    ''' default False after the outer Catch shows its message.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal [cell] As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            ' Paired with UnLockConnection in the outer Finally, so the lock is released even on
            ' the early Return False.
            _module.LockConnection()
            ' Receives the unit and amount column indexes from the last FillCellData call; the
            ' inner Finally cleanup reads them, and until then both are 0.
            Dim oc(2) As Integer
            dtMemo = Nothing

            '{### 取得报表选项}
            Dim oForm As option_report.frm_option
            Dim rev As Object
            rev = LoadOption()
            ' With no saved option, SetReportFormat shows the options dialog and saves one, so the
            ' second LoadOption can return it.
            If rev Is Nothing Then
                SetReportFormat()
                rev = LoadOption()
            End If
            oForm = rev

            ' Becomes the first argument of PR_Report_ProjPrice: 1 when the option's report flag
            ' is set, else 0.
            Dim manycopy As Int16 = 0
            If oForm.report Then
                manycopy = 1
            Else
                manycopy = 0
            End If


            Dim isEndTotal As Boolean = False '是否再结尾加上总计
            isEndTotal = oForm.isEndTotal
            ''{提取当前工程的所有项目单位，分析出各个子目表及其组成项目}&Feesort|1|calbase|1|name
            Dim a As String
            ' Appending "" turns a Nothing Setup into an empty string before Split. Each '&' entry
            ' is later split on '|': parts(0) is matched against a fee row's name and parts(2)
            ' holds '*'-separated gljcodes, e.g. "Fee|1|C1*C2".
            a = oForm.Setup & ""
            Dim sPar As String() = a.Split("&")

            Dim sql As String
            Dim dt As DataTable
            ''{提供项目的筛选窗口}
            Dim sel As frmReportPriceSel
            Dim selectedPriceId As ArrayList

            ' The returned table feeds the selection dialog, the progress bar count and the main
            ' item loop.
            sql = " exec PR_Report_ProjPrice  " & manycopy & ",'',2"
            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
            sel = New frmReportPriceSel(dt)
            sel.ShowDialog()
            ' An empty selection prints every item; otherwise only the listed price ids are
            ' printed.
            selectedPriceId = sel._selected
            sel.Dispose()
            Dim w As frmReportPB
            w = New frmReportPB()
            w.Show()
            Dim l As Integer
            l = 1
            Dim TotalRow As Integer
            Dim myCount As Integer
            Dim InsertRows As Integer
            Dim colName() As String
            Dim ColNum() As Integer
            Dim ColCount As Integer
            Dim k As Integer
            Try
                With [cell]
                    Dim i As Integer
                    Dim j As Short
                    j = beginSheetIndex
                    ' The values read here define each item's block. Rows k*TotalRow+1 to
                    ' k*TotalRow+myCount are the header, InsertRows rows of detail follow, and the
                    ' footer runs to (k+1)*TotalRow. colName holds each column's field tag and
                    ' ColNum its digit count.
                    ReportCommon.ReportGetTableProperty(cell, j, TotalRow, InsertRows, ColCount, myCount, colName, ColNum, True)
                    w.setPB(dt.Rows.Count, 0)
                    Dim ShowValueInFee As Boolean = False

                    ' A stored "0" or "1" is used as is; any other value asks once and saves the
                    ' answer, so later runs don't ask again.
                    Dim feeAddpar As String = GeteOptionAddPar()
                    If feeAddpar = "0" Then
                        ShowValueInFee = False
                    ElseIf feeAddpar = "1" Then
                        ShowValueInFee = True
                    Else
                        If MessageBox.Show("费率部分显示取费基础?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                            feeAddpar = "1"
                            ShowValueInFee = True
                        Else
                            feeAddpar = "0"
                            ShowValueInFee = False
                        End If
                        SaveOptionAddPar(feeAddpar)
                    End If

                    Dim ItemRow As DataRow
                    For Each ItemRow In dt.Rows
                        ' When PBAdd returns True the item loop stops early.
                        If w.PBAdd(1) Then
                            Exit For
                        End If
                        ''对构件的处理
                        ''是否需要输出该项目
                        Dim PriceID As Integer = ItemRow("priceid")
                        If selectedPriceId.Count > 0 AndAlso selectedPriceId.IndexOf(PriceID) < 0 Then
                        Else
                            ' Falls back to the sheet's column count when no column tag is TOTAL.
                            ' Brackets are stripped and case ignored, so "[total]" matches.
                            Dim totalColIndex As Integer = .GetCols(j)
                            Dim ic As Integer
                            For ic = 0 To colName.Length - 1
                                If Not colName(ic) Is Nothing AndAlso colName(ic).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                                    totalColIndex = ic
                                    Exit For
                                End If
                            Next

                            ' Price-difference detail rows for this item, consumed only by rows
                            ' whose calbase is {价差}.
                            Dim tmRationDT As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "PR_Report_PricefeeDiff " & PriceID.ToString).Tables(0)
                            Dim ObjectInstance As New Hashtable

                            Dim FeesortID As Integer = ItemRow("FeesortId")
                            Dim PriceAbalyse As New PriceAbalyseReport
                            PriceAbalyse.TheModule = _module
                            PriceAbalyse.FeeSortID = FeesortID
                            Dim manualDT As DataTable
                            Dim measureDT As DataTable
                            ' Supplies manualDT (the fee rows), measureDT (the detail rows) and
                            ' ObjectInstance, which maps a fee row's name to its GljSort text.
                            PriceAbalyse.GenPriceReportTable(PriceID, manualDT, measureDT, ObjectInstance)

                            ReportCommon.InsertCopy(cell, j, k, -1, TotalRow, InsertRows, myCount, ColCount, True)
                            ' The extra placeholders are replaced first. Example with k=0,
                            ' TotalRow=30, myCount=5, InsertRows=20: header rows 1..5, footer rows
                            ' 25..30.
                            ReportFillHeadBottonOther(_module, cell, j, ItemRow, k * TotalRow + 1, k * TotalRow + myCount, k * TotalRow + myCount + InsertRows, (k + 1) * TotalRow)
                            ReportCommon.ReportFillHeadBotton(_module, cell, j, ItemRow, k * TotalRow + 1, k * TotalRow + myCount, k * TotalRow + myCount + InsertRows, (k + 1) * TotalRow)

                            ' i is the next detail row to write; with the numbers above the
                            ' cleared area is rows 5..24.
                            i = k * TotalRow + myCount
                            .ClearArea(1, i, ColCount, i + InsertRows - 1, j, 1)
                            Dim row As DataRow
                            For Each row In manualDT.Rows
                                ' For percent rows, amount becomes the rate and price shows the
                                ' base. Example: amount 200, total 10 gives amount 5 and price
                                ' 200; a zero amount skips the division and shows 0.
                                If ShowValueInFee AndAlso row("unit") = "%" Then
                                    Dim amount As Object, total As Object
                                    amount = row("amount")
                                    total = row("total")
                                    If amount <> 0 Then
                                        row("amount") = total / amount * 100
                                        row("price") = amount
                                    Else
                                        row("amount") = 0
                                        row("price") = amount
                                    End If
                                End If


                                If row("ISSHOW") = True Then
                                    Dim Name As String = row("name")
                                    Dim Calbase As String = row("calbase")
                                    ' A name missing from ObjectInstance gives Nothing, which VB
                                    ' string comparison treats as "". Such a row is printed and
                                    ' gets no detail rows.
                                    Dim GljSort As String = ObjectInstance.Item(row("name"))

                                    ' SemiPrice rows themselves are not printed; only their detail
                                    ' rows from measureDT appear.
                                    If GljSort <> FetchFeeType.SemiPrice.ToString() Then
                                        ReportCommon.InsertCopy(cell, j, k, i, TotalRow, InsertRows, myCount, ColCount, False)
                                        ReportCommon.FillCellData(cell, j, row, i, ColCount, colName, ColNum)
                                        i += 1
                                    End If

                                    Dim strLbmc As String()
                                    strLbmc = Nothing
                                    If GljSort = FetchFeeType.SemiPrice.ToString Then
                                        ' The space-separated codes are handed out in order to the
                                        ' matching detail rows below.
                                        strLbmc = CType(row("UserCode"), String).Split(" ")
                                    End If

                                    ' The GljSort text goes into the filter list as is.
                                    ' OtherConstantFees rows get no detail rows.
                                    If GljSort <> "" And GljSort <> FetchFeeType.OtherConstantFees.ToString Then
                                        measureDT.DefaultView.RowFilter = "GljSort in (" & GljSort & ")"
                                        For ij As Integer = 0 To measureDT.DefaultView.Count - 1
                                            ' Codes beyond the detail row count are dropped, and
                                            ' detail rows beyond the code count keep their own
                                            ' UserCode; the change is made in measureDT itself.
                                            If GljSort = FetchFeeType.SemiPrice.ToString AndAlso ij < strLbmc.Length Then
                                                measureDT.DefaultView(ij).Row("UserCode") = strLbmc(ij)
                                            End If
                                            ReportCommon.InsertCopy(cell, j, k, i, TotalRow, InsertRows, myCount, ColCount, False)
                                            oc = FillCellData(cell, j, measureDT.DefaultView(ij).Row, i, ColCount, colName, ColNum, PriceID)
                                            i += 1
                                        Next

                                    End If

                                    '代入价差计算公式
                                    If Calbase = "{价差}" Then
                                        ' Every Setup entry whose first part equals this row's
                                        ' name adds the listed diff rows and writes their sum back
                                        ' onto the row.
                                        For Each strCalSrc As String In sPar

                                            Dim parts() As String
                                            parts = strCalSrc.Split("|")
                                            Dim name1 As String
                                            name1 = parts(0)

                                            Dim totalprice As Double
                                            totalprice = 0
                                            If name1 = Name Then
                                                Dim userCode As String
                                                userCode = parts(2) '取费基础
                                                If userCode <> "" Then
                                                    Dim NeedCharge As String()
                                                    NeedCharge = userCode.Split("*")
                                                    Dim condition As String
                                                    condition = ""
                                                    For ii As Integer = 0 To NeedCharge.Length - 1
                                                        condition = condition & "'" & NeedCharge(ii) & "',"
                                                    Next
                                                    ' The trailing '' closes the list left by the last
                                                    ' comma. Example: "C1*C2" gives gljcode in
                                                    ' ('C1','C2','').
                                                    condition = "gljcode in (" & condition & "'')"

                                                    '汇总包括的项目
                                                    tmRationDT.DefaultView.RowFilter = condition

                                                    For ii As Integer = 0 To tmRationDT.DefaultView.Count - 1
                                                        ReportCommon.InsertCopy(cell, j, k, i, TotalRow, InsertRows, myCount, ColCount, False)
                                                        FillCellData(cell, j, tmRationDT.DefaultView(ii).Row, i, ColCount, colName, ColNum, PriceID)
                                                        i += 1
                                                        totalprice = totalprice + CType(tmRationDT.DefaultView(ii).Row("total"), Double)
                                                    Next
                                                    ' Searches upward from the next free row for the
                                                    ' nearest row whose column 2 equals the fee name and
                                                    ' puts the sum in its total column. If no row
                                                    ' matches, nothing is written.
                                                    For ii As Integer = i To 0 Step -1
                                                        If .GetCellString(2, ii, j).Equals(Name) Then
                                                            .SetCellDouble(totalColIndex, ii, j, totalprice)
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If


                                        Next
                                    End If

                                End If

                            Next
                            ' Runs only when the written rows still leave room in the detail area.
                            ' It scans upward from the second-to-last detail row for a total label
                            ' (spaces ignored), takes that row's total, clears the row, and
                            ' rewrites label and value on the last detail row.
                            If isEndTotal AndAlso i <= k * TotalRow + myCount + InsertRows - 1 Then '是否超出界限
                                Dim ToTotalprice As Double = 0 '合计后面的值 
                                Dim ToName As String = "合计" '合计后的标识
                                For ii As Integer = k * TotalRow + myCount + InsertRows - 2 To k * TotalRow + myCount Step -1
                                    ToName = .GetCellString(2, ii, j).Replace(" ", "")
                                    If ToName.Equals("合计") Or ToName.Equals("单价合计") Or ToName.Equals("建筑工程单价") Or ToName.Equals("安装工程单价") Then
                                        ToTotalprice = .GetCellDouble(totalColIndex, ii, j)
                                        .ClearArea(0, ii, .GetCols(j), ii, j, 1)
                                        Exit For
                                    End If
                                    ' Resetting after each miss means that, with no label found,
                                    ' the last row gets 合计 and 0.
                                    ToName = "合计"
                                Next
                                .SetCellDouble(totalColIndex, k * TotalRow + myCount + InsertRows - 1, j, ToTotalprice)
                                .SetCellString(2, k * TotalRow + myCount + InsertRows - 1, j, ToName)
                            End If
                            i += 1
                        End If
                    Next
                End With
            Catch ex As Exception
                ' The progress window is closed here because Return skips the later w.Close; both
                ' Finally blocks still run.
                w.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                ' On sheet 0, any row whose unit cell is blank or 元 and whose amount is exactly
                ' 100 has its amount blanked. Errors here are swallowed so they can't replace the
                ' method's result.
                Try
                    Dim i As Integer, j As Integer
                    With [cell]
                        For i = 0 To .GetRows(0)
                            If (.GetCellString(oc(0), i, 0).Trim().Equals("") Or .GetCellString(oc(0), i, 0).Trim().Equals("元")) And .GetCellDouble(oc(1), i, 0) = 100 Then
                                .SetCellString(oc(1), i, 0, "")
                            End If
                        Next

                    End With
                Catch ex As Exception
                End Try
            End Try

            w.Close()
            w = Nothing
            ' When k is above 0, the first TotalRow rows of sheet 0 are deleted.
            If k > 0 Then cell.DeleteRow(1, TotalRow, 0)
            Dim isf As Boolean = True

            Return isf
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try
    End Function
    '设置报表类型等选项
    Public Overrides Function SetReportFormat() As Boolean
        ' Seeds the dialog from the saved option, or from defaults with Cancel disabled when none
        ' is saved. It then builds a new option from the dialog values and asks the fee-base
        ' question every time. It saves and returns True when nothing was saved before or
        ' cpn.Equals finds a difference, and returns False otherwise.
        Dim oFormReportProjPrice As frmReportProjPrice
        Dim strpricediff As String = ""
        Dim cpn As Object
        cpn = LoadOption()
        oFormReportProjPrice = New frmReportProjPrice()
        Dim newOption As Object
        With oFormReportProjPrice
            If cpn Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False
                ._strPriceDiffFee = ""
            Else
                Dim oForm As option_report.frm_option = cpn
                .blnReport = oForm.report
                ._strPriceDiffFee = oForm.Setup
            End If
            ' The connection and the seeded fields are in place before loadSet and ShowDialog.
            .sql = _module.Connection
            .loadSet()
            .ShowDialog()
            ' The new option is read from the dialog however it was closed.
            Dim minute As New option_report.frm_option
            minute.report = oFormReportProjPrice.blnReport
            minute.dblprice = oFormReportProjPrice.dblPriceNum
            minute.Setup = ._strPriceDiffFee
            newOption = minute
            .Dispose()
        End With
        Dim feeAddpar As String = "0"
        ' Unlike WriteWorkSheet, this always asks and overwrites the stored choice.
        If MessageBox.Show("费率部分显示取费基础?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
            feeAddpar = "1"
        End If
        SaveOptionAddPar(feeAddpar)
        If Not cpn Is Nothing Then
            If Not cpn.Equals(newOption) Then
                SaveOption(newOption)
                Return True
            Else
                Return False
            End If
        Else
            SaveOption(newOption)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Walks the header rows, then jumps to the footer rows, over columns 1 to GetCols-1. Only the
    ''' first {...} token in each cell is replaced, and a cell is written only if its text changed.
    ''' Errors are swallowed, and the result is always Nothing.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As PrjModule, ByVal cell As AxCell, ByVal curSheet As Int32, ByVal dtRow As DataRow, ByVal RowHeadBegin As Int32, ByVal RowHeadEnd As Int32, ByVal RowBottonBegin As Int32, ByVal RowBottonEnd As Int32)
        Try
            Dim row, col As Int32
            Dim CellValue, StrValue, strTemp As String

            With cell
                For row = RowHeadBegin To RowBottonEnd
                    ' Skips the detail area; e.g. RowHeadEnd 5 and RowBottonBegin 25 visit rows
                    ' 1..5, then 25..30.
                    If row = RowHeadEnd + 1 Then
                        row = RowBottonBegin
                    End If
                    For col = 1 To .GetCols(curSheet) - 1
                        CellValue = .GetCellString(col, row, curSheet) & ""
                        StrValue = CellValue
                        If InStr(CellValue, "{") > 0 And InStr(CellValue, "}") > 0 And InStr(CellValue, "{") < InStr(CellValue, "}") Then
                            ' InStr is 1-based and Substring 0-based, hence the -1. Example:
                            ' "A{deunit}B" has { at 2 and } at 9, so Substring(1, 8) gives
                            ' "{deunit}".
                            strTemp = CellValue.Substring(InStr(CellValue, "{") - 1, InStr(CellValue, "}") - InStr(CellValue, "{") + 1)
                            ' {deunit}, {DECODE} and {DECODEANDNUM} match in any case.
                            If strTemp.ToUpper = ("{deunit}").ToUpper Then
                                ' The braces are stripped to form the field name, so {deunit}
                                ' reads dtRow("deunit").
                                CellValue = Replace(CellValue, strTemp, dtRow(strTemp.Substring(1, strTemp.Length - 2)))
                            ElseIf strTemp.ToUpper = "{DECODE}" Then                '扩署
                                Dim dtMater As DataTable
                                Dim sqlMater, Materstr As String, strMaterList As String = ""
                                ' Lists the ration codes and amounts linked to this row's priceId
                                ' through ProjPriceAndRation.
                                sqlMater = "select A.rationcode , B.amount " & _
                                            " from ProjRation A, ProjPriceAndRation B " & _
                                            " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                dtMater = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlMater).Tables(0)
                                Dim rowItemDR As DataRow
                                For Each rowItemDR In dtMater.Rows
                                    Materstr = Trim(rowItemDR(0))
                                    strMaterList = strMaterList & "," & Materstr
                                Next
                                If Not strMaterList Is Nothing AndAlso strMaterList.Length > 0 Then
                                    ' Drops the leading comma, e.g. ",R1,R2" becomes "R1,R2"; no
                                    ' linked rows leaves an empty string.
                                    strMaterList = Right(strMaterList, strMaterList.Length - 1)
                                End If
                                CellValue = Replace(CellValue, strTemp, strMaterList)
                            ElseIf strTemp.ToUpper = "{DECODEANDNUM}" Then  '扩署有数量{DECODEANDNUM}
                                Dim dtMater As DataTable
                                Dim sqlMater, Materstr As String, strMaterList As String = ""
                                sqlMater = "select A.rationcode , B.amount " & _
                                            " from ProjRation A, ProjPriceAndRation B " & _
                                            " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                dtMater = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sqlMater).Tables(0)
                                Dim rowItemDR As DataRow
                                For Each rowItemDR In dtMater.Rows
                                    Materstr = Trim(rowItemDR(0))
                                    ' Val turns a blank or non-numeric amount into 0, giving e.g.
                                    ' "R1*2,R2*0".
                                    strMaterList = strMaterList & "," & Materstr & "*" & Val(Trim(rowItemDR(1) & ""))
                                Next
                                If Not strMaterList Is Nothing AndAlso strMaterList.Length > 0 Then
                                    strMaterList = Right(strMaterList, strMaterList.Length - 1)
                                End If
                                CellValue = Replace(CellValue, strTemp, strMaterList)
                            End If
                        End If
                        If StrValue <> CellValue Then
                            .SetCellString(col, row, curSheet, CellValue)
                        End If
                    Next
                Next

            End With
        Catch ex As Exception
        End Try

    End Function
    ''{对一行进行赋值}
    Public Function FillCellData(ByVal [cell] As AxCell, ByVal curSheet As Int32, ByVal DtRow As DataRow, ByVal curRow As Int32, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Int32()
        ''// 返回数量、单价的列号
        Dim Oc(2) As Integer
        ' -1 means no column carries that tag. An exception ends the row early but still returns
        ' the indexes found so far.
        Oc(0) = -1
        Oc(1) = -1

        Try
            With cell
                Dim strValue As String

                ''------构件相关附加信息About single side
                Dim strFieldName As String
                Dim dblNum As Decimal
                Dim strNum As String
                Dim i As Int32, j As Int32
                ''------
                For j = 1 To ColCount
                    ' Tags shorter than three characters are skipped. Stripping the first and last
                    ' character turns "[amount]" into "amount", and unlike TOTAL these tags are
                    ' compared case-sensitively.
                    If strFiled(j).Length > 2 Then
                        strFieldName = strFiled(j).Substring(1, strFiled(j).Length - 2)
                        If strFieldName = "unit" Then
                            Oc(0) = j
                        End If
                        If strFieldName = "amount" Then
                            Oc(1) = j
                        End If
                        If strFieldName = "memo" Then
                            ' Loaded once for all prices. The row's name has quotes doubled so it
                            ' stays a valid filter literal, and only the first matching memo is
                            ' written.
                            If dtMemo Is Nothing Then
                                Dim sqlMemo As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , (select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine  union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlMemo).Tables(0)
                            End If
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(j, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                            End If
                        Else
                            ' A missing field or a DBNull value leaves the cell as it was cleared.
                            If Not DtRow.Table.Columns.Contains(strFieldName) OrElse DtRow(strFieldName) Is System.DBNull.Value Then
                            Else
                                ' Numeric values with a positive digit count are written only when
                                ' above 0, so zero or negative values leave the cell blank.
                                ' Example with 2 digits: 3.14159 is formatted with "#.00" to 3.14.
                                If IsNumeric(DtRow(strFieldName)) And intNumDigital(j) > 0 Then
                                    If DtRow(strFieldName) > 0 Then
                                        dblNum = DtRow(strFieldName)
                                        strNum = New String("0", intNumDigital(j))
                                        dblNum = Format(dblNum, "#." & strNum)
                                        .SetCellDouble(j, curRow, curSheet, Convert.ToDouble(dblNum))
                                    End If
                                Else
                                    ' Non-numeric values, and columns with no digit count, are
                                    ' written as text.
                                    strValue = DtRow(strFieldName)
                                    .SetCellString(j, curRow, curSheet, strValue)
                                End If
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
        End Try
        Return Oc
    End Function

End Class

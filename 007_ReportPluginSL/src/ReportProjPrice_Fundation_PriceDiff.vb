' Builds a unit price analysis sheet with price differences. It loads the report options (opening
' the format dialog first if none are saved), queries the price items, lets the user pick some,
' and writes one block of template rows for each chosen item. WriteWorkSheet drives the run: it
' calls ReportFillHeadBottonOther to resolve placeholders in each block's head and bottom rows,
' and FillCellData to write each detail row. SetReportFormat gathers what WriteWorkSheet later
' reads: the report flag, the price-difference setup string and the fee-base display choice.
' dtMemo is a memo lookup that WriteWorkSheet resets, so FillCellData queries it at most once per
' run.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports ZalbeRex.DataAccess
Imports VbLibrary.DataLayer
Public Class ReportProjPrice_Fundation_PriceDiff
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.11、建筑工程单价分析表(价差)"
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
    ''' Fills one analysis block per selected price item, one below another, on sheet
    ''' beginSheetIndex. An error is shown and False returned; the connection is always unlocked at
    ''' the end.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            _module.LockConnection()

            Dim retPos(2) As Integer
            ' Clearing the memo cache here makes FillCellData reload memos from the current data
            ' on this run, not reuse a table from an earlier run.
            dtMemo = Nothing
            Dim oOptionSet As Object = LoadOption()
            ' When no option is saved yet, the format dialog runs once and saves options, and they
            ' are loaded again so option1 below is filled.
            If oOptionSet Is Nothing Then '尚未选择，首次使用
                SetReportFormat()
                oOptionSet = LoadOption()
            End If

            Dim option1 As option_report.frm_option
            option1 = oOptionSet
            ' The report checkbox becomes 0 or 1 and is passed as the first argument of
            ' PR_Report_ProjPrice.
            Dim flag As Short = 0
            If option1.report Then
                flag = 1
            End If
            Dim isShow As Boolean = False
            isShow = option1.isEndTotal
            ' Setup holds entries separated by "&". Each entry is split on "|" further down: part
            ' 0 is a part name and part 2 a "*"-separated list of material codes, e.g.
            ' "PartA|x|C1*C2".
            Dim FeeSel As String = option1.Setup & ""

            Dim FeeSelFiled() As String = FeeSel.Split("&")
            Dim sql As String = " exec PR_Report_ProjPrice  " & flag & ",''" & ",1"
            Dim ds As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)

            ' Items with pricesort 4 are queried separately and appended to the procedure's rows.
            ' Amount is fixed at 0, code is empty and unit is also aliased as deunit for the
            ' {deunit} placeholder.
            sql = "SELECT c.pricecode as pricecode ," & _
                  " c.priceid,c.feesortID, ''as code, c.name,c.unit ," & _
                  "0 as amount,c.price ," & _
                  "c.constructplan ," & _
                  " c.unit as deunit " & _
                  "  FROM   ItemFetchFeeSort A, " & _
                  " ProjPrice C " & _
                  " where " & _
                  "  A.feesortid = c.feesortid " & _
                  " and c.pricesort=4 order by c.pricecode "

            Dim dt1 As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
            For i As Integer = 0 To dt1.Rows.Count - 1
                ' ImportRow copies only the columns that ds already has, matched by name, so
                ' columns of dt1 missing from ds are dropped.
                ds.ImportRow(dt1.Rows(i))
            Next

            Dim pricezu As frmReportPriceSel
            pricezu = New frmReportPriceSel(ds)
            pricezu.ShowDialog()
            Dim oSelectPrice As ArrayList
            ' An empty selection means no filter: every item is written. IndexOf below compares
            ' with a boxed Integer, so stored IDs must be Integer to match.
            oSelectPrice = pricezu._selected
            pricezu.Dispose()

            Dim frm As New frmReportPB
            frm.Show()

            Dim RowAdd, RowHead, ColCount, RowCol As Integer
            Dim StrField() As String
            Dim intNumDigital() As Integer
            Dim CurrentRowCount As Integer
            Try
                With cell
                    ' Reads the template layout: RowAdd rows per block, RowCol head rows, RowHead
                    ' body rows, the column count, the field name per column and the decimal
                    ' places per column.
                    ReportCommon.ReportGetTableProperty(cell, CShort(beginSheetIndex), RowAdd, RowHead, ColCount, RowCol, StrField, intNumDigital, True)

                    ' The progress bar counts every item, including unselected ones, because PBAdd
                    ' is called before the selection check.
                    frm.setPB(ds.Rows.Count, 0)
                    Dim addStr As String, isSel As Boolean = False
                    addStr = GeteOptionAddPar()
                    ' A stored "0" or "1" is used silently. Any other value asks the user once and
                    ' saves the answer, so later runs do not ask again.
                    If addStr = "0" Then
                        isSel = False
                    ElseIf addStr = "1" Then
                        isSel = True
                    Else
                        If MessageBox.Show("费率部分显示取费基础?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                            addStr = "1"
                            isSel = True
                        Else
                            addStr = "0"
                            isSel = False
                        End If
                        SaveOptionAddPar(addStr)
                    End If
                    For Each dr As DataRow In ds.Rows
                        ' When PBAdd returns True the loop stops and later items are not written.
                        If frm.PBAdd(1) Then Exit For
                        Dim lngPriceID As Integer = CInt(dr("priceid"))
                        If oSelectPrice.Count > 0 Then
                            If oSelectPrice.IndexOf(lngPriceID) < 0 Then Continue For
                        End If
                        ' The price-difference rows for this item are fetched up front and
                        ' filtered later, for each part whose calculation base is the
                        ' price-difference placeholder.
                        Dim dtPriceDiff As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "PR_Report_PricefeeDiff " + lngPriceID.ToString).Tables(0)
                        Dim GLJUnitAmounts As New Hashtable
                        Dim feeSort As Integer = dr("FeesortId")


                        Dim pa As New ZalbeRex.Dialog.EngineePrice.PriceAbalyseReport
                        pa.TheModule = Me._module
                        pa.FeeSortID = feeSort
                        Dim dtrationshow, dtRation As DataTable
                        ' The call fills the display rows, the detail rows and the
                        ' part-name-to-type map that the loop below reads.
                        pa.GenPriceReportTable(lngPriceID, dtrationshow, dtRation, GLJUnitAmounts)


                        ReportCommon.InsertCopy(cell, CShort(beginSheetIndex), CurrentRowCount, -1, RowAdd, RowHead, RowCol, ColCount, True)

                        ' The formulas treat CurrentRowCount as the block number. Example: RowAdd
                        ' 40, RowCol 5, RowHead 30 and block 2 give head rows 81..85 and bottom
                        ' rows 115..120. The local placeholders are resolved first, and the shared
                        ' filler then sees the cells already replaced.
                        ReportFillHeadBottonOther(_module, cell, CShort(beginSheetIndex), dr, CurrentRowCount * RowAdd + 1, CurrentRowCount * RowAdd + RowCol, CurrentRowCount * RowAdd + RowCol + RowHead, (CurrentRowCount + 1) * RowAdd)
                        ReportCommon.ReportFillHeadBotton(_module, cell, CShort(beginSheetIndex), dr, CurrentRowCount * RowAdd + 1, CurrentRowCount * RowAdd + RowCol, CurrentRowCount * RowAdd + RowCol + RowHead, (CurrentRowCount + 1) * RowAdd)

                        Dim CurrentCellRow As Integer
                        CurrentCellRow = CurrentRowCount * RowAdd + RowCol
                        ' Body rows of the block start at the last head row and span RowHead rows.
                        ' They are cleared before detail rows are written into them.
                        cell.ClearArea(1, CurrentCellRow, ColCount, CurrentCellRow + RowHead - 1, CShort(beginSheetIndex), 1)

                        ' vCol defaults to the column count and becomes the index of the field
                        ' named TOTAL, compared without brackets and without regard to case.
                        ' Price-difference sums and the closing total are written there.
                        Dim vCol As Integer = cell.GetCols(CShort(beginSheetIndex))
                        For u As Integer = 0 To StrField.Length - 1
                            If StrField(u) IsNot Nothing Then
                                If StrField(u).Replace("[", "").Replace("]", "").ToUpper().Equals("TOTAL") Then
                                    vCol = u
                                    Exit For
                                End If
                            End If
                        Next


                        For Each dr1 As DataRow In dtrationshow.Rows
                            ' With the fee base shown, a percentage row swaps its values. Example:
                            ' amount 5 and total 20 become amount 20/5*100 = 400, and price
                            ' becomes 5. An amount of 0 becomes amount 0 and price 0, which avoids
                            ' the division.
                            If isSel Then
                                If dr1("unit") = "%" Then
                                    Dim amount As Object = dr1("amount")
                                    Dim mainfees As Object = dr1("total")
                                    If amount <> 0 Then
                                        dr1("amount") = mainfees / amount * 100
                                        dr1("price") = amount
                                    Else
                                        dr1("amount") = 0
                                        dr1("price") = amount
                                    End If
                                End If
                            End If

                            ' Only rows flagged ISSHOW are written. A part missing from
                            ' GLJUnitAmounts gives Nothing, which VB string comparison treats as
                            ' equal to "".
                            If dr1("ISSHOW") = True Then
                                Dim partName As String = dr1("name")
                                Dim FeeCode As String = dr1("calbase") '计算基础作费用名称
                                Dim strType As String = CType(GLJUnitAmounts(partName), String) '取单位的费用类别信息

                                ' Semi-price parts get no line of their own. Only their detail
                                ' rows below are written.
                                If strType <> ZalbeRex.[Static].FetchFeeType.SemiPrice.ToString Then
                                    ReportCommon.InsertCopy(cell, CShort(beginSheetIndex), CurrentRowCount, CurrentCellRow, RowAdd, RowHead, RowCol, ColCount, False)
                                    ReportCommon.FillCellData(cell, CShort(beginSheetIndex), dr1, CurrentCellRow, ColCount, StrField, intNumDigital)
                                    CurrentCellRow = CurrentCellRow + 1
                                End If

                                Dim userCodes() As String = Nothing

                                If strType = ZalbeRex.[Static].FetchFeeType.SemiPrice.ToString Then
                                    ' The part's UserCode is split on spaces. The pieces are
                                    ' assigned in order to its detail rows, and the i < Length
                                    ' check leaves extra rows unchanged when there are fewer codes
                                    ' than rows.
                                    userCodes = CType(dr1("UserCode"), String).Split(Chr(32))
                                End If

                                ' strType is put directly into an IN list, so it must be a
                                ' comma-separated list of GljSort values. An empty type or the
                                ' other-constant-fees type writes no detail rows.
                                If strType <> "" And strType <> ZalbeRex.[Static].FetchFeeType.OtherConstantFees.ToString Then
                                    Dim i As Integer
                                    dtRation.DefaultView.RowFilter = "GljSort in (" & strType & ")"
                                    For i = 0 To dtRation.DefaultView.Count - 1
                                        If strType = ZalbeRex.[Static].FetchFeeType.SemiPrice.ToString AndAlso i < userCodes.Length Then
                                            dtRation.DefaultView.Item(i).Row("UserCode") = userCodes(i)
                                        End If
                                        ReportCommon.InsertCopy(cell, CShort(beginSheetIndex), CurrentRowCount, CurrentCellRow, RowAdd, RowHead, RowCol, ColCount, False)
                                        ' retPos keeps only the unit and amount columns from the
                                        ' last detail row written. The Finally block uses them to
                                        ' clean the sheet.
                                        retPos = FillCellData(cell, CShort(beginSheetIndex), dtRation.DefaultView.Item(i).Row, CurrentCellRow, ColCount, StrField, intNumDigital, lngPriceID)
                                        CurrentCellRow = CurrentCellRow + 1
                                    Next
                                End If
                                ' Price-difference rows are written only for a part whose
                                ' calculation base is exactly this placeholder, and only for setup
                                ' entries whose name equals the part name.
                                If FeeCode = "{价差}" Then

                                    For i As Integer = 0 To FeeSelFiled.Length - 1
                                        Dim tempstr() As String = FeeSelFiled(i).Split("|")
                                        Dim NameID As String = tempstr(0)
                                        Dim amount As Double = 0
                                        If NameID = partName Then
                                            Dim Func As String = tempstr(2)

                                            If Func <> "" Then
                                                Dim retPriceDiff() As String = Func.Split("*")
                                                Dim sret As String = ""
                                                For k As Integer = 0 To retPriceDiff.Length - 1
                                                    sret += "'" & retPriceDiff(k) & "',"
                                                Next
                                                ' The trailing '' closes the list after the last
                                                ' comma. For example, "C1*C2" becomes gljcode in
                                                ' ('C1','C2','').
                                                sret = "gljcode in (" & sret & "'')"
                                                dtPriceDiff.DefaultView.RowFilter = sret
                                                For j As Integer = 0 To dtPriceDiff.DefaultView.Count - 1
                                                    ReportCommon.InsertCopy(cell, CShort(beginSheetIndex), CurrentRowCount, CurrentCellRow, RowAdd, RowHead, RowCol, ColCount, False)
                                                    FillCellData(cell, CShort(beginSheetIndex), dtPriceDiff.DefaultView.Item(j).Row, CurrentCellRow, ColCount, StrField, intNumDigital, lngPriceID)
                                                    CurrentCellRow = CurrentCellRow + 1
                                                    ' The totals of the rows written for this entry are
                                                    ' summed. amount starts at 0 again for each setup
                                                    ' entry.
                                                    amount += CDbl(dtPriceDiff.DefaultView.Item(j).Row("total"))
                                                Next
                                                ' The scan goes up from the current row, back into
                                                ' earlier blocks if needed. The lowest row whose
                                                ' column 2 equals the part name receives the sum.
                                                For k As Integer = CurrentCellRow To 0 Step -1
                                                    If cell.GetCellString(2, k, CShort(beginSheetIndex)).Equals(partName) Then
                                                        cell.SetCellDouble(vCol, k, CShort(beginSheetIndex), amount)
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Next

                                End If
                            End If
                        Next
                        '将一费用部件填充完后填合计部分
                        If isShow AndAlso CurrentCellRow <= CurrentRowCount * RowAdd + RowCol + RowHead - 1 Then
                            Dim queryType As String = "合计"
                            Dim total As Double = 0.0
                            For i As Integer = CurrentRowCount * RowAdd + RowCol + RowHead - 2 To CurrentRowCount * RowAdd + RowCol Step -1
                                queryType = cell.GetCellString(2, i, CShort(beginSheetIndex)).Replace(" ", "")
                                ' The first of the listed labels found from the bottom gives its
                                ' total. That row is cleared, and the value and label move to the
                                ' last body row. If none is found, the total stays 0 and the label
                                ' is reset to its default.
                                If (queryType.Equals("合计") Or queryType.Equals("单价合计") Or queryType.Equals("建筑工程单价") Or queryType.Equals("安装工程单价")) Then
                                    total = cell.GetCellDouble(vCol, i, CShort(beginSheetIndex))
                                    cell.ClearArea(0, i, cell.GetCols(CShort(beginSheetIndex)), i, CShort(beginSheetIndex), 1)
                                    Exit For
                                Else
                                    queryType = "合计"
                                End If
                            Next
                            cell.SetCellDouble(vCol, CurrentRowCount * RowAdd + RowCol + RowHead - 1, CShort(beginSheetIndex), total)
                            cell.SetCellString(2, CurrentRowCount * RowAdd + RowCol + RowHead - 1, CShort(beginSheetIndex), queryType)

                        End If
                        CurrentCellRow = CurrentCellRow + 1
                    Next
                End With
            Catch ex As Exception
                ' The progress form is closed before rethrowing, and the outer handler shows the
                ' message.
                frm.Close()
                Throw
            Finally
                Try
                    With cell
                        Dim row As Integer
                        ' On sheet 0, an amount of exactly 100 is blanked where the unit is empty
                        ' or equals the listed currency label. Any error in this scan is ignored.
                        For row = 0 To .GetRows(0)
                            If (.GetCellString(retPos(0), row, 0).Trim.Equals("") Or .GetCellString(retPos(0), row, 0).Trim.Equals("元")) And .GetCellDouble(retPos(1), row, 0) = 100 Then
                                .SetCellString(retPos(1), row, 0, "")
                            End If
                        Next
                    End With
                Catch ex As Exception
                End Try
            End Try
            frm.Close()
            frm = Nothing
            ' When CurrentRowCount is above 0, RowAdd rows starting at row 1 of sheet 0 are
            ' deleted.
            If CurrentRowCount > 0 Then
                cell.DeleteRow(1, RowAdd, 0)
            End If
            Dim blnVisible As Boolean = True

            WriteWorkSheet = blnVisible
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Unlocking happens in Finally, so it also runs after the error message is shown.
            _module.UnLockConnection()
        End Try
    End Function

#Region "IReportFormat 成员"

    ''' <summary>
    ''' Always True, so the framework treats this report as having a format dialog.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean

        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Memo lookup rows are loaded lazily by FillCellData and reset at the start of WriteWorkSheet.
    ''' </summary>
    Private dtMemo As DataTable
    Public Overrides Function SetReportFormat() As Boolean
        Dim optionFrom As Object = LoadOption()
        Dim Form1 As New frmReportProjPrice
        Dim bResult As Boolean
        Dim frm As option_report.frm_option
        With Form1
            ' With no saved options, the dialog opens with the report flag on and Cancel disabled,
            ' so a first setup cannot be cancelled.
            If optionFrom Is Nothing Then
                .blnReport = True
                .btnCancel.Enabled = False
                ._strPriceDiffFee = ""
            Else
                Dim option1 As option_report.frm_option
                option1 = optionFrom

                .blnReport = option1.report
                ._strPriceDiffFee = option1.Setup
            End If
            .sql = _module.Connection
            .loadSet()
            .ShowDialog()

            ' The new option object is built from the dialog's fields whatever button closed it,
            ' and only then is the dialog disposed.
            frm = New option_report.frm_option
            frm.report = .blnReport
            frm.dblprice = .dblPriceNum
            frm.Setup = ._strPriceDiffFee
            .Dispose()
        End With
        Dim addStr As String = "0"
        ' Unlike WriteWorkSheet, this always asks about the fee base and saves the answer.
        If MessageBox.Show("费率部分显示取费基础?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            addStr = "1"
        End If
        SaveOptionAddPar(addStr)
        ' Options are saved and True is returned only when none existed or Equals reports a
        ' difference. Otherwise the result stays False.
        If optionFrom Is Nothing OrElse (Not optionFrom.Equals(frm)) Then
            SaveOption(frm)

            bResult = True
        End If
        Return bResult
    End Function
    ''' <summary>
    ''' Resolves the first {…} placeholder in each cell of the head and bottom rows, from column 1
    ''' to the column before last. Errors are swallowed, and no return value is set, so the result
    ''' is Nothing.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer) As Object
        Try
            For i As Integer = RowHeadBegin To RowBottonEnd
                ' Jumping the loop variable skips the body rows between RowHeadEnd and
                ' RowBottonBegin.
                If i = RowHeadEnd + 1 Then i = RowBottonBegin
                For j As Integer = 1 To cell.GetCols(curSheet) - 1
                    Dim k1, k2, FiledCode As String
                    k1 = cell.GetCellString(j, i, curSheet) & ""
                    k2 = k1
                    If InStr(k1, "{") > 0 And InStr(k1, "}") > 0 And InStr(k1, "{") < InStr(k1, "}") Then
                        ' InStr is 1-based and Substring is 0-based. For "A{deunit}B", InStr gives
                        ' 2 and 9, so Substring(1, 8) yields "{deunit}". Only the first
                        ' placeholder in a cell is handled.
                        FiledCode = k1.Substring(InStr(k1, "{") - 1, InStr(k1, "}") - InStr(k1, "{") + 1)
                        ' Both sides are upper-cased, so placeholders match without regard to
                        ' case. The braces are stripped to name the column of dtRow.
                        If FiledCode.ToUpper = "{deunit}".ToUpper Then
                            k1 = Replace(k1, FiledCode, dtRow(FiledCode.Substring(1, FiledCode.Length - 2)))
                        ElseIf FiledCode.ToUpper = "{DECODE}" Then
                            ' Lists the ration codes linked to the price item, comma-separated.
                            ' Codes are trimmed, and an item with no rations gives an empty
                            ' string.
                            Dim sRationCode, sRationCodes, sql As String
                            sRationCodes = ""
                            sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                            Dim rationDt As DataTable
                            rationDt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)
                            For Each r As DataRow In rationDt.Rows
                                sRationCode = Trim(r(0))
                                sRationCodes = sRationCodes & "," & sRationCode
                            Next
                            If sRationCodes.Length > 0 Then
                                ' Drops the leading comma: ",A1,B2" becomes "A1,B2".
                                sRationCodes = Microsoft.VisualBasic.Right(sRationCodes, sRationCodes.Length - 1)
                            End If
                            k1 = Replace(k1, FiledCode, sRationCodes)
                        ElseIf FiledCode.ToUpper = "{DECODEANDNUM}" Then
                            Dim sRationCode, sCodeNums, sql As String
                            sCodeNums = ""
                            sql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B " & _
                                " where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                            Dim rationDt As DataTable
                            rationDt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, sql).Tables(0)
                            For Each r As DataRow In rationDt.Rows
                                sRationCode = Trim(r(0))

                                ' Each code is followed by its amount through Val. Code A1 with
                                ' amount " 2.5" gives "A1*2.5", and an empty amount gives 0.
                                sCodeNums = sCodeNums & "," & sRationCode & "*" & Val(Trim(r(1) & ""))
                            Next
                            If sCodeNums.Length > 0 Then
                                sCodeNums = Microsoft.VisualBasic.Right(sCodeNums, sCodeNums.Length - 1)
                            End If
                            k1 = Replace(k1, FiledCode, sCodeNums)
                        End If
                    End If
                    ' A cell is written back only when its text changed.
                    If k2 <> k1 Then cell.SetCellString(j, i, curSheet, k1)
                Next
            Next

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Writes one row for columns 1..ColCount, taking the field names from strFiled with the
    ''' brackets stripped. Returns the column positions of unit and amount, or -1 for a missing one.
    ''' A field DtRow lacks is skipped; other errors are swallowed.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer) As Integer()
        ' Both positions stay -1 unless a unit or amount field appears among the columns.
        Dim RetPos(2) As Integer
        RetPos(0) = -1
        RetPos(1) = -1
        Try
            With cell
                For i As Integer = 1 To ColCount
                    Dim f As String
                    ' Column 0 is never read, and field names of two characters or fewer, such as
                    ' "[]", are skipped.
                    If strFiled(i).Length > 2 Then
                        f = strFiled(i).Substring(1, strFiled(i).Length - 2)
                        If f = "unit" Then RetPos(0) = i
                        If f = "amount" Then RetPos(1) = i
                        If f = "memo" Then
                            ' The memo query runs on the first memo column of a run and is then
                            ' filtered for each row.
                            If dtMemo Is Nothing Then
                                Dim sql As String
                                sql = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A " & _
                                          " , ProjPriceAndRation B , (select gljcode,name from PriceManual  union select gljcode,name from priceMaterial  union select gljcode,name from pricemachine  union select  gljcode,name from priceassort union select Pricecode gljcode,name from ProjPrice where pricesort=4) as C where a.rationid=b.rationid " & _
                                        " and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                dtMemo = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)

                            End If
                            ' Quotes in the name are doubled to keep the filter literal valid.
                            ' Only the first matching memo is written.
                            dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & (DtRow("name") & "").Replace("'", "''") & "'"
                            If dtMemo.DefaultView.Count >= 1 Then
                                .SetCellString(i, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                            End If

                        ElseIf DtRow.Table.Columns.Contains(f) AndAlso DtRow(f) IsNot DBNull.Value Then
                            ' With decimal places set, a number is written only if it is positive.
                            ' It is rounded through Format: 3.14159 with 2 places becomes "3.14"
                            ' and then 3.14. Zero and negative values leave the cell unwritten.
                            If IsNumeric(DtRow(f)) And intNumDigital(i) > 0 Then
                                If DtRow(f) > 0 Then
                                    Dim aa As Decimal
                                    Dim bb As String
                                    aa = CDec(DtRow(f))
                                    bb = New String("0", intNumDigital(i))
                                    aa = Format(aa, "#." & bb)
                                    .SetCellDouble(i, curRow, curSheet, aa)
                                End If
                            Else
                                ' Non-numeric values, and numbers in columns with no decimal
                                ' places set, are written as text.
                                Dim j As String
                                j = DtRow(f)
                                .SetCellString(i, curRow, curSheet, j)
                            End If
                        End If
                    End If

                Next
            End With
        Catch ex As Exception
        End Try
        Return RetPos
    End Function

#End Region

End Class

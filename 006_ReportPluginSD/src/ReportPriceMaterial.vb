' Fills the main-material budget price summary sheet from the PriceMaterial and PriceMaterialComp
' tables, with a user-chosen set of extra columns. SetReportFormat shows the MaterialSetUp dialog
' over the saved option string and saves the edited string when it changes. WriteWorkSheet calls
' SetReportFormat first when no option exists yet. It then queries the rows and turns each
' comma-separated option entry into a header caption plus a "[field]" marker. It re-reads the
' table layout so the new columns count, grows the body to fit, and writes one numbered sheet row
' per query row.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports VbLibrary.DataLayer
Public Class ReportPriceMaterial
    Inherits ReportBase
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ReportName = "2.3、主要材料预算价格汇总表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "2、概算附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            TempletFileName = "概算附表_主要材料预算价格汇总表.cll"
        End Get
    End Property
    Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Seeds MaterialSetUp with the saved option string and the module connection, and reads the
    ''' edited string back before disposing the form. Returns True only when it saves a string,
    ''' which happens when none existed before or the new one differs. An unchanged string, or a
    ''' swallowed exception, yields the default False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Try
            _module.LockConnection()
            Dim frm As New MaterialSetUp
            Dim strSetup = LoadOption()
            With frm
                .strSetup = strSetup
                .sql = _module.Connection
                .loadData()
                .ShowDialog()
                Dim CurSetup As String = .strSetup
                .Dispose()
                ' A Nothing saved string always counts as a change, so the first run stores
                ' whatever the dialog returns.
                If strSetup Is Nothing OrElse Not strSetup.Equals(CurSetup) Then
                    SaveOption(CurSetup)
                    Return True
                End If
            End With
        Catch ex As Exception
        Finally
            ' Releases the lock on every exit, including the Return inside the With block.
            _module.UnLockConnection()
        End Try

    End Function

    ''' <summary>
    ''' Writes only into the sheet at beginSheetIndex; endSheetIndex is not read. Returns True once
    ''' every query row is written. Returns False when no option string can be obtained or a sheet
    ''' step throws.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            Dim iBOT As Integer = 0
            Dim iMID As Integer = 0
            Dim curRow As Integer
            Dim HeadTopIndex As Integer
            Dim HeadHeight As Integer
            Dim FootBottomIndex As Integer
            Dim index As Short
            Dim dd() As Integer
            Dim iCols As Integer
            Dim FormatS() As String
            Dim n As Integer

            Dim sngList As Integer
            Dim sngCurList As Integer
            Dim dec As Decimal
            Dim str As String
            Dim FieldItem As String

            Dim dt As DataTable

            Dim TempValue As Object
            If LoadOption Is Nothing Then '初始化设置
                SetReportFormat()
            End If
            TempValue = LoadOption()
            ' Still Nothing means the dialog produced no string, so the sheet is left untouched.
            If TempValue Is Nothing Then
                Return False
            End If

            Dim str2 As String = CType(TempValue, String)
            _module.LockConnection()

            ' Same parts and ordering scheme as the 3.03_1 sheet. Composites and materials with
            ' mastergive=1 use orderSecond 1, the plain main materials 3. Components use 2,
            ' and their parent-prefixed orderMain places them after their parent within the same
            ' order1 class.
            Dim TempStr As String = "select *,case treeid when 22 then 0 when 2 then 0 when 3 then 0 " _
                                 & " when 4 then 0 when 5 then 0 when 6 then 0 when 7 then 0 " _
                                 & "  when  23  then 1  when  8  then 2   when  10  then 3 when 11 then 3 when 12 then 3 when 81 then 3 " _
                                 & " when  13  then 4 when 14 then 4 when 15 then 4 when 41 then 4 " _
                                 & " when 42 then 4 else 500  end as order1, " _
                                 & " gljcode as orderMain, " _
                                 & "                1 as orderSecond from PriceMaterial where gljcode in(select gljcode from PriceMaterialComp)" _
                                 & " union  select *,case treeid when 22 then 0 when 2 then 0 when 3 then 0 " _
                                 & " when 4 then 0 when 5 then 0 when 6 then 0 when 7 then 0 " _
                                 & "  when  23  then 1  when  8  then 2   when  10  then 3 when 11 then 3 when 12 then 3 when 81 then 3 " _
                                 & " when  13  then 4 when 14 then 4 when 15 then 4 when 41 then 4 " _
                                 & " when 42 then 4 else 500  end as order1, " _
                                 & " gljcode as orderMain, " _
                                 & " 1 as orderSecond from PriceMaterial where " _
                                 & " mastergive=1 " _
                                 & " union   select A.*, case A.treeid when 22 then 0 when 2 then 0 when 3 then 0 " _
                                 & " when 4 then 0 when 5 then 0 when 6 then 0 when 7 then 0 " _
                                 & "  when  23  then 1  when  8  then 2   when  10  then 3 when 11 then 3 when 12 then 3 when 81 then 3 " _
                                 & " when  13  then 4 when 14 then 4 when 15 then 4 when 41 then 4 " _
                                 & " when 42 then 4 else 500  end as order1, " _
                                 & "B.gljcode + A.gljcode  as orderMain,2" _
                                 & " as orderSecond from PriceMaterial A,PriceMaterialComp B where A.gljcode" _
                                 & " in(select detailgljcode from PriceMaterialComp) and A.gljcode=B.detailgljcode   union " _
                                 & " select *,case treeid when 22 then 0 when 2 then 0 when 3 then 0 " _
                                 & " when 4 then 0 when 5 then 0 when 6 then 0 when 7 then 0 " _
                                 & "  when  23  then 1  when  8  then 2   when  10  then 3 when 11 then 3 when 12 then 3 when 81 then 3 " _
                                 & " when  13  then 4 when 14 then 4 when 15 then 4 when 41 then 4 " _
                                 & " when 42 then 4 else 500  end as order1, " _
                                 & " 'ZZZZ' as orderMain, " _
                                 & "                3 as orderSecond from PriceMaterial where gljcode not " _
                                 & "in(select gljcode from PriceMaterialComp union select detailgljcode" _
                                 & " from PriceMaterialComp ) " _
                                 & " and   Price>0  and not(gljcode in  ('C110010', 'C110020','C110030' ) " _
                                 & "  or (left(GljCode,7) in ('C110010','C110020','C110030') and memo " _
                                 & " in('电' , '风'  ,'水'))) " _
                                 & "  and mastergive=0 and IsMainMaterial =1 order by order1,orderMain,orderSecond "
            ' UNION, not UNION ALL, merges the identical rows that the first two branches give a
            ' composite with mastergive=1. A component used by two composites appears twice, once
            ' under each parent, because orderMain differs. treeid values outside the listed ones
            ' get order1 500 and sort last. The DataTable's row order becomes the sheet's row
            ' order.
            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, TempStr).Tables(0)

            Dim frm As New frmReportPB
            frm.Show()
            frm.Close()
            Try
                With cell
                    .ReDraw()
                    .Refresh()
                    .PrintGetBottomTitle(iBOT, iMID)
                    index = beginSheetIndex

                    ' First layout read. The HeadTopIndex it returns fixes curRow as the marker
                    ' row, where each column's "[field]" text sits. Captions sit at curRow - 1 and
                    ' the group header at curRow - 2.
                    ReportCommon.ReportGetTableProperty(cell, index, HeadHeight, FootBottomIndex, iCols, HeadTopIndex, FormatS, dd, False)
                    curRow = HeadTopIndex
                    sngCurList = 1


                    Dim tempHead As String

                    tempHead = str2

                    Dim d() As Char
                    d = New Char() {","}
                    Dim st() As String
                    st = tempHead.Split(d)
                    ' With a single entry, the template's column 5 takes that entry (an empty
                    ' list leaves it as it stands). Three entries widen it into columns 5 to 7.
                    If st.Length > 1 Then

                        ' Columns are inserted after column 5, so the template's column 5 stays
                        ' first in the group and every column to its right shifts by st.Length -
                        ' 1.
                        .InsertCol(6, st.Length - 1, 0)
                        '扩大列

                        For n = 0 To st.Length - 1

                            ' The caption keeps the entry as typed; only the marker is rewritten,
                            ' so "运杂费" is filled from the driveSortFee field.
                            .SetCellString(n + 5, curRow - 1, index, st(n))
                            If st(n) = "运杂费" Then
                                st(n) = "driveSortFee"
                            End If

                            .SetCellString(n + 5, curRow, index, "[" + st(n) + "]")
                        Next
                        ' Row curRow - 2 becomes one header over the whole group, and rows 1 and 2
                        ' are merged again across the new full width.
                        .MergeCells(5, curRow - 2, 5 + st.Length - 1, curRow - 2)
                        .MergeCells(1, 1, .GetCols(index), 1)
                        .MergeCells(1, 2, .GetCols(index), 2)
                    ElseIf st(0) <> "" Then
                        .SetCellString(5, curRow - 1, index, st(0))
                        If st(0) = "运杂费" Then
                            st(0) = "driveSortFee"
                        End If
                        .SetCellString(5, curRow, index, "[" + st(0) + "]")
                    End If
                    HeadTopIndex = 0
                    ' The second read passes True after HeadTopIndex is zeroed, so FormatS and dd
                    ' now cover the widened columns that the row loop indexes by column number.
                    ReportCommon.ReportGetTableProperty(cell, index, HeadHeight, FootBottomIndex, iCols, HeadTopIndex, FormatS, dd, True)
                    '填表头
                    ReportCommon.ReportFillHeadBotton(_module, cell, index, Nothing, 1, HeadTopIndex, HeadTopIndex + FootBottomIndex, HeadHeight)

                    ' FootBottomIndex is used as the template's body row count. Example with 20:
                    ' 45 rows give quotient 2 and remainder 5, so 40 rows are inserted for a body
                    ' of 60. Exactly 40 rows give remainder 0, so 20 are inserted.
                    If dt.Rows.Count > FootBottomIndex Then
                        Try
                            Dim IfHaveDec = 0
                            Dim RowsMount = 0
                            Dim newRows = 0
                            RowsMount = Math.DivRem(dt.Rows.Count, FootBottomIndex, IfHaveDec)
                            If IfHaveDec = 0 Then
                                newRows = dt.Rows.Count - FootBottomIndex
                            Else
                                newRows = FootBottomIndex * RowsMount
                            End If

                            ' A FootBottomIndex of 0 makes DivRem throw; this handler only shows
                            ' the stack trace, and writing continues.
                            .InsertRow(HeadTopIndex + 1, newRows, index)
                        Catch ex As Exception
                            MessageBox.Show(ex.StackTrace)

                        End Try

                    End If
                    .ClearArea(1, HeadTopIndex, .GetCols(0), HeadTopIndex + FootBottomIndex, 0, 1)


                    ' sngList starts at HeadTopIndex and has it subtracted on write, so numbering
                    ' starts at 1.
                    sngList = HeadTopIndex  '序号
                    Dim IfOrderSecondb As Boolean = False
                    For Each row As DataRow In dt.Rows

                        ' Composites, mastergive=1 rows and plain main materials (orderSecond 1 or
                        ' 3) take the next number. Components (2) get a blank number cell and
                        ' leave the count unchanged. Example: orderSecond 1, 2, 2, 3 gives 1,
                        ' blank, blank, 2.
                        If row("orderSecond") = 1 Or row("orderSecond") = 3 Then
                            sngList = sngList + 1
                            IfOrderSecondb = False

                        Else
                            IfOrderSecondb = True

                        End If

                        If IfOrderSecondb = True Then
                            .SetCellString(1, curRow, 0, "")
                        Else
                            .SetCellDouble(1, curRow, 0, sngList - HeadTopIndex)

                        End If


                        For i = 1 To .GetCols(index) - 1
                            ' A "[1]" marker in column 1 stands for the row number already
                            ' written, so that column is skipped.
                            If (CStr(FormatS(1) + "") = "[1]") And i = 1 Then
                                Continue For
                            ElseIf (FormatS(i) & "").Length > 2 Then
                                ' The brackets are stripped to get a query column name; a name the
                                ' query lacks makes row() throw, which ends in the error box and
                                ' False.
                                FieldItem = FormatS(i).Substring(1, FormatS(i).Length - 2)
                                If Not row(FieldItem) Is DBNull.Value Then

                                    ' A positive number in a column with dd(i) > 0 is rounded to
                                    ' that many places; for example, 12.3456 with dd(i)=2 formats
                                    ' with "#.00" to 12.35. Zero and negative values stay blank.
                                    ' Numbers in a dd(i)=0 column, and all non-numeric values, are
                                    ' written as text.
                                    If IsNumeric(row(FieldItem)) And dd(i) > 0 Then

                                        If row(FieldItem) > 0 Then
                                            'dec 后保留几位
                                            dec = row(FieldItem)
                                            str = New String(CChar("0"), dd(i))
                                            dec = Format(dec, "#." & str)
                                            .SetCellDouble(i, curRow, index, CDbl(dec))
                                        End If
                                    Else
                                        str = CStr(row(FieldItem))
                                        .SetCellString(i, curRow, index, str)
                                    End If
                                End If
                            End If


                        Next

                        curRow = curRow + 1
                        n = n + 1

                    Next
                End With

                Return True
            Catch ex As Exception
                MessageBox.Show("材料单价表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
            End Try

        Catch ex As Exception
            ' Failures before the sheet work, such as in the query, show their message and return
            ' the default False.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try
    End Function
End Class

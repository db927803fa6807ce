' Fills the main-material budget price calculation sheet using the same query and option-driven
' column scheme as ReportPriceMaterial. The header differs: when the option list has more than one
' entry, "每吨运费" and "单位毛重" each get a column inserted at column 5, ahead of the group, with a
' two-row merged caption. movecount records how far those insertions push the group right. The
' group's top header text at column 5 is saved beforehand and written back over the group's new
' first column. Row filling works as in ReportPriceMaterial, except that the body is cleared
' across iCols columns.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports VbLibrary.DataLayer
Public Class ReportPriceMaterial01
    Inherits ReportBase
    Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ReportName = "3.03_1、主要材料预算价格计算表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            TempletFileName = "概算附件附表_主要材料预算价格计算表(1).cll"
        End Get
    End Property
  Public Overrides ReadOnly Property NeedSetFormat() As Boolean
    Get
      Return True
    End Get
  End Property
  ''' <summary>
  ''' Returns True only when the dialog's string is new or differs from the saved one, and then
  ''' saves it. An unchanged string, or a swallowed exception, gives the default False.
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
  ''' Writes only into the sheet at beginSheetIndex; endSheetIndex is not read. Returns False when
  ''' no option string exists after the dialog or when a sheet step throws.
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
      ' Without saved columns, the setup dialog runs first so there is an option string to build
      ' from.
      If LoadOption Is Nothing Then '初始化设置
          SetReportFormat()
      End If
      TempValue = LoadOption()
      If TempValue Is Nothing Then
        Return False
      End If

    Dim str2 As String = CType(TempValue, String)
      _module.LockConnection()

      Dim TempStr As String ="select *,case treeid when 22 then 0 when 2 then 0 when 3 then 0 " _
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
                            & " union  select A.*,case A.treeid when 22 then 0 when 2 then 0 when 3 then 0 " _
                            & " when 4 then 0 when 5 then 0 when 6 then 0 when 7 then 0 " _
                            & "  when  23  then 1  when  8  then 2   when  10  then 3 when 11 then 3 when 12 then 3 when 81 then 3 " _
                            & " when  13  then 4 when 14 then 4 when 15 then 4 when 41 then 4 " _
                            & " when 42 then 4 else 500  end as order1, " _
                            & " B.gljcode + A.gljcode  as orderMain,2" _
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
      ' The query matches ReportPriceMaterial's, so the composites, components and plain main
      ' materials are ordered the same way in both sheets.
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

                ' This read fixes curRow as the marker row, with captions at curRow - 1 and the
                ' group header at curRow - 2.
                ReportCommon.ReportGetTableProperty(cell, index, HeadHeight, FootBottomIndex, iCols, HeadTopIndex, FormatS, dd, False)
                curRow = HeadTopIndex
                sngCurList = 1

                Dim tmp2 As String
                ' The group header text is saved here because the insertions below shift column 5
                ' to the right.
                tmp2 = .GetCellString(5, curRow - 2, 0)

                Dim tempHead As String

                tempHead = str2

                Dim d() As Char
                d = New Char() {","}
                Dim st() As String
                st = tempHead.Split(d)
                ' With a single entry, the template's column 5 takes that entry (an empty list
                ' leaves it as it stands).
                If st.Length > 1 Then
                    ' movecount counts the dedicated columns inserted. dec1 and dec2 keep the list
                    ' position of each special entry, and -1 means the entry is absent.
                    Dim movecount As Integer = 0
                    Dim dec1 As Integer = -1
                    Dim dec2 As Integer = -1
                    For n = 0 To st.Length - 1

                        ' Each match inserts a fresh column 5, merges its two caption rows into
                        ' one cell and writes its marker. A duplicate entry inserts again, and
                        ' dec1 keeps the last position.
                        If st(n) = "每吨运费" Then
                            .InsertCol(5, 1, 0)
                            movecount = movecount + 1
                            .MergeCells(5, curRow - 2, 5, curRow - 1)
                            .SetCellString(5, curRow, index, "[每吨运费]")
                            .SetCellString(5, curRow - 2, index, "每吨运费(元)")
                            dec1 = n
                        End If
                    Next
                    ' This loop runs after the first one, so when both entries are present "单位毛重"
                    ' ends up at column 5 and "每吨运费" at column 6.
                    For n = 0 To st.Length - 1

                        If st(n) = "单位毛重" Then
                            .InsertCol(5, 1, 0)
                            movecount = movecount + 1
                            .MergeCells(5, curRow - 2, 5, curRow - 1)
                            .SetCellString(5, curRow, index, "[单位毛重]")
                            .SetCellString(5, curRow - 2, index, "单位毛重(吨)")
                            dec2 = n
                        End If
                    Next

                    ' The group now starts at 5 + movecount and is widened as in
                    ' ReportPriceMaterial. Special entries still get a generic column here, which
                    ' the deletions below remove.
                    .InsertCol(6 + movecount, st.Length - 1, 0)
                    '扩大列

                    For n = 0 To st.Length - 1

                        .SetCellString(n + 5 + movecount, curRow - 1, index, st(n))
                        If st(n) = "运杂费" Then
                            st(n) = "driveSortFee"
                        End If

                        ' Only the marker is renamed, so the caption still reads "运杂费" while the
                        ' values come from driveSortFee.
                        .SetCellString(n + 5 + movecount, curRow, index, "[" + st(n) + "]")
                    Next

                    ' Example: "A,每吨运费,单位毛重" gives dec1=1, dec2=2 and movecount=2. The template's
                    ' column 5 is now column 7, and InsertCol(8, 2) widens the group to columns 7
                    ' to 9 with A, 每吨运费, 单位毛重. Column 9 is deleted before column 8, so the lower
                    ' index still points at its column. The result is 单位毛重, 每吨运费, A in columns 5
                    ' to 7. dec1 equals dec2 only when both are -1, and then nothing is deleted.
                    If dec1 > dec2 Then

                        If dec2 > -1 Then
                            .DeleteCol(5 + movecount + dec1, 1, 0)
                            .DeleteCol(5 + movecount + dec2, 1, 0)
                        Else
                            .DeleteCol(5 + movecount + dec1, 1, 0)
                        End If
                    ElseIf dec1 < dec2 Then
                        If dec1 > -1 Then
                            .DeleteCol(5 + movecount + dec2, 1, 0)
                            .DeleteCol(5 + movecount + dec1, 1, 0)
                        Else
                            .DeleteCol(5 + movecount + dec2, 1, 0)
                        End If
                    End If
                    .MergeCells(5 + movecount, curRow - 2, 5 + st.Length - 1, curRow - 2)
                    .MergeCells(1, 1, .GetCols(index), 1)
                    .MergeCells(1, 2, .GetCols(index), 2)
                    ' Restores the saved header text over the group's new first column.
                    .SetCellString(5 + movecount, curRow - 2, 0, tmp2)
                ElseIf st(0) <> "" Then
                    .SetCellString(5, curRow - 1, index, st(0))
                    If st(0) = "运杂费" Then
                        st(0) = "driveSortFee"
                    End If
                    .SetCellString(5, curRow, index, "[" + st(0) + "]")
                End If
                HeadTopIndex = 0
                ' The second read passes True after HeadTopIndex is zeroed, so FormatS and dd
                ' describe the columns as they now stand, with special columns added and generic
                ' copies removed.
                ReportCommon.ReportGetTableProperty(cell, index, HeadHeight, FootBottomIndex, iCols, HeadTopIndex, FormatS, dd, True)
                '填表头
                ReportCommon.ReportFillHeadBotton(_module, cell, index, Nothing, 1, HeadTopIndex, HeadTopIndex + FootBottomIndex, HeadHeight)

                ' The body grows to a whole multiple of FootBottomIndex; for example, 45 rows with
                ' 20 per block insert 40 rows, and 40 rows insert 20.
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

                        .InsertRow(HeadTopIndex + 1, newRows, index)
                    Catch ex As Exception
                        ' A FootBottomIndex of 0 makes DivRem throw; only the stack trace is
                        ' shown, and writing continues.
                        MessageBox.Show(ex.StackTrace)

                    End Try

                End If
                ' Clears the first body block on sheet 0, from row HeadTopIndex and across iCols
                ' columns.
                .ClearArea(1, HeadTopIndex, iCols, HeadTopIndex + FootBottomIndex, 0, 1)


                sngList = HeadTopIndex  '序号
                Dim IfOrderSecondb As Boolean = False
                For Each row As DataRow In dt.Rows

                    ' Rows with orderSecond 1 or 3 take the next number from 1 upward. Components
                    ' (2) get a blank number cell and do not advance the count.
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


                    ' Columns whose FormatS entry is longer than two characters are treated as
                    ' "[field]" and filled from that query column. A "[1]" in column 1 stands for
                    ' the number already written.
                    For i = 1 To .GetCols(index) - 1
                        If (CStr(FormatS(1) + "") = "[1]") And i = 1 Then
                            Continue For
                        ElseIf (FormatS(i) & "").Length > 2 Then
                            FieldItem = FormatS(i).Substring(1, FormatS(i).Length - 2)
                            If Not row(FieldItem) Is DBNull.Value Then

                                ' Positive numbers are rounded to dd(i) places, zero and negatives
                                ' stay blank, and everything else is written as text.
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
        ' Any failure while shaping or filling the sheet ends with a generic message and False;
        ' rows already written remain.
        MessageBox.Show("材料单价表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False
      Finally
      End Try

    Catch ex As Exception
      MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      ' Releases the lock taken for the query and sheet writing, whichever path exits.
      _module.UnLockConnection()
    End Try
  End Function


End Class

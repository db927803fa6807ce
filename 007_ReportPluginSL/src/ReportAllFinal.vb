' Builds the project's overall estimate summary report in a cell-grid worksheet, picking a
' template and a data query from the project's is2014 flag and RationSortID. WriteWorkSheet holds
' the module's connection lock for its whole run and loads one DataTable. It reads the table
' layout from the template, fills the header and footer, and swaps the RMB placeholder for a unit
' label. Then it inserts enough body rows, writes each data row into the column named by its
' template marker, and merges the section cells for the stored-procedure layout only.
Imports System.Windows.Forms
Imports ZalbeRex
Imports VbLibrary
Public Class ReportAllFinal
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

    Public Sub New(ByVal theModule As PrjModule)
        ' The module is handed to the base class, and later members read the project properties
        ' and connection from _module.
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.1、工程概算总表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property


    Protected Overrides ReadOnly Property TempletFileName() As String
        Get

            ' The 2014 template is used only when both conditions hold. VB's And evaluates both
            ' sides, and the same test is repeated in WriteWorkSheet so the template and the data
            ' query stay matched.
            If _module.m_PrjProperty.is2014 And _module.m_PrjProperty.RationSortID = 500 Then
                Return "概算表_工程概算总表(2014).cll"
            Else
                Return "概算表_工程概算总表.cll"
            End If


        End Get
    End Property

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            ' The base class is told to skip SetReportFormat, whose empty body returns the default
            ' False.
            Return False
        End Get
    End Property
    Public Overrides Function SetReportFormat() As Boolean

    End Function
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            ' The lock is released in the outer Finally, so every exit path, including a failed
            ' query, unlocks the connection.
            _module.LockConnection()

            Dim dt As DataTable
            If _module.m_PrjProperty.is2014 And _module.m_PrjProperty.RationSortID = 500 Then
                dt = DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, Resource.Items("Report_GetALLGys_2014_20151023")).Tables(0)

            ElseIf _module.m_PrjProperty.RationSortID = 85000 Then
                dt = DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, Resource.Items("Report_GetALLGys_85000")).Tables(0)
            Else
                dt = DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.StoredProcedure, "PR_Report_FinalAll").Tables(0)
                ' Only the stored-procedure result gets an empty Code column. A template column
                ' that refers to Code by name therefore resolves to a null value and is left blank
                ' instead of failing.
                dt.Columns.Add(New DataColumn("Code", GetType(String)))
            End If

            ' The progress form is shown and closed at once, so it appears only briefly.
            Dim frmPB As frmReportPB = New frmReportPB()
            frmPB.Show()
            frmPB.Close()
            Try
                With cell
                    .ReDraw()
                    .Refresh()

                    Dim BottomRows, BottomTitleCount As Integer


                    .PrintGetBottomTitle(BottomRows, BottomTitleCount)

                    Dim ReportSheetIndex As Int16 = beginSheetIndex

                    Dim TableHeadBeginRow, TableHeadRows, TableBodyBeginCol, TableBodyIndex As Integer

                    Dim ColumnName() As String

                    Dim ColumnFormat() As Integer


                    ' This first call is made with False. Its fifth argument, TableBodyIndex,
                    ' becomes the first row where data is written.
                    ReportCommon.ReportGetTableProperty(cell, _
                                                        ReportSheetIndex, _
                                                        TableHeadBeginRow, _
                                                        TableHeadRows, _
                                                        TableBodyBeginCol, _
                                                        TableBodyIndex, _
                                                        ColumnName, _
                                                        ColumnFormat, _
                                                        False)



                    Dim BeginRowIndex As Integer = TableBodyIndex, DataIndex As Integer = 1, BodyRows As Integer = 0


                    BodyRows = 0

                    ' This second call is made with True and writes its fifth result into
                    ' BodyRows. BodyRows then serves as the body's anchor row for the header and
                    ' footer fill, the unit replacement, the row insertion and the sequence
                    ' numbers.
                    ReportCommon.ReportGetTableProperty(cell, _
                                                        ReportSheetIndex, _
                                                        TableHeadBeginRow, _
                                                        TableHeadRows, _
                                                        TableBodyBeginCol, _
                                                        BodyRows, _
                                                        ColumnName, _
                                                        ColumnFormat, _
                                                        True)

                    ReportCommon.ReportFillHeadBotton(_module, _
                                                      cell, _
                                                      ReportSheetIndex, _
                                                      Nothing, _
                                                     1, _
                                                      BodyRows, _
                                                      BodyRows + TableHeadRows, _
                                                      TableHeadBeginRow)

                    Dim s11 As String = ""
                    ' Only the three rows ending at BodyRows are scanned. If CalcluteUnit is
                    ' within 0.00001 of 1, RMB becomes the first unit label; otherwise it becomes
                    ' the second.
                    For col As Integer = 1 To .GetCols(ReportSheetIndex) - 1
                        For row As Integer = BodyRows - 2 To BodyRows
                            s11 = .GetCellString(col, row, ReportSheetIndex)
                            If s11.IndexOf("RMB") >= 0 Then
                                If CType(System.Math.Abs(_module.m_PrjProperty.CalcluteUnit - 1), Double) < 0.00001 Then
                                    s11 = s11.Replace("RMB", "元")
                                Else
                                    s11 = s11.Replace("RMB", "万元")
                                End If

                                .SetCellString(col, row, ReportSheetIndex, s11)
                            End If
                        Next
                    Next


                    '函数恢复
                    ReportCommon.ReportSetGysOrGs(_module, cell, ReportSheetIndex, TableBodyBeginCol, BodyRows)


                    If dt.Rows.Count > TableHeadRows Then
                        Try
                            Dim iTmp As Integer = 0
                            Dim iRemainer As Integer = 0
                            Dim iInsertRowCount As Integer = 0
                            ' Math.DivRem returns the quotient, so iRemainer holds the quotient
                            ' and iTmp holds the remainder. For example, 8 rows with 4 head rows
                            ' gives 2 and 0, so 8 - 4 = 4 rows are inserted. With 10 rows, it
                            ' gives 2 and 2, so 4 * 2 = 8 rows are inserted. If TableHeadRows is
                            ' 0, DivRem throws and the stack trace is shown.
                            iRemainer = Math.DivRem(dt.Rows.Count, TableHeadRows, iTmp)
                            If iTmp = 0 Then
                                iInsertRowCount = dt.Rows.Count - TableHeadRows
                            Else
                                iInsertRowCount = TableHeadRows * iRemainer
                            End If

                            .InsertRow(BodyRows + 1, iInsertRowCount, ReportSheetIndex)
                        Catch ex As Exception
                            MessageBox.Show(ex.StackTrace)
                        End Try
                    End If
                    '控件算法
                    .ClearArea(1, BodyRows, TableBodyBeginCol, TableHeadBeginRow, ReportSheetIndex, 1)
                    ' Each DataRow fills one sheet row, starting at BeginRowIndex and moving down
                    ' one row per record.
                    For Each row As DataRow In dt.Rows
                        For j As Integer = 1 To .GetCols(ReportSheetIndex) - 1
                            ' A "[1]" marker in the first column means a running number. It is
                            ' computed as BeginRowIndex - BodyRows + 1 rather than from DataIndex.
                            If ColumnName(1) & "" = "[1]" And j = 1 Then
                                .SetCellString(1, BeginRowIndex, ReportSheetIndex, CType(BeginRowIndex - BodyRows + 1, String))
                                Continue For
                            End If

                            If (ColumnName(j) & "").Length <= 2 Then Continue For
                            Dim sColumnName As String
                            ' Markers are wrapped in one leading and one trailing character, which
                            ' are stripped to get the DataTable column name, so "[Code]" becomes
                            ' Code. Markers of two characters or fewer are skipped.
                            sColumnName = ColumnName(j).Substring(1, ColumnName(j).Length - 2)

                            If Not row(sColumnName) Is DBNull.Value Then

                                If IsNumeric(row(sColumnName)) And ColumnFormat(j) > 0 Then

                                    ' Numeric values in a formatted column are written only when
                                    ' positive, so zero and negative amounts leave the cell empty.
                                    If row(sColumnName) > 0 Then
                                        Dim tmpDec As Decimal = row(sColumnName)
                                        Dim s As String = New String("0", ColumnFormat(j))
                                        ' The value is rounded through a format string with
                                        ' ColumnFormat(j) decimal places and converted back to
                                        ' Decimal. For example, with 2 places, 3.14159 becomes
                                        ' "3.14" and then 3.14.
                                        tmpDec = Strings.Format(tmpDec, "#." & s)
                                        .SetCellDouble(j, BeginRowIndex, ReportSheetIndex, tmpDec)
                                    End If

                                Else
                                    ' Values that are not numeric, or that sit in a column with no
                                    ' positive format, are written as text.
                                    Dim s1 As String = row(sColumnName)
                                    .SetCellString(j, BeginRowIndex, ReportSheetIndex, s1)

                                End If
                            End If


                        Next
                        BeginRowIndex += 1
                        DataIndex += 1
                    Next


                    If (_module.m_PrjProperty.is2014 And _module.m_PrjProperty.RationSortID = 500) Then

                    ElseIf _module.m_PrjProperty.RationSortID = 85000 Then

                    Else
                        '2009年五金七大类千万不要尝试，我试过了不行
                        .SetCellString(1, 4, ReportSheetIndex, "一")
                        ' These fixed rows (4, 15 and 21) in column 1 match the stored-procedure
                        ' template layout. The merges below span rows 4 to 14, 15 to 20 and 21 to
                        ' 23.
                        .SetCellString(1, 15, ReportSheetIndex, "二")
                        .SetCellString(1, 21, ReportSheetIndex, "三")

                        .MergeCells(1, 4, 1, 14)
                        .MergeCells(1, 15, 1, 20)
                        .MergeCells(1, 21, 1, 23)

                    End If

                End With
                Return True
            Catch ex As Exception
                ' A failure while filling the sheet shows a generic message and returns False. The
                ' connection lock is still released by the outer Finally.
                MessageBox.Show("总概算表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        Catch ex As Exception
            ' Errors raised before the fill, such as a failed query, end here. The function then
            ' returns its default value of False.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try

    End Function


End Class

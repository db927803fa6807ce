' Fills the labour, material and machine summary workbook from one multi-table query. Result table
' i goes to template sheet i for i from 0 to 6, so the Report_SumGlj query text in Resource.Items
' must return at least seven tables. When the data outgrows the template, a sheet gets extra rows.
' Each record is written from the bracketed column markers, and then the footer's signature
' placeholders are replaced with project properties. A frmReportPB form advances once per sheet
' and is closed in Finally.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass

Public Class ReportSumGlj
    Inherits ReportBase

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.08、人材机汇总表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_人材机汇总表.cll"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            Me._module.LockConnection()

            Dim frm As New frmReportPB
            Dim strSQL As String
            strSQL = Resource.Items.Item("Report_SumGlj")
            Dim reportData As DataSet = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSQL)

            Try
                Dim nBottomBeginRow As Integer
                Dim nBottomBeginCol As Integer

                '设置CELL的顶格式行数
                With cell
                    .PrintGetBottomTitle(nBottomBeginCol, nBottomBeginRow)

                    frm.Show()
                    frm.setPB(6, 0)

                    For iIndex As Integer = 0 To 6

                        Dim nDataBeginCol As Integer, nDataBeginRow As Integer
                        Dim nRowHeight As Integer
                        Dim nCols As Integer
                        Dim arrColumns() As String
                        Dim arrDigitals() As Integer
                        ' The fourth argument lands in nDataBeginRow and the sixth in nRowHeight.
                        ' Below, nRowHeight serves as the first data row and nDataBeginRow serves
                        ' as the number of rows the template provides.
                        ReportGetTableProperty(cell, iIndex, nDataBeginCol, nDataBeginRow, nCols, nRowHeight, arrColumns, arrDigitals, True)

                        frm.PBAdd(1)
                        .SetCurSheet(iIndex)

                        Dim table As DataTable = reportData.Tables(iIndex)
                        Dim sheetIndex As System.Int16 = iIndex
                        Dim row As Integer = nRowHeight
                        Dim index As Integer = 1
                        Dim i As Integer
                        Dim strValue As String
                        Dim strfld As String
                        Dim oEx As Exception
                        Dim numValue As Decimal
                        Dim sNumFmt As String

                        ' Example: with first data row 5, 10 template rows and 14 records, 4 rows
                        ' are inserted at row 14, the last template row, giving 14 data rows.
                        If table.Rows.Count > nDataBeginRow Then
                            .InsertRow(nRowHeight + nDataBeginRow - 1, table.Rows.Count - nDataBeginRow, sheetIndex)
                        End If
                        For Each r As DataRow In table.Rows
                            For i = 1 To .GetCols(sheetIndex) - 1


                                If arrColumns(1) & "" = "[1]" And i = 1 Then
                                    'S序号设置为：C9+ROW()-9写到SEETCELLSTRING
                                    .SetCellString(1, row, sheetIndex, CStr(row - nRowHeight + 1))
                                Else
                                    ' A marker that is missing or too short to strip makes
                                    ' Substring throw. The column is then skipped and the
                                    ' exception is kept in oEx.
                                    Try
                                        strfld = (arrColumns(i)).Substring(1, arrColumns(i).Length - 2)
                                    Catch ex As Exception
                                        oEx = ex
                                        Continue For
                                    End Try

                                    ' Concatenating with "" turns DBNull into an empty string.
                                    strValue = Trim(r(strfld) & "")

                                    ' A decimal count of 0 or more marks a numeric column. Val
                                    ' parses the text, with blank giving 0, and Format rounds it,
                                    ' so "12.346" with 2 decimals becomes 12.35. Only positive
                                    ' results are written. A negative count writes the text as it
                                    ' is.
                                    If arrDigitals(i) >= 0 Then
                                        ' Set numeric format using # and 0
                                        sNumFmt = New String("0", arrDigitals(i))

                                        Dim decValue As Decimal
                                        decValue = CDec(Format(Val(strValue), "0." & sNumFmt))
                                        If decValue > 0 Then
                                            .SetCellDouble(i, row, sheetIndex, Convert.ToDouble(decValue))
                                        End If
                                    Else
                                        .SetCellString(i, row, sheetIndex, strValue)
                                    End If
                                End If
                            Next

                            row = row + 1
                            index = index + 1
                        Next

                        ' The footer is the last nBottomBeginRow - nBottomBeginCol rows, from the
                        ' values PrintGetBottomTitle returned. Each cell gets at most one
                        ' placeholder replaced, checked in the order unit, editor, checker, date.
                        ' The cell is written back only if it changed.
                        For iRow As Integer = .GetRows(sheetIndex) - (nBottomBeginRow - nBottomBeginCol) To .GetRows(sheetIndex) - 1
                            For iCol As Integer = 1 To .GetCols(sheetIndex) - 1
                                Dim sCellValue, sTmp As String
                                sCellValue = .GetCellString(iCol, iRow, sheetIndex) & ""
                                sTmp = sCellValue
                                If InStr(sCellValue, "&施工单位&") > 0 Then
                                    sCellValue = Replace(sCellValue, "&施工单位&", Me._module.m_PrjProperty.ConstructUnit)
                                ElseIf InStr(sCellValue, "&编制人&") > 0 Then
                                    sCellValue = Replace(sCellValue, "&编制人&", Me._module.m_PrjProperty.EditerName)
                                ElseIf InStr(sCellValue, "&审核人&") > 0 Then
                                    sCellValue = Replace(sCellValue, "&审核人&", Me._module.m_PrjProperty.CheckerName)
                                ElseIf InStr(sCellValue, "&日期&") > 0 Then
                                    sCellValue = Replace(sCellValue, "&日期&", Me._module.m_PrjProperty.EditTime)
                                End If
                                If sTmp <> sCellValue Then
                                    .SetCellString(iCol, iRow, sheetIndex, sCellValue)
                                End If
                            Next
                        Next
                    Next
                End With
                Return True
            Catch ex As Exception
                ' The form is closed here on failure and again in Finally.
                frm.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                frm.Close()
                frm = Nothing
            End Try
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            Me._module.UnLockConnection()
        End Try
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

End Class

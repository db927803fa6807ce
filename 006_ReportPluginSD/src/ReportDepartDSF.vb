''' <summary>
''' Builds one report sheet by running three queries stored in resources, stacking their rows into a
''' single table and writing that table into the template sheet held by the cell control.
''' WriteWorkSheet keeps the module connection locked for the whole run. It reads the template's
''' column settings, inserts rows when the data outgrows the template area, and then fills each data
''' row column by column from the field names in those settings. Any exception is shown in a message
''' box and makes the method return False. The read-only properties supply the report title, its
''' category and the template file name.
''' </summary>
Public Class ReportDepartDSF
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

    Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

#Region "Property"
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.22、电水风明细拆解表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_电水风明细拆解表.cll"
        End Get
    End Property
#End Region

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim HeadBottonMargin As Integer
        Dim BottonBottonMargin As Integer

        Dim columSum As Integer
        Dim sheetTotalPageIndex As Integer
        Dim rowIndex As Integer
        Dim sumRowIndex As Integer
        Dim strSetting() As String
        Dim colFormat() As Integer
        Dim colFormat1() As Integer
        Dim curRowIndex As Integer
        Dim totalRow As Integer
        Dim TotalCol As Integer

        Try

            ' The lock is held for the whole method, and the Finally block releases it whether the
            ' method succeeds or an exception is caught.
            Me._module.LockConnection()

            Dim j As Integer
            Dim k As Integer
            Dim p2 As Integer
            Dim strSQLCopy As String
            Dim strfile As String
            Dim DataNum As Integer
            Dim RowsNow As Integer
            Dim sj As System.Data.DataTable
            Dim sj3 As System.Data.DataTable
            Dim sj4 As System.Data.DataTable
            Dim jsgz As Integer
            Dim dr As System.Data.DataRow

            sj = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, Resource.Items("CD20160421")).Tables(0)
            sj3 = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, Resource.Items("CS20160421")).Tables(0)
            sj4 = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, Resource.Items("CF20160421")).Tables(0)

            Dim frm As New frmReportPB
            frm.Show()
            frm.Close()


            ' Copying sj gives a new table with sj's columns. Rows of sj3 and sj4 are appended by
            ' position through ItemArray, so those queries must yield columns whose order and
            ' types fit sj, or Rows.Add throws and the outer handler returns False.
            Dim sj2 As System.Data.DataTable = sj.Copy()

            For k = 0 To sj3.Rows.Count - 1
                sj2.Rows.Add(sj3.Rows(k).ItemArray)
            Next
            For j = 0 To sj4.Rows.Count - 1
                sj2.Rows.Add(sj4.Rows(j).ItemArray)
            Next

            HeadBottonMargin = 0
            BottonBottonMargin = 0
            columSum = 0

            Try


                With cell
                    .ReDraw()
                    cell.Refresh()


                    .PrintGetBottomTitle(HeadBottonMargin, BottonBottonMargin)
                    Dim MainTableIndex As Int16 = beginSheetIndex
                    ' The curRowIndex returned by this first call is kept as the first sheet row
                    ' to write. It is then reset to 0 before the second call, whose values feed
                    ' the header fill and the area cleared below.
                    ReportCommon.ReportGetTableProperty(cell, MainTableIndex, totalRow, TotalCol, columSum, curRowIndex, strSetting, colFormat, False)
                    Dim ApportionRowCurrentNo As Integer
                    Dim RowCurrentNo As Integer

                    ApportionRowCurrentNo = curRowIndex
                    RowCurrentNo = 1
                    curRowIndex = 0
                    ReportCommon.ReportGetTableProperty(cell, MainTableIndex, totalRow, TotalCol, columSum, curRowIndex, strSetting, colFormat, True)
                    ReportCommon.ReportFillHeadBotton(Me._module, cell, MainTableIndex, Nothing, 1, curRowIndex, curRowIndex + TotalCol, totalRow)


                    .ClearArea(1, curRowIndex, columSum, curRowIndex + TotalCol, 0, 1)

                    ' When there are more data rows than TotalCol, rows are inserted at
                    ' curRowIndex + 1. With 25 rows and TotalCol 10, the insert below adds 25 - 10
                    ' = 15 rows.
                    If sj2.Rows.Count > TotalCol Then
                        Dim temp As Integer = 0
                        Dim TotalSheet As Integer = 0
                        Dim SheetRowNum As Integer = 0
                        TotalSheet = Math.DivRem(sj2.Rows.Count, TotalCol, temp)
                        If temp = 0 Then
                            SheetRowNum = sj2.Rows.Count - TotalCol
                        Else
                            SheetRowNum = TotalCol * TotalSheet
                        End If
                        .InsertRow(curRowIndex + 1, sj2.Rows.Count - TotalCol, MainTableIndex)
                    End If
                    RowsNow = 0
                    For Each dr In sj2.Rows

                        ' Each strSetting entry longer than two characters is a bracketed field
                        ' name such as "[total]". Its first and last characters are cut off to
                        ' index the data row, and shorter entries leave the cell untouched.
                        For rowIndex = 1 To .GetCols(MainTableIndex) - 1
                            If strSetting(1) & "" = "[1]" And rowIndex = 1 Then
                                ' A "[1]" setting in column 1 writes a running number,
                                ' ApportionRowCurrentNo - curRowIndex + 1, instead of a field
                                ' value.
                                .SetCellString(1, ApportionRowCurrentNo, MainTableIndex, ApportionRowCurrentNo - curRowIndex + 1)
                            ElseIf (strSetting(rowIndex) & "").Length > 2 Then
                                Dim tempFieldName As String = strSetting(rowIndex).Substring(1, strSetting(rowIndex).Length - 2)
                                If dr(tempFieldName) IsNot DBNull.Value Then
                                    ' Numeric values in columns with a positive decimal count are
                                    ' rounded through Format$ and written as numbers. A count of 2
                                    ' gives "#.00", so 12.3456 becomes 12.35. Values of zero or
                                    ' below are not written, and all other values go in as text.
                                    If IsNumeric(dr(tempFieldName)) And colFormat(rowIndex) > 0 Then
                                        If dr(tempFieldName) > 0 Then
                                            Dim sval As Decimal = dr(tempFieldName)
                                            Dim strtemp As String = New String("0"c, colFormat(rowIndex))
                                            sval = Format$(sval, "#." & strtemp)
                                            .SetCellDouble(rowIndex, ApportionRowCurrentNo, MainTableIndex, CType(sval, Double))
                                        End If
                                    Else
                                        Dim strV As String = dr(tempFieldName)
                                        .SetCellString(rowIndex, ApportionRowCurrentNo, MainTableIndex, strV)
                                    End If
                                End If
                            End If
                        Next
                        ApportionRowCurrentNo += 1
                        RowsNow = RowsNow + 1
                    Next

                    WriteWorkSheet = True
                End With
            Catch ex As Exception
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                WriteWorkSheet = False
            End Try

        Catch ex As Exception
            ' Query failures before the sheet work land here, and the Finally block still unlocks
            ' the connection.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteWorkSheet = False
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

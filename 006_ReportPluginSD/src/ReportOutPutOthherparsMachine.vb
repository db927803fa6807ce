' Writes one report sheet from the table returned by PR_GET_ALL_Machine, one row per record, after
' replacing {itemname} placeholders with the item name from itemsetup. The connection is locked
' from the first step and released in Finally. A progress form stays open while cells are written
' and is closed on both the success and inner-error paths.
Imports ZalbeRex.DataAccess.PrjReport
Imports AxCELL50Lib
Imports VbLibrary.DataLayer
Public Class ReportOutPutOthherparsMachine
    Inherits ReportClass.ReportBase

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "4.04、其他参数输出表_补充机械"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "4、参数表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "参数表_其他参数输出表_补充机械.cll"
        End Get
    End Property
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        '*************************************************************************
        '******************锁定数据库连接
        '*************************************************************************
        Try
            _module.LockConnection()
            Dim theDataTable As DataTable
            Dim theitemnameTable As DataTable
            Dim theInputStatusForm As frmReportPB
            Dim theSuccess As Boolean
            Dim strsqlString1 As String
            Dim SectionNo As Integer
            Dim bottomTitleStart, bottomTitleEnd As Short
            Dim theFormatDig() As Integer
            Dim columnHeadArray() As String
            Dim lastRowIndex As Integer
            Dim i, j As Integer
            '行附加变量,用于计算一个sheet中多个分表写入多行循环所需要累加的行数
            Dim RowAppend As Integer
            Dim colindex As Integer
            Dim strValue As String
            Dim dvalue As Decimal
            Dim s As String
            Dim DataRow1 As Integer
            Dim SectionRow As Integer
            Dim ColIndex2 As Integer
            Dim row2 As Integer
            Dim theRowForNumber As Integer
            ' Created before the two queries and shown after them, so a query failure reaches the
            ' outer Catch without the form ever appearing.
            theInputStatusForm = New frmReportPB
            theDataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.StoredProcedure, "PR_GET_ALL_Machine").Tables(0)
            strsqlString1 = "select itemname from itemsetup"
            theitemnameTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strsqlString1).Tables(0)
            theInputStatusForm.Show()
            Try
                With cell
                    DataRow1 = 1
                    .PrintGetBottomTitle(bottomTitleStart, bottomTitleEnd)
                    ' row2 and ColIndex2 come back as the first data row and the template's
                    ' data-row count, the roles RowIndex and tablerow play in
                    ' ReportOutPutOthherpars; the placeholder scan and row insertion below depend
                    ' on them.
                    ReportCommon.ReportGetTableProperty(cell, beginSheetIndex, SectionRow, ColIndex2, lastRowIndex, row2, columnHeadArray, theFormatDig, True)
                    ' RowAppend stays 0, reducing these bounds to 1, row2, row2 + ColIndex2 and
                    ' SectionRow.
                    ReportCommon.ReportFillHeadBotton(_module, cell, beginSheetIndex, Nothing, RowAppend * SectionRow + 1, _
                    RowAppend * SectionRow + row2, RowAppend * SectionRow + row2 + ColIndex2, (RowAppend + 1) * SectionRow)
                    For i = 1 To row2
                        ' Exit For ends only this column scan, so each of rows 1 to row2 gets at
                        ' most one {itemname} replacement.
                        For J = 1 To .GetCols(beginSheetIndex) - 1
                            If .GetCellString(J, i, beginSheetIndex).Trim.Equals("{itemname}") Then
                                .SetCellString(J, i, beginSheetIndex, theitemnameTable.Rows(0).Item(0))
                                Exit For
                            End If
                        Next
                    Next
                    '向单元格中填充数据
                    theInputStatusForm.setPB(theDataTable.Rows.Count, 0)
                    ' The first record overwrites the template's first data row at row2; later
                    ' records use the template or inserted rows below it.
                    theRowForNumber = row2
                    '插入行数，等于数据行数减去模板的行数
                    If theDataTable.Rows.Count > ColIndex2 Then .InsertRow(row2 + 1, theDataTable.Rows.Count - ColIndex2, 0)
                    For Each DataRow As DataRow In theDataTable.Rows
                        For colindex = 1 To .GetCols(beginSheetIndex) - 1
                            ' For heading [1] the number is theRowForNumber - row2 + 1, so the
                            ' third record shows 3.
                            If (columnHeadArray(1) & "" = "[1]") And (colindex = 1) Then '第一列是序号
                                .SetCellString(1, theRowForNumber, beginSheetIndex, theRowForNumber - row2 + 1)
                                Continue For '序号拉出来单独处理，以下代码不执行
                            End If
                            ' One character is stripped from each end, so "[Name]" reads field
                            ' Name. A heading of two characters or fewer leaves the cell blank; one
                            ' with no matching column throws, and the report returns False.
                            If (columnHeadArray(colindex) & "").Length <= 2 Then Continue For
                            s = columnHeadArray(colindex).Substring(1, columnHeadArray(colindex).Length - 2)
                            ' DBNull fields leave the template cell unchanged.
                            If Not DataRow.Item(s) Is System.DBNull.Value Then
                                ' Only a positive numeric value in a column with decimal places is
                                ' written as a number, rounded through a mask of that many zeros:
                                ' 1 place makes #.0, so 7.26 becomes 7.3. Zero or negative values
                                ' there are left unwritten.
                                If IsNumeric(DataRow.Item(s)) And theFormatDig(colindex) > 0 Then
                                    If DataRow.Item(s) > 0 Then
                                        dvalue = DataRow.Item(s)
                                        Dim str As String = New String("0", theFormatDig(colindex))
                                        dvalue = Format(dvalue, "#." & str)
                                        .SetCellDouble(colindex, theRowForNumber, beginSheetIndex, dvalue)
                                    End If
                                Else
                                    ' Text, and numbers in columns without decimal places, are
                                    ' written as strings.
                                    strValue = DataRow.Item(s)
                                    .SetCellString(colindex, theRowForNumber, beginSheetIndex, strValue)
                                End If
                            End If
                        Next

                        theRowForNumber = theRowForNumber + 1
                        SectionNo = SectionNo + 1
                    Next

                End With


                theSuccess = True
            Catch ex As Exception
                ' The failure is recorded before the form closes and the message appears;
                ' execution then continues to the Close and Return below.
                theSuccess = False
                theInputStatusForm.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            theInputStatusForm.Close()
            theInputStatusForm = Nothing
            ' An error outside the inner block skips this Return, leaving the default False.
            Return theSuccess
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try

    End Function
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

End Class

' Builds the sand-and-gravel unit price workbook. It makes one sheet for each material flagged
' MasterGive = 1 in PriceMaterial, and each sheet lists that material's PriceSslTable rows in
' tree-code order. WriteWorkSheet copies sheet 0 for every further material and writes a header
' row with name, unit and price. It then clears the data area, enlarges it when needed, and fills
' each row column by column from the template's bracketed field markers. The connection lock spans
' the whole run, and any error ends in a message box and False.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass

Public Class ReportSSL
    Inherits ReportBase

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.09、砂石料单价计算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_砂石料单价计算表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            Me._module.LockConnection()

            '查询SSL的人材机信息
            Dim strSqlSSL As String = "select GljCode,Name,Unit,Price from dbo.PriceMaterial where MasterGive=1 "
            ' Row order fixes sheet order: row i of this table fills sheet i.
            Dim tableSsl As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSqlSSL).Tables(0)

            Dim frm As New frmReportPB
            frm.Show()
            frm.Close()
            Try
                Dim nBottomBeginRow As Short
                Dim nBottomBeginCol As Short

                '设置CELL的顶格式行数
                With cell

                    ' The template holds one sheet, so Rows.Count - 1 more are inserted after
                    ' beginSheetIndex. The loop below fills them as copies of sheet 0 marked as
                    ' continuations.
                    .InsertSheet(beginSheetIndex + 1, tableSsl.Rows.Count - 1)

                    Dim sheetIndex As System.Int16 = beginSheetIndex
                    Dim row As Integer = 1
                    Dim strValue As String
                    Dim strfld As String
                    Dim oEx As Exception
                    Dim numValue As Decimal
                    Dim sNumFmt As String
                    Dim sGljCode As String
                    Dim nDataBeginCol As Integer, nDataBeginRow As Integer
                    Dim nRowHeight As Integer
                    Dim nCols As Integer
                    Dim arrColumns() As String
                    Dim arrDigitals() As Integer
                    Dim i As Integer

                    .PrintGetBottomTitle(nBottomBeginCol, nBottomBeginRow)
                    For i = 1 To tableSsl.Rows.Count - 1
                        .CopySheet(i, 0)
                        .SetCellString(1, 2, i, "续上表")
                    Next

                    Dim RowCurTable As Integer
                    For i = 0 To tableSsl.Rows.Count - 1
                        .SetSheetLabel(i, tableSsl.Rows(i).Item("name"))
                        ' The layout values read here drive the rest of this pass. nDataBeginRow
                        ' is the first data row and nRowHeight is the number of template data
                        ' rows. arrColumns and arrDigitals hold each column's field marker and
                        ' decimal count.
                        ReportGetTableProperty(cell, i, nDataBeginCol, nRowHeight, nCols, nDataBeginRow, arrColumns, arrDigitals, True)
                        ' The row just above the data describes the material itself: a blank first
                        ' column, then name, unit, and the price rounded to two decimals in the
                        ' last column.
                        .SetCellString(1, nDataBeginRow - 1, i, "")
                        .SetCellString(2, nDataBeginRow - 1, i, tableSsl.Rows(i).Item("name"))
                        .SetCellString(3, nDataBeginRow - 1, i, tableSsl.Rows(i).Item("unit"))
                        .SetCellString(.GetCols(i) - 1, nDataBeginRow - 1, i, Math.Round(CType(tableSsl.Rows(i).Item("Price"), Double), 2))
                        RowCurTable = nDataBeginRow
                        ' Template sample data is cleared before writing, so a field with no value
                        ' leaves its cell blank.
                        .ClearArea(1, nDataBeginRow, .GetCols(i), nDataBeginRow + nRowHeight, i, 1)

                        sGljCode = tableSsl.Rows(i).Item("gljcode")
                        Dim strSqlSSLData As String = ""
                        ' A pricenum, Qcnum or pricezsnum of 1, and a totalpercent of 100, come
                        ' back as 0. Because only positive numbers are written, these neutral
                        ' values leave their cells empty.
                        strSqlSSLData = "select treeid,gljcode,treecode,usercode,name,unit,amount,price,case pricenum when 1 then 0 else pricenum end as pricenum, " + _
                        " case Qcnum when 1 then 0 else Qcnum end as Qcnum,priceQl,priceQlnum,case pricezsnum when 1 then 0 else pricezsnum end as pricezsnum, case totalpercent when 100 then 0 else totalpercent end as totalpercent,total,memo from dbo.PriceSslTable where gljcode='" & Replace(sGljCode, "'", "''") & "' order by treecode"

                        Dim tableSSLTmp As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSqlSSLData).Tables(0)
                        If tableSSLTmp.Rows.Count > nRowHeight Then

                            .SetCurSheet(i)
                            Dim iAdd As Integer = 0
                            Dim iMod As Integer = 0
                            Dim iInteger As Integer = 0
                            ' Example with nRowHeight 10: 25 records give quotient 2 and remainder
                            ' 5, so 20 rows are added, 30 in all. 20 records divide evenly and add
                            ' 10 rows, 20 in all. Inserting at nDataBeginRow + 1 places the new
                            ' rows inside the data area.
                            iInteger = System.Math.DivRem(tableSSLTmp.Rows.Count, nRowHeight, iMod)
                            If iMod = 0 Then '正好能被整除
                                iAdd = tableSSLTmp.Rows.Count - nRowHeight
                            Else
                                iAdd = nRowHeight * iInteger
                            End If

                            .InsertRow(nDataBeginRow + 1, iAdd, i)
                        End If

                        Dim r As System.Data.DataRow
                        sheetIndex = i
                        Dim oStr As String
                        Dim oNum As Decimal
                        For Each r In tableSSLTmp.Rows
                            For iCol As Integer = 1 To .GetCols(sheetIndex) - 1


                                ' A "[1]" marker on column 1 turns it into a running serial that
                                ' starts at 1 for the first record.
                                If arrColumns(1) & "" = "[1]" And iCol = 1 Then
                                    'S序号设置为：C9+ROW()-9写到SEETCELLSTRING
                                    .SetCellString(1, RowCurTable, sheetIndex, CStr(RowCurTable - nDataBeginRow + 1))
                                ElseIf Len(arrColumns(iCol)) > 2 Then
                                    ' Markers look like [field], and stripping the first and last
                                    ' characters gives the record column to read. Markers of two
                                    ' characters or fewer are skipped, and DBNull values leave the
                                    ' cell untouched.
                                    strfld = arrColumns(iCol).Substring(1, arrColumns(iCol).Length - 2)
                                    If r.Item(strfld) IsNot DBNull.Value Then
                                        ' A numeric value in a column with decimals is written
                                        ' only when it is positive. It is rounded through a
                                        ' pattern such as "#.00" for two decimals, so 3.456
                                        ' becomes 3.46.
                                        If (IsNumeric(r.Item(strfld)) And arrDigitals(iCol) > 0) Then
                                            If r.Item(strfld) > 0 Then
                                                oNum = CDec(r.Item(strfld))
                                                ' Set numeric format using # and 0
                                                sNumFmt = New String("0", arrDigitals(iCol))
                                                oNum = CDec(Format(oNum, "#." & sNumFmt))
                                                .SetCellDouble(iCol, RowCurTable, sheetIndex, Convert.ToDouble(oNum))
                                            End If
                                            If strfld & "" = "QcNum" And CDbl(r.Item(strfld)) = 100.0 Then
                                                .SetCellString(iCol, RowCurTable, sheetIndex, "")
                                            End If
                                        Else

                                            ' Non-numeric values, and numbers in columns with no
                                            ' decimals, are written as text.
                                            oStr = r.Item(strfld)
                                            .SetCellString(iCol, RowCurTable, sheetIndex, oStr)
                                        End If
                                    End If
                                End If

                            Next

                            ' Each record takes one sheet row, starting at nDataBeginRow.
                            RowCurTable = RowCurTable + 1
                            row = row + 1

                        Next

                    Next


                End With
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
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

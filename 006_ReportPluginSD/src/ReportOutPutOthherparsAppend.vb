' Fills a cell-control report sheet with the rows returned by the stored procedure
' PR_GET_ALL_AppendRation. The class gives ReportBase its report name, category and template file,
' then overrides WriteWorkSheet to do the filling. WriteWorkSheet reads the template layout
' through ReportCommon and fills the header and footer. It then replaces an {itemname}
' placeholder, inserts rows when the data outgrows the template, and writes one record per sheet
' row into the columns named by the template's markers. The module connection stays locked for the
' whole write and a progress form is shown meanwhile.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports VbLibrary.DataLayer
Imports ZalbeRex.DataAccess.PrjReport

Public Class ReportOutPutOthherparsAppend
    Inherits ReportClass.ReportBase


#Region " 属性 "

    ''' <summary>
    ''' The module given here supplies the _module connection that WriteWorkSheet locks and queries.
    ''' </summary>
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "4.05、其他参数输出表_补充定额"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "4、参数表"
        End Get
    End Property


    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "参数表_其他参数输出表_补充定额.cll"
        End Get
    End Property

#End Region

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim sqlName As String = ""

        Dim findowner As Short
        Dim findkey As Short

        Dim cols As Integer
        Dim rows As Integer
        Dim begrow As Integer
        Dim reccount As Integer
        Dim marker() As String
        Dim decs() As Integer
        Dim totProj As Integer
        Dim intCurCount As Integer

        Dim frm As New frmReportPB
        Try
            _module.LockConnection()

            frm.Show()

            Dim dt As DataTable
            Dim dtItemname As DataTable
            ' Each row of this result becomes one sheet row. Only the first cell of the itemname
            ' query's first row is used below.
            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.StoredProcedure, "PR_GET_ALL_AppendRation").Tables(0)
            sqlName = "select itemname from itemsetup"
            dtItemname = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlName).Tables(0)

            Dim bResult As Boolean
            Try
                Dim shtIndex As Integer
                With cell
                    Dim st As Integer
                    Dim tth As Integer
                    Dim formatStr As String

                    Dim dr As DataRow
                    Dim field As String
                    Dim nn As Decimal
                    Dim strvalue As String
                    Dim fromLine As Integer

                    shtIndex = beginSheetIndex
                    st = 1
                    .PrintGetBottomTitle(findowner, findkey)

                    ' Fills cols, rows, begrow, reccount, marker and decs from the template.
                    ' marker and decs are indexed by sheet column, and reccount is also the sheet
                    ' row where data starts.
                    ReportCommon.ReportGetTableProperty(cell, shtIndex, cols, rows, begrow, reccount, marker, decs, True)

                    '填充表头
                    ReportCommon.ReportFillHeadBotton(_module, cell, shtIndex, Nothing, _
                                                      totProj * cols + 1, totProj * cols + reccount, totProj * cols + reccount + rows, (totProj + 1) * cols)

                    Dim p As Integer
                    ' Scans the top reccount rows for an {itemname} cell and replaces only the
                    ' first match in each row. An empty itemsetup table throws here, and the inner
                    ' Catch handles it.
                    For p = 1 To reccount
                        For tth = 1 To .GetCols(shtIndex) - 1
                            If .GetCellString(tth, p, shtIndex).Trim.Equals("{itemname}") Then
                                .SetCellString(tth, p, shtIndex, dtItemname.Rows(0)(0))
                                Exit For
                            End If
                        Next
                    Next

                    frm.setPB(dt.Rows.Count, 0)

                    '扩行
                    fromLine = reccount
                    ' The template already holds `rows` data rows, so only the surplus is
                    ' inserted. For example, 25 records with 20 template rows inserts 5 rows at
                    ' reccount + 1.
                    If dt.Rows.Count > rows Then
                        .InsertRow(reccount + 1, dt.Rows.Count - rows, 0)
                    End If

                    For Each dr In dt.Rows
                        Dim col As Integer

                        For col = 1 To .GetCols(shtIndex) - 1
                            ' When column 1's marker is "[1]", it gets a running number: the first
                            ' record writes 1, since fromLine equals reccount.
                            If marker(1) & "" = "[1]" And col = 1 Then
                                .SetCellString(1, fromLine, shtIndex, fromLine - reccount + 1) '序号
                            ElseIf (marker(col) & "").Length > 2 Then
                                field = marker(col).Substring(1, marker(col).Length - 2)

                                If Not dr(field) Is DBNull.Value Then
                                    ' Numeric values in columns with decimals are written only
                                    ' when positive and are rounded by Format. For example, decs 2
                                    ' turns 3.456 into "#.00" and gives 3.46. Zero and negative
                                    ' values stay blank.
                                    If IsNumeric(dr(field)) And decs(col) > 0 Then
                                        If dr(field) > 0 Then
                                            nn = dr(field)
                                            formatStr = New String("0"c, decs(col))
                                            nn = Format(nn, "#." & formatStr)
                                            .SetCellDouble(col, fromLine, shtIndex, nn)
                                        End If
                                    Else
                                        ' Text values, and numbers in columns with no decimals,
                                        ' are written as strings. DBNull values are skipped.
                                        strvalue = dr(field)
                                        .SetCellString(col, fromLine, shtIndex, strvalue)
                                    End If
                                End If
                            End If
                        Next
                        fromLine = fromLine + 1
                        intCurCount += 1
                    Next
                End With

                bResult = True
            Catch ex As Exception
                frm.Close()
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                ' Errors raised while filling are shown to the user, and False is returned after
                ' the form closes.
                bResult = False
            End Try

            frm.Close()
            frm = Nothing
            Return bResult

        Catch ex As Exception
            ' After this Catch there is no Return, so the function yields False, Boolean's
            ' default.
            frm.Close()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        Finally
            ' Unlocks the connection on every path, including both error paths.
            _module.UnLockConnection()
        End Try
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property


End Class

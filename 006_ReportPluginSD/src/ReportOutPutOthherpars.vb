' Fills one report sheet from project parameter data. WriteWorkSheet locks the module connection,
' takes four result sets from the PR_GetAll_OtherPars_SD procedure, and reads the item name and
' year count with two plain queries. It then writes summary text into column 1 of rows 3 to 8,
' followed by one detail row per record of the third result set. Template headings of the form
' [Field] choose which record field fills each detail column, and Finally unlocks the connection
' on every exit path.
Imports ZalbeRex.DataAccess.PrjReport
Imports AxCELL50Lib
Imports VbLibrary.DataLayer
Public Class ReportOutPutOthherpars
    Inherits ReportClass.ReportBase

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "4.02、其他参数输出表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "4、参数表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "参数表_其他参数输出表.cll"
        End Get
    End Property
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        '*************************************************************************
        '******************锁定数据库连接
        '*************************************************************************
        Try
            _module.LockConnection()
            Dim theFullDataSet As DataSet
            Dim theitemnameTable As DataTable

            Dim theyearsumTable As DataTable
            Dim yearsum As Integer

            Dim theSuccess As Boolean

            Dim strsqlString1 As String
            Dim strsqlstring2 As String

            Dim str1, str2, str3, str4, str5 As String
            Dim strYearValues As String

            Dim r As Integer
            Dim SectionNo As Integer
            Dim bottomTitleStart, bottomTitleEnd As Short

            '当前sheet内表格的最大列数
            Dim SheetColCount As Integer
            '获取取行数和第一行的位置
            Dim tablerow As Integer    '表格中当前行索引
            Dim RowIndex As Integer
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
            Dim theRowForNumber As Integer

            '搜取所有数据
            '主体部分
            theFullDataSet = SqlHelper.ExecuteDataset(_module.Connection, CommandType.StoredProcedure, "PR_GetAll_OtherPars_SD")

            strsqlString1 = "select itemname from itemsetup"
            theitemnameTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strsqlString1).Tables(0)
            ' yearsum is how many year fields, taken from index 3 onward in each detail record,
            ' are joined into the YP1 cell.
            strsqlstring2 = "select yearsum from dbo.ProjTableYearSetup"
            theyearsumTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strsqlstring2).Tables(0)

            ' An empty ProjTableYearSetup throws here, outside the inner Try, so the outer
            ' Catch shows it and the function returns False.
            yearsum = theyearsumTable.Rows(0).Item(0)
            Try
                With cell
                    DataRow1 = 1
                    .PrintGetBottomTitle(bottomTitleStart, bottomTitleEnd)
                    ' The layout values this call returns by reference (RowIndex, tablerow,
                    ' columnHeadArray, theFormatDig) are what the placeholder scan and detail loop
                    ' below read, so it must run before them.
                    ReportCommon.ReportGetTableProperty(cell, beginSheetIndex, SheetColCount, tablerow, lastRowIndex, RowIndex, columnHeadArray, theFormatDig, True)
                    ' RowAppend keeps its initial 0, so the row bounds reduce to 1, RowIndex,
                    ' RowIndex + tablerow and SheetColCount; e.g. RowIndex 10 and tablerow 3 give
                    ' 1, 10, 13.
                    ReportCommon.ReportFillHeadBotton(_module, cell, beginSheetIndex, Nothing, RowAppend * SheetColCount + 1, _
                                                   RowAppend * SheetColCount + RowIndex, RowAppend * SheetColCount + RowIndex + tablerow, (RowAppend + 1) * SheetColCount)
                    ' Each heading row is scanned for a cell whose trimmed text is {itemname};
                    ' Exit For leaves only the column loop, so at most one placeholder per row is
                    ' replaced.
                    For i = 1 To RowIndex
                        For j = 1 To .GetCols(beginSheetIndex) - 1
                            If .GetCellString(j, i, beginSheetIndex).Trim.Equals("{itemname}") Then
                                .SetCellString(j, i, beginSheetIndex, theitemnameTable.Rows(0).Item(0))
                                Exit For
                            End If
                        Next
                    Next

                    '描绘文件头部分
                    '第一行
                    For r = 0 To theFullDataSet.Tables(0).Rows.Count - 1
                        ' The first field of every record in the first result set is joined, each
                        ' followed by two spaces.
                        str1 = str1 + theFullDataSet.Tables(0).Rows(r).Item(0) + "  "
                    Next
                    ' Row 3 gets that joined line; every summary line after it reads row 0 of the
                    ' second or fourth result set, so an empty set throws and the inner Catch
                    ' returns False.
                    cell.SetCellString(1, 3, beginSheetIndex, str1)

                    '第二行
                    str2 = "资本金比例：" & theFullDataSet.Tables(1).Rows(0).Item("CaptionPercent") & " " & _
                        "资本金：" & theFullDataSet.Tables(1).Rows(0).Item("CaptionMoney") & " "
                    str2 = str2 & "基本预备费率(征地、移民)(%) ：" & theFullDataSet.Tables(1).Rows(0).Item("BaseFeePeople")

                    '第三行
                    str3 = "基本预备费率(枢纽、独立)(%)：" & theFullDataSet.Tables(1).Rows(0).Item("BaseFeeP") & "  " & _
                    "年物价指数(%)：" & theFullDataSet.Tables(1).Rows(0).Item("PriceDiffFee")
                    str3 = str3 & "机组台数：" & theFullDataSet.Tables(1).Rows(0).Item("MachineNumber") & " "


                    '第四行
                    str4 = "利息计算方式：" & theFullDataSet.Tables(1).Rows(0).Item("Computeway") & " " & _
                    "建设期贷款利率(%)" & theFullDataSet.Tables(1).Rows(0).Item("BankMoneyPercent")


                    ' str4 must be written to row 6 here, before it is reassigned below for the
                    ' row 7 and row 8 text.
                    .SetCellString(1, 4, beginSheetIndex, str2)

                    .SetCellString(1, 5, beginSheetIndex, str3)
                    .SetCellString(1, 6, beginSheetIndex, str4)


                    '第七行
                    str4 = "高程：人：" & theFullDataSet.Tables(3).Rows(0).Item("manualnum") & " 机：" & theFullDataSet.Tables(3).Rows(0).Item("machinenum") & " " & _
                    "估算扩大：人" & theFullDataSet.Tables(3).Rows(0).Item("gysnum")

                    '第八行
                    str5 = str4 & " 材：" & theFullDataSet.Tables(3).Rows(0).Item("gysnumMaterial") & " " & _
                    "机：" & theFullDataSet.Tables(3).Rows(0).Item("gysnumMachine") & " "


                    '第九行
                    str4 = "材料计算公式：" & theFullDataSet.Tables(3).Rows(0).Item("materialcalformula")

                    ' Row 7 gets str5, which embeds the reassigned str4, and row 8 then gets str4
                    ' after its last reassignment to the material formula.
                    .SetCellString(1, 7, beginSheetIndex, str5)
                    .SetCellString(1, 8, beginSheetIndex, str4)

                    theRowForNumber = RowIndex
                    ' Writing starts on RowIndex itself and the template already has tablerow data
                    ' rows, so only the surplus is inserted after RowIndex: 12 records with
                    ' tablerow 5 insert 7 rows, and with fewer records nothing is inserted.
                    If theFullDataSet.Tables(2).Rows.Count > tablerow Then .InsertRow(RowIndex + 1, theFullDataSet.Tables(2).Rows.Count - tablerow, 0)
                    For Each DataRow As DataRow In theFullDataSet.Tables(2).Rows
                        strYearValues = ""
                        ' With yearsum 3, fields 3, 4 and 5 are joined, each followed by three
                        ' spaces.
                        For k As Integer = 1 To yearsum
                            strYearValues = strYearValues & DataRow(2 + k) & "   "
                        Next
                        For colindex = 1 To .GetCols(beginSheetIndex) - 1
                            ' For heading [1], column 1 gets theRowForNumber - RowIndex + 1, so
                            ' the first record is numbered 1.
                            If (columnHeadArray(1) & "" = "[1]") And (colindex = 1) Then '第一列是序号
                                .SetCellString(1, theRowForNumber, beginSheetIndex, theRowForNumber - RowIndex + 1)
                                Continue For
                            End If
                            If (columnHeadArray(colindex) & "").Length <= 2 Then Continue For
                            s = columnHeadArray(colindex).Substring(1, columnHeadArray(colindex).Length - 2)
                            If Not DataRow.Item(s) Is System.DBNull.Value Then
                                ' A positive numeric value in a column with decimal places is
                                ' rounded through Format and written as a number: 2 places make
                                ' the mask #.00, so 3.14159 becomes 3.14. Such a value of zero or
                                ' less leaves the cell untouched, and any other value is written
                                ' as text.
                                If IsNumeric(DataRow.Item(s)) And theFormatDig(colindex) > 0 Then
                                    If DataRow.Item(s) > 0 Then
                                        dvalue = DataRow.Item(s)
                                        Dim str As String = New String("0", theFormatDig(colindex))
                                        dvalue = Format(dvalue, "#." & str)
                                        .SetCellDouble(colindex, theRowForNumber, beginSheetIndex, dvalue)
                                    End If
                                Else
                                    strValue = DataRow.Item(s)
                                    .SetCellString(colindex, theRowForNumber, beginSheetIndex, strValue)
                                End If
                            End If
                            ' YP1 is checked after the generic write, so the joined year values
                            ' replace that cell; the record still needs a YP1 field, or Item(s)
                            ' above throws first.
                            If s.Equals("YP1") Then
                                .SetCellString(colindex, theRowForNumber, beginSheetIndex, strYearValues)
                            End If
                        Next

                        theRowForNumber = theRowForNumber + 1
                        SectionNo = SectionNo + 1
                    Next

                End With


                theSuccess = True
            Catch ex As Exception
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                theSuccess = False
            End Try
            ' Reached only after the inner block; an error before it skips this Return and the
            ' function ends with its default False.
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

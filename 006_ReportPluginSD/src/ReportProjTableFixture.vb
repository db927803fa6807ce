' Fills a spreadsheet-style cell control with one estimate report: the section rows of
' ProjTableSort with sortid 2, and the detail rows that the stored procedure
' PR_Report_ProjTableFixture returns for them. WriteWorkSheet drives the run. It reads the saved
' option through LoadOption, which SetReportFormat writes from a modal dialog, and that option
' decides whether the procedure gets 1 or 0 as its second argument. Each template column carries a
' marker such as [name] that names the data column to read, and intNumDigital gives that column's
' decimal places. FillCellData and getDeCodeNum are shared helpers for writing one row, and
' getDeCodeNum turns the ration codes linked to a price into one comma-separated text. The module
' connection is locked for the whole write and unlocked in the outer Finally.
Option Strict Off
Option Explicit On
Imports LordaTor
Imports VbLibrary
Imports VbLibrary.DataLayer
Imports System.Windows.Forms
Imports System.Data.SqlClient


Public Class ReportProjTableFixture
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

#Region "浙江其他地区-机电设备及安装工程概算表"

    '浙江其他地区-机电设备及安装工程概算表

#Region "题头表固定部分输出"


    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    '报表名称
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Dim str As String
            str = "1.06、机电设备及安装工程概算表"
            Return str
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Dim str As String
            str = "1、概算表"
            Return str
        End Get
    End Property
    '报表的模板文件名称
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Dim str As String
            str = "概算表_机电设备及安装工程概算表.cll"
            Return str
        End Get
    End Property

    '重载基类的输出题头表固定部分的函数
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        ' The outer Try exists so that its Finally releases the connection lock on every return,
        ' including the False returns from the error paths.
        Try


            '定义变量
            Dim SNoteDataTable As DataTable
            Dim SConMonoValue As DataTable
            Dim partRows As Integer
            Dim partToFoot As Integer
            Dim singleM As String
            Dim curSheet As Short


            Try

                Dim C_muilHeadCount As Integer
                Dim l_BeginCol As Integer
                Dim bResult As Boolean
                Dim frmPB As frmReportPB

                _module.LockConnection()


                Dim optionobj As Object

                ' When no option is saved yet, the format dialog runs first so the user picks one,
                ' and the option is then read again; the assignment below expects an
                ' option_report.frm_FBGS.
                optionobj = LoadOption()
                If optionobj Is Nothing Then
                    SetReportFormat()
                    optionobj = LoadOption()
                End If

                Dim optionSet As option_report.frm_FBGS

                optionSet = optionobj
                Dim NotShowEndCode As Integer
                ' A non-zero NotShowEndCode switches the procedure's second argument from 1 to 0.
                NotShowEndCode = optionSet.NotShowEndCode

                '获得报表对话框函数
                frmPB = New frmReportPB

                ' Each section row gives one sortID, which is later used to filter the detail
                ' table.
                singleM = "SELECT sortID, sortcode,sortname ,SortTotal,SortFixtureTotal  FROM ProjTableSort where sortid=2 "
                SNoteDataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, singleM).Tables(0)

                singleM = "exec PR_Report_ProjTableFixture 2,1"
                If NotShowEndCode Then
                    singleM = "exec PR_Report_ProjTableFixture 2,0"
                End If
                ' The detail rows for all sections come back in one table and are split per
                ' section by RowFilter on sortID.
                SConMonoValue = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, singleM).Tables(0)
                ' The progress form is shown before any cell is written; the inner Catch closes it
                ' on error, and the normal path closes it after the write.
                frmPB.Show()

                    Try

                        With cell
                            .ReDraw()
                            .Refresh()

                            .PrintGetBottomTitle(partToFoot, partRows) '获得底部标尺
                            '获得页眉内容到和页脚行数
                            curSheet = beginSheetIndex


                            '建立表头文件


                            Dim strFiled() As String        '栏目标识串 例  “    [name] ”
                            Dim tlRow As Integer
                            Dim intNumDigital() As Integer  '每列的小数位数
                            Dim BeginRowNum As Integer      '首子目开始行号
                            Dim sonrow As Integer
                            Dim StartRow As Integer


                            ' 获得工作表头的行、列及有效列等属性
                            ReportGetTableProperty(cell, curSheet, l_BeginCol, C_muilHeadCount, tlRow, StartRow, strFiled, intNumDigital)


                            ' 设置公司、工程名称 
                            BeginRowNum = StartRow
                            sonrow = 1
                            ' StartRow is reset to 0 before the second ReportGetTableProperty
                            ' call, whose extra flag is True, so every later use of StartRow takes
                            ' the value from that call, while BeginRowNum keeps the value from the
                            ' first call.
                            StartRow = 0
                            ' 获得工作表头的行、列及有效列等属性
                            ReportGetTableProperty(cell, curSheet, l_BeginCol, C_muilHeadCount, tlRow, StartRow, strFiled, intNumDigital, True)
                            ReportSetGysOrGs(_module, cell, curSheet, tlRow, StartRow, False)

                            Dim sortid As Integer   '存放各类章节号
                            '循环从数据集中逐行取数写入Excel Sheet
                            frmPB.setPB(SNoteDataTable.Rows.Count, 0)
                            For Each row As DataRow In SNoteDataTable.Rows
                                ' When PBAdd returns True the loop stops, the cells written so far
                                ' stay, and bResult is still set True.
                                If frmPB.PBAdd(1) Then
                                    Exit For
                                End If
                                sortid = row.Item("Sortid")
                                '填充表头
                                ReportFillHeadBotton(_module, cell, curSheet, Nothing, 1, StartRow, StartRow + C_muilHeadCount, l_BeginCol)


                                '##计算各部位插入行数与当前页剩余行数
                                If SConMonoValue.Rows.Count > C_muilHeadCount Then
                                    '计算超出数（插入部位所有记录的行数）
                                    '每个部位的记录数必须大于等于表头行数，否则将报错
                                    Try
                                        Dim irows As Integer  '超出数多占的行数
                                        Dim irowSum As Integer    '超出数占的行数
                                        Dim nCol As Integer


                                        irows = 0
                                        irowSum = 0
                                        nCol = 0

                                        ' DivRem puts the quotient in irowSum and the remainder in
                                        ' irows. With 10 detail rows and 3 header rows, the
                                        ' quotient is 3 and the remainder 1, so nCol = 3*3 = 9.
                                        ' With 9 rows the remainder is 0, so nCol = 9-3 = 6. In
                                        ' both cases C_muilHeadCount plus nCol is at least the
                                        ' detail count.
                                        irowSum = Math.DivRem(SConMonoValue.Rows.Count, C_muilHeadCount, irows)

                                        If irows = 0 Then
                                            nCol = SConMonoValue.Rows.Count - C_muilHeadCount

                                        Else

                                            nCol = C_muilHeadCount * irowSum

                                        End If
                                        '根据数量插入行数

                                        .InsertRow(StartRow + 1, nCol, curSheet)

                                    Catch ex As Exception
                                        ' A failed insert only shows the stack trace, and writing
                                        ' continues with the rows as they are.
                                        MessageBox.Show(ex.StackTrace)
                                    End Try
                                End If

                                ' The template area is cleared before this section's values are
                                ' written into it.
                                .ClearArea(1, StartRow, tlRow, l_BeginCol, curSheet, 1)
                                ' The filter stays set on the shared table after the loop ends.
                                SConMonoValue.DefaultView.RowFilter = "sortID =" & sortid
                                For i As Integer = 0 To SConMonoValue.DefaultView.Count - 1

                                    Dim row1 As DataRow

                                    row1 = SConMonoValue.DefaultView.Item(i).Row


                                    Dim tmpFoot As String

                                    ' strFiled and intNumDigital are indexed by the same column
                                    ' number m, so both must cover columns up to GetCols-1.
                                    For m As Integer = 1 To .GetCols(curSheet) - 1
                                        ' When column 1's marker is [1], the column holds a
                                        ' running number BeginRowNum - StartRow + 1; for example,
                                        ' row 8 with StartRow 5 gives 4.
                                        If (strFiled(1) & "").Equals("[1]") And m = 1 Then '序号列

                                            .SetCellString(1, BeginRowNum, curSheet, BeginRowNum - StartRow + 1)

                                        ElseIf (strFiled(m) & "").Length > 2 Then
                                            ' A marker such as "[name]" becomes "name", the detail
                                            ' column to read. A marker naming no such column
                                            ' throws, which ends the whole write through the Catch
                                            ' below.
                                            tmpFoot = strFiled(m).Substring(1, strFiled(m).Length - 2)


                                            If row1(tmpFoot) IsNot DBNull.Value Then

                                                ' For a numeric value in a column with decimals,
                                                ' only values above 0 are written, so zero and
                                                ' negative amounts leave the cell empty.
                                                If IsNumeric(row1(tmpFoot)) And intNumDigital(m) > 0 Then
                                                    '数字列在excel中默认是靠在右边的，批处理时插入行时普通 数字列不需要格式化。
                                                    If row1(tmpFoot) > 0 Then

                                                        Dim tmpNumber As Decimal
                                                        Dim tmpDigit As String

                                                        tmpNumber = row1(tmpFoot)
                                                        tmpDigit = New String("0", intNumDigital(m))

                                                        ' The value is formatted with a pattern of that many
                                                        ' decimals and converted back to Decimal; for
                                                        ' example, 12.346 with 2 decimals becomes "#.00" →
                                                        ' "12.35" → 12.35.
                                                        tmpNumber = Format(tmpNumber, "#." & tmpDigit)
                                                        .SetCellDouble(m, BeginRowNum, curSheet, tmpNumber)

                                                    End If
                                                Else
                                                    ' All other values, including numbers in columns
                                                    ' with 0 decimals, are written as text.
                                                    Dim str As String = row1(tmpFoot)
                                                    If tmpFoot.ToLower().Equals("code") Then
                                                        ' In the code column, text that sorts between "a"
                                                        ' and "z" is blanked, so "abc" is cleared, while
                                                        ' "z1" sorts after "z" and stays.
                                                        If str >= "a" And str <= "z" Then
                                                            str = ""
                                                        End If
                                                    End If
                                                    .SetCellString(m, BeginRowNum, curSheet, str)
                                                End If
                                            End If
                                        End If
                                    Next


                                    ' Each detail row moves the output down one sheet row, and
                                    ' BeginRowNum is not reset between sections, so sections
                                    ' follow one another.
                                    BeginRowNum += 1
                                Next
                            Next

                        End With
                        bResult = True

                    Catch ex As Exception
                        bResult = False
                        frmPB.Close()
                        ' Any error while writing cells ends the write with False after the
                        ' message, and the cells already written remain.
                        MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Finally

                    End Try

                frmPB.Close()
                frmPB = Nothing
                Return bResult
            Catch ex As Exception
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        Finally
            ' This runs on every exit and pairs with LockConnection above.
            _module.UnLockConnection()

        End Try
    End Function
    ''' <summary>
    ''' Writes one data row across columns 1 to ColCount using the same marker rules as
    ''' WriteWorkSheet. It adds the [DECODE] and [DECODEANDNUM] markers, which are filled from
    ''' getDeCodeNum, but it writes no running number and does not blank the code column. Errors are
    ''' swallowed, so a failing column leaves the rest of the row unwritten.
    ''' </summary>
    Public Overloads Shared Function FillCellData(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, _
                                   ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, _
                                    ByVal strFiled() As String, ByVal intNumDigital() As Integer)
        Try
            With cell
                Dim coli As Integer
                For coli = 1 To ColCount

                    If strFiled(coli).Length > 2 Then

                        ' These markers are matched here by exact uppercase text, while
                        ' getDeCodeNum matches them case-insensitively.
                        If strFiled(coli) = "[DECODEANDNUM]" Or strFiled(coli) = "[DECODE]" Then

                            Dim tempvalue As String = getDeCodeNum(item, DtRow, strFiled(coli))
                            .SetCellString(coli, curRow, curSheet, tempvalue)
                        Else
                            Dim tmpFoot As String
                            tmpFoot = strFiled(coli).Substring(1, strFiled(coli).Length - 2)
                            If DtRow(tmpFoot) IsNot DBNull.Value Then
                                ' The same rule applies as in WriteWorkSheet: numbers in columns
                                ' with decimals are written only when above 0, rounded to that
                                ' column's decimals.
                                If IsNumeric(DtRow(tmpFoot)) And intNumDigital(coli) > 0 Then
                                    '数字列在excel中默认是靠在右边的，批处理时插入行时普通数字列不需要格式化。
                                    If DtRow(tmpFoot) > 0 Then


                                        Dim tmpNumber As Decimal
                                        Dim tmpDigit As String

                                        tmpNumber = DtRow(tmpFoot)
                                        tmpDigit = New String("0", intNumDigital(coli))

                                        tmpNumber = Format(tmpNumber, "#." & tmpDigit)
                                        .SetCellDouble(coli, curRow, curSheet, tmpNumber)


                                    End If
                                Else
                                    Dim tmpstr As String
                                    tmpstr = DtRow(tmpFoot)
                                    .SetCellString(coli, curRow, curSheet, tmpstr)
                                End If
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception

        End Try
    End Function



#End Region
    ''' <summary>
    ''' Looks up the ration rows linked to the row's priceId and joins their codes with commas. For
    ''' [DECODEANDNUM] it also appends "*" and each amount. Any other key leaves the result
    ''' unassigned, and any error returns "".
    ''' </summary>
    Public Shared Function getDeCodeNum(ByVal item As ZalbeRex.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Try
            Dim tmpstr As String
            Dim DeCodeNumStr As String


            If strKey.ToUpper = "[DECODE]" Then
                Dim strsql As String
                Dim tmpDjrow As DataRow
                Dim dv As DataTable
                strsql = "select A.rationcode , B.amount " & _
                         " from ProjRation A, ProjPriceAndRation B " & _
                         " where   a.rationid=B.rationid and  B.priceid=@priceId"


                ' The parameter comes from the row's priceId column; a row without that column
                ' throws, and the method returns "".
                dv = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strsql, New SqlParameter("@priceId", dtRow.Item("priceId"))).Tables(0)

                For Each tmpDjrow In dv.Rows
                    tmpstr = Trim(tmpDjrow.Item(0))
                    '0001~0030杂工  1001~3999极配编码（第一位不用取掉）

                    If tmpstr.Length > 2 Then
                        ' Up to two leading non-digit characters are stripped from codes longer
                        ' than 2 characters: "AB1234" → "1234", "A0012" → "0012", "ABC12" → "C12".
                        ' Codes of 1 or 2 characters stay as they are.
                        If Left(tmpstr, 1) <> "0" And Left(tmpstr, 1) <> "1" And Left(tmpstr, 1) <> "2" And Left(tmpstr, 1) <> "3" And Left(tmpstr, 1) <> "4" And Left(tmpstr, 1) <> "5" And Left(tmpstr, 1) <> "6" And Left(tmpstr, 1) <> "7" And Left(tmpstr, 1) <> "8" And Left(tmpstr, 1) <> "9" Then
                            tmpstr = Right(tmpstr, tmpstr.Length - 1)
                            If Left(tmpstr, 1) <> "0" And Left(tmpstr, 1) <> "1" And Left(tmpstr, 1) <> "2" And Left(tmpstr, 1) <> "3" And Left(tmpstr, 1) <> "4" And Left(tmpstr, 1) <> "5" And Left(tmpstr, 1) <> "6" And Left(tmpstr, 1) <> "7" And Left(tmpstr, 1) <> "8" And Left(tmpstr, 1) <> "9" Then
                                tmpstr = Right(tmpstr, tmpstr.Length - 1)
                            End If
                        End If
                    End If
                    ' Each code is prefixed with a comma, and the first comma is cut after the
                    ' loop, giving for example "1234,0012".
                    DeCodeNumStr = DeCodeNumStr & "," & tmpstr
                Next
                ' With no rows the string is still Nothing, so reading Length throws and the Catch
                ' returns "".
                If DeCodeNumStr.Length > 0 Then
                    DeCodeNumStr = Right(DeCodeNumStr, DeCodeNumStr.Length - 1)
                End If

            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then

                Dim strsql As String
                Dim tmpDjrow As DataRow
                Dim dv As DataTable
                strsql = "select A.rationcode , B.amount " & _
                         " from ProjRation A, ProjPriceAndRation B " & _
                         " where   a.rationid=B.rationid and  B.priceid=@priceId"


                dv = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strsql, New SqlParameter("@priceId", dtRow.Item("priceId"))).Tables(0)

                For Each tmpDjrow In dv.Rows
                    tmpstr = Trim(tmpDjrow.Item(0))
                    '0001~0030杂工  1001~3999极配编码（第一位不用取掉）

                    If tmpstr.Length > 2 Then
                        If Left(tmpstr, 1) <> "0" And Left(tmpstr, 1) <> "1" And Left(tmpstr, 1) <> "2" And Left(tmpstr, 1) <> "3" And Left(tmpstr, 1) <> "4" And Left(tmpstr, 1) <> "5" And Left(tmpstr, 1) <> "6" And Left(tmpstr, 1) <> "7" And Left(tmpstr, 1) <> "8" And Left(tmpstr, 1) <> "9" Then
                            tmpstr = Right(tmpstr, tmpstr.Length - 1)
                            If Left(tmpstr, 1) <> "0" And Left(tmpstr, 1) <> "1" And Left(tmpstr, 1) <> "2" And Left(tmpstr, 1) <> "3" And Left(tmpstr, 1) <> "4" And Left(tmpstr, 1) <> "5" And Left(tmpstr, 1) <> "6" And Left(tmpstr, 1) <> "7" And Left(tmpstr, 1) <> "8" And Left(tmpstr, 1) <> "9" Then
                                tmpstr = Right(tmpstr, tmpstr.Length - 1)
                            End If
                        End If
                    End If
                    ' For example, code "1234" with amount "2.5" adds ",1234*2.5"; a blank or
                    ' non-numeric amount becomes 0 through Val.
                    DeCodeNumStr = DeCodeNumStr & "," & tmpstr & "*" & Val(Trim(tmpDjrow.Item(1) & ""))
                Next
                If DeCodeNumStr.Length > 0 Then
                    DeCodeNumStr = Right(DeCodeNumStr, DeCodeNumStr.Length - 1)
                End If

            End If

            Return DeCodeNumStr
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows the format dialog, seeded from the saved option, or with NotPrintSonCode False when
    ''' none exists. It then builds a fresh option from the dialog's NotPrintSonCode. It saves and
    ''' returns True when no option existed or the new one is not Equal to the old; otherwise it
    ''' falls through and returns False. WriteWorkSheet calls it when no option is saved yet.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim optionobj As Object
        Dim newOptionObj As Object
        Dim optionSet As option_report.frm_FBGS
        optionobj = LoadOption()
        Dim frmFb As frmFbGS
        frmFb = New frmFbGS
        With frmFb
            If optionobj Is Nothing Then
                .NotPrintSonCode = False
            Else
                optionSet = optionobj
                .loadSet(optionSet.NotShowEndCode)
            End If
            .ShowDialog()
            optionSet = New option_report.frm_FBGS
            ' The dialog value must be read here, before Dispose on the next line.
            optionSet.NotShowEndCode = frmFb.NotPrintSonCode
            .Dispose()
            newOptionObj = optionSet
        End With
        If optionobj Is Nothing OrElse optionobj.Equals(newOptionObj) = False Then
            SaveOption(newOptionObj)
            Return True
        End If
    End Function
#End Region
End Class

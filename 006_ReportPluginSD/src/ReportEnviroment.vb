' Fills one sheet of a cost estimate report for environmental protection works, using a
' spreadsheet cell control and a template with bracketed field names. WriteWorkSheet locks the
' module connection and reads the sort row and its fixture rows. It inserts rows when the data
' outgrows the template block, then copies each field into its column. The shared helpers
' FillCellData and getDeCodeNum do the same column-by-column filling for any DataRow; getDeCodeNum
' turns ration codes into a comma list. SetReportFormat asks for the print level and
' percent-change option and stores them only when they change.
Imports ZalbeRex.PrjModule
Imports VbLibrary
Imports VbLibrary.DataLayer
Imports System.Configuration.ConfigurationSettings
Imports System.io
Imports System.Data.OleDb

''' <summary>
''' Report class built on ReportBase; the overridden properties give its display name, category and
''' template file, and WriteWorkSheet does the filling.
''' </summary>
Public Class ReportEnviroment
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.05、环境保护工程概算表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_环境保护工程概算表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns True when every fixture row was written, False after any error; the connection stays
    ''' locked from the first step until the outer Finally.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            ' Paired with UnLockConnection in the outer Finally, so the connection is released
            ' even when a query or the cell control throws.
            _module.LockConnection()
            Dim strTmpHeadLeft As String
            Dim i, intNumberLeft, intNumberRight, NewcurRow As Integer
            Dim strQuery As String
            Dim ColCount, HeadColCount As Integer 'strFiled多出一列，以匹配单元格真正位置
            Dim IntNum() As Integer
            Dim strFiled() As String
            Dim Mycur As frmReportPB
            Dim curSheet As Short
            Dim curRow As Integer
            Dim blnResult As Boolean
            '做表头
            Dim IntMainTableStartRowNum As Integer
            ' Only sort 6 is read, so the outer loop below runs at most once; the stored procedure
            ' on the next line is given the same 6.
            strQuery = "SELECT sortID, sortcode,sortname ,SortTotal,SortFixtureTotal  FROM ProjTableSort where sortid=6 "

            Dim SortTotalTable As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strQuery).tables(0)
            Dim FillFixtureTable As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, "exec PR_Report_ProjTableFixture 6,1").tables(0)
            Mycur = New frmReportPB
            Mycur.Show()

            Try
                With cell
                    .ReDraw()
                    .Refresh()

                    .PrintGetBottomTitle(intNumberLeft, intNumberRight)
                    curSheet = beginSheetIndex
                    ' The first call, with False, yields in NewcurRow the row where data filling
                    ' starts; that row is kept in curRow before NewcurRow is reset and the call
                    ' repeated with True.
                    ReportCommon.ReportGetTableProperty(cell, curSheet, ColCount, HeadColCount, IntMainTableStartRowNum, NewcurRow, strFiled, IntNum, False)

                    curRow = NewcurRow
                    i = 1
                    NewcurRow = 0
                    ReportCommon.ReportGetTableProperty(cell, curSheet, ColCount, HeadColCount, IntMainTableStartRowNum, NewcurRow, strFiled, IntNum, True)

                    ReportCommon.ReportSetGysOrGs(_module, cell, curSheet, IntMainTableStartRowNum, NewcurRow, False)
                    ' The progress bar counts sort rows; PBAdd returning True stops the loop
                    ' early, and the rows written so far stay in the sheet.
                    Mycur.setPB(SortTotalTable.Rows.Count, 0)

                    For Each SortRow As DataRow In SortTotalTable.Rows
                        If Mycur.PBAdd(1) Then
                            Exit For
                        End If
                        Dim SortID As Integer = SortRow("Sortid")

                        '填写表头

                        ReportCommon.ReportFillHeadBotton(_module, cell, curSheet, Nothing, 1, NewcurRow, NewcurRow + HeadColCount, ColCount)

                        ' Only when the fixture rows outnumber HeadColCount. With HeadColCount 10,
                        ' 25 rows give 2 remainder 5, so 20 rows are inserted; 30 rows give 3
                        ' remainder 0, so 30 - 10 = 20 are inserted. Failures here only show the
                        ' stack trace, and filling goes on.
                        If FillFixtureTable.Rows.Count > HeadColCount Then
                            Try
                                Dim Rowinsert As Integer = 0
                                Dim RowinsertPage As Integer = 0
                                Dim RemainsLine As Integer = 0
                                RowinsertPage = Math.DivRem(FillFixtureTable.Rows.Count, HeadColCount, RemainsLine)
                                If RemainsLine = 0 Then
                                    Rowinsert = FillFixtureTable.Rows.Count - HeadColCount
                                Else
                                    Rowinsert = HeadColCount * RowinsertPage
                                End If
                                .InsertRow(NewcurRow + 1, Rowinsert, curSheet) '插入行数
                            Catch ex As Exception
                                MessageBox.Show(ex.StackTrace)
                            End Try
                        End If

                        .ClearArea(1, NewcurRow, IntMainTableStartRowNum, ColCount, curSheet, 1)

                        '根据每页的总页数循环，
                        FillFixtureTable.DefaultView.RowFilter = "sortID =" & SortID
                        Dim RowIndex As Integer
                        Dim ii As Integer

                        For RowIndex = 0 To FillFixtureTable.DefaultView.Count - 1
                            Dim SortItemRow As DataRow = FillFixtureTable.DefaultView.Item(RowIndex).Row
                            '填写表体
                            '设置起始填写行数
                            For ii = 1 To .GetCols(curSheet) - 1 '从第二列循环

                                ' A "[1]" field in column 1 means a serial number counted from
                                ' curRow and NewcurRow instead of a data column.
                                If strFiled(1) & "" = "[1]" And ii = 1 Then

                                    .SetCellString(1, curRow, curSheet, CStr((curRow - NewcurRow + 1)))

                                ElseIf (strFiled(ii) & "").Length > 2 Then
                                    '获取要填写的列的名称
                                    strTmpHeadLeft = strFiled(ii).Substring(1, strFiled(ii).Length - 2)

                                    ' DBNull leaves the cell empty.
                                    If SortItemRow(strTmpHeadLeft) Is DBNull.Value Then
                                    ElseIf IsNumeric(SortItemRow(strTmpHeadLeft)) And IntNum(ii) > 0 Then
                                        ' Zero and negative amounts are not written. With
                                        ' IntNum(ii) = 2 the format pattern is "#.00", so the
                                        ' value is rounded to two decimals before it is stored.
                                        If SortItemRow(strTmpHeadLeft) > 0 Then '小于等于零不填
                                            Dim FillTableAmount As Decimal
                                            FillTableAmount = SortItemRow(strTmpHeadLeft)
                                            Dim strShowNumString As String = New String("0", IntNum(ii))
                                            FillTableAmount = Format(FillTableAmount, "#." & strShowNumString)
                                            .SetCellDouble(ii, curRow, curSheet, FillTableAmount)
                                        End If
                                    Else
                                        Dim tempstr As String = SortItemRow(strTmpHeadLeft)
                                        ' A code value that compares between "a" and "z" is
                                        ' written as an empty string, so such codes do not show in
                                        ' the code column.
                                        If strTmpHeadLeft.ToLower.Equals("code") And tempstr >= "a" And tempstr <= "z" Then
                                            tempstr = ""
                                        End If

                                        .SetCellString(ii, curRow, curSheet, tempstr)
                                    End If
                                End If
                            Next
                            ' One sheet row for each fixture row, whatever columns were filled.
                            curRow = curRow + 1
                        Next


                    Next '循环结束

                End With
                blnResult = True
            Catch ex As Exception
                ' Closed here and again below, so the progress form is always closed before the
                ' method returns.
                Mycur.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                blnResult = False
            Finally
            End Try
            Mycur.Close()
            Mycur = Nothing
            Return blnResult

        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try
    End Function

    'Utility Function 取得DTROW

    Public Shared Function FillCellData(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital As Integer()) As Object
        Try
            '填写表格(先填写左边)
            Dim FillTableAmount As Decimal
            Dim strTmpHeadLeft As String
            Dim strcellString, strShowNumString As String
            Dim i As Integer

            With cell
                For i = 1 To ColCount
                    If strFiled(i).Length > 2 Then
                        ' The two decode fields are not DataRow columns; their text is built from
                        ' the ration tables by getDeCodeNum.
                        If strFiled(i) = "[DECODEANDNUM]" Or strFiled(i) = "[DECODE]" Then
                            strcellString = getDeCodeNum(item, DtRow, strFiled(i))
                            .SetCellString(i, curRow, curSheet, strcellString)
                        Else
                            strTmpHeadLeft = strFiled(i).Substring(1, strFiled(i).Length - 2)
                            If DtRow(strTmpHeadLeft) Is DBNull.Value Then
                            ElseIf IsNumeric(DtRow(strTmpHeadLeft)) And intNumDigital(i) > 0 Then

                                If DtRow(strTmpHeadLeft) > 0 Then
                                    FillTableAmount = DtRow(strTmpHeadLeft)
                                    strShowNumString = New String("0", intNumDigital(i))
                                    FillTableAmount = Format(FillTableAmount, "#." & strShowNumString)
                                    .SetCellDouble(i, curRow, curSheet, FillTableAmount)
                                End If
                            Else
                                strcellString = CStr(DtRow(strTmpHeadLeft))
                                .SetCellString(i, curRow, curSheet, strcellString)
                            End If
                        End If
                    End If
                Next

            End With

        Catch ex As Exception
        End Try

    End Function

    '函数功能：取得人材机解码及数量
    '输入参数：ProjPriceId
    '返回值：取得人材机解码及数量

    Public Shared Function getDeCodeNum(ByVal item As ZalbeRex.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Try
            Dim strSortCodeName, strSortCodeName1 As String
            Dim strsql As String
            Dim drTemp As DataRow
            Dim dtTemp As DataTable
            If strKey.ToUpper = "[DECODE]" Then
                ' priceId is passed through CLng and added to the SQL text, so a value that cannot
                ' convert throws and ends in the empty-string return.
                strsql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CLng(dtRow("priceId"))
                dtTemp = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strsql).Tables(0)
                For Each drTemp In dtTemp.Rows
                    strSortCodeName1 = Trim(CStr(drTemp(0)))

                    ' Codes of more than two characters lose up to two leading non-digit
                    ' characters: "AB123" becomes "123", "A12" becomes "12", "ABC1" becomes "C1";
                    ' "AB" is kept.
                    If strSortCodeName1.Length > 2 Then
                        If (Not Left(strSortCodeName1, 1) = "0") And (Not Left(strSortCodeName1, 1) = "1") And (Not Left(strSortCodeName1, 1) = "2") And (Not Left(strSortCodeName1, 1) = "3") And (Not Left(strSortCodeName1, 1) = "4") And (Not Left(strSortCodeName1, 1) = "5") And (Not Left(strSortCodeName1, 1) = "6") And (Not Left(strSortCodeName1, 1) = "7") And (Not Left(strSortCodeName1, 1) = "8") And (Not Left(strSortCodeName1, 1) = "9") Then
                            strSortCodeName1 = Right(strSortCodeName1, strSortCodeName1.Length - 1)
                            If (Not Left(strSortCodeName1, 1) = "0") And (Not Left(strSortCodeName1, 1) = "1") And (Not Left(strSortCodeName1, 1) = "2") And (Not Left(strSortCodeName1, 1) = "3") And (Not Left(strSortCodeName1, 1) = "4") And (Not Left(strSortCodeName1, 1) = "5") And (Not Left(strSortCodeName1, 1) = "6") And (Not Left(strSortCodeName1, 1) = "7") And (Not Left(strSortCodeName1, 1) = "8") And (Not Left(strSortCodeName1, 1) = "9") Then
                                strSortCodeName1 = Right(strSortCodeName1, strSortCodeName1.Length - 1)
                            End If
                        End If


                    End If

                    ' Each code is preceded by a comma; the first one is removed below, so "X101"
                    ' and "205" give "101,205".
                    strSortCodeName = strSortCodeName & "," & strSortCodeName1
                Next
                If strSortCodeName.Length > 0 Then
                    strSortCodeName = Right(strSortCodeName, strSortCodeName.Length - 1)
                End If
            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then

                strsql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CLng(dtRow("priceId"))
                dtTemp = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strsql).Tables(0)
                For Each drTemp In dtTemp.Rows
                    strSortCodeName1 = Trim(CStr(drTemp(0)))
                    If strSortCodeName1.Length > 2 Then
                        If (Not Left(strSortCodeName1, 1) = "0") And (Not Left(strSortCodeName1, 1) = "1") And (Not Left(strSortCodeName1, 1) = "2") And (Not Left(strSortCodeName1, 1) = "3") And (Not Left(strSortCodeName1, 1) = "4") And (Not Left(strSortCodeName1, 1) = "5") And (Not Left(strSortCodeName1, 1) = "6") And (Not Left(strSortCodeName1, 1) = "7") And (Not Left(strSortCodeName1, 1) = "8") And (Not Left(strSortCodeName1, 1) = "9") Then
                            strSortCodeName1 = Right(strSortCodeName1, strSortCodeName1.Length - 1)
                            If (Not Left(strSortCodeName1, 1) = "0") And (Not Left(strSortCodeName1, 1) = "1") And (Not Left(strSortCodeName1, 1) = "2") And (Not Left(strSortCodeName1, 1) = "3") And (Not Left(strSortCodeName1, 1) = "4") And (Not Left(strSortCodeName1, 1) = "5") And (Not Left(strSortCodeName1, 1) = "6") And (Not Left(strSortCodeName1, 1) = "7") And (Not Left(strSortCodeName1, 1) = "8") And (Not Left(strSortCodeName1, 1) = "9") Then
                                strSortCodeName1 = Right(strSortCodeName1, strSortCodeName1.Length - 1)
                            End If
                        End If


                    End If
                    ' Val reads the amount, with an empty value becoming 0; codes "X101" with
                    ' amount 2.5 and "205" with amount 1 give "101*2.5,205*1".
                    strSortCodeName = strSortCodeName & "," & strSortCodeName1 & "*" & Val(Trim(CStr(drTemp(1) & "")))


                Next
                If strSortCodeName.Length > 0 Then
                    strSortCodeName = Right(strSortCodeName, strSortCodeName.Length - 1)
                End If
            End If
            Return strSortCodeName

        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Shows the level dialog filled from the saved options, or with level 0 and no percent change
    ''' when none are saved. It saves a new option object and returns True only when nothing was
    ''' saved before or Equals finds a difference; otherwise it returns False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim obj As Object
        obj = LoadOption()

        Dim frm As New frmTableLevelSelect
        With frm
            If obj Is Nothing Then
                .blnPrintSon = False
                .Level = 0
            Else
                Dim objTmp As option_report.frm_Table_Pars
                objTmp = obj
                .loadSet(objTmp.IsPrintPercentChangne, objTmp.Level)
            End If
            .ShowDialog()
        End With

        Dim objNew As New option_report.frm_Table_Pars

        objNew.IsPrintPercentChangne = frm.blnPrintSon
        objNew.Level = frm.Level

        Dim objCur As Object
        objCur = objNew

        ' OrElse keeps Equals from being called when obj is Nothing.
        If (obj Is Nothing) OrElse (Not obj.Equals(objCur)) Then
            SaveOption(objCur)
            Return True
        End If

        Return False
    End Function

End Class

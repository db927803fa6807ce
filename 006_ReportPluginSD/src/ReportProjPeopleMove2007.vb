' Builds a cost summary from project table rows and writes it into a spreadsheet-style cell
' control for a report template. WriteWorkSheet runs one SQL batch that pairs detail rows carrying
' two different memo markers by name, adds their totals and works out a share of an overall total.
' It then copies each result row into the sheet column by column, following field tokens read from
' the template. The shared FillCellData and getDeCodeNum apply the same token-driven copying to a
' single row, and getDeCodeNum expands two tokens into code lists from a second query.
' WriteWorkSheet keeps the module's connection locked while it runs.
Imports System.Data.SqlClient
Imports ZalbeRex
Imports VbLibrary.DataLayer
Public Class ReportProjPeopleMove2007
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

#Region "Constructor"
    Public Sub New(ByVal theModule As PrjModule)
        MyBase.New(theModule)
    End Sub
#End Region

#Region " Properties "

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.13、建设征地和移民安置补偿费用概算表"
        End Get
    End Property

#End Region


#Region " Methods "

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_建设征地和移民安置补偿费用概算表.cll"
        End Get
    End Property


    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            ' The connection stays locked for the whole fill and is unlocked in the Finally block.
            ' An exception outside the inner Try is shown in a message, and the function returns
            ' False.
            Me._module.LockConnection()
            Dim dtTable As DataTable
            Dim frmPB As New frmReportPB
            Dim strSql, strTmpName, strTmpCode, rationCode, estType, strTmp As String
            Dim dtRow As DataRow
            Dim ColCount, RowCount, DigCount, i, j, OldCode3Digital As Integer
            Dim index As Short
            Dim CurrentRow As Integer
            Dim IsChangeRow As Boolean
            Dim rowIndex As Integer
            Dim intNumDigital() As Integer
            Dim strFiled() As String
            Dim mCurRows As Integer
            Dim HeadRow As Integer
            Dim BottomRow As Integer
            Dim tmpValue As Decimal
            Dim mSheets As Integer
            Dim totalRow, colRow As Integer
            Dim curValue As Object
            Dim strCurValue As String

            ' Three header values come from sortid 7 rows: the total of the 8-character treecode
            ' row tagged {水库}, the one tagged {枢纽}, and the 4-character overall row. An overall
            ' total of zero becomes 1 so the division cannot fail, but a missing overall row
            ' leaves it NULL and makes every PercentALL NULL. The 12-character detail rows of the
            ' two tags are full-outer-joined on name, so a name found on only one side still
            ' appears, with the other total NULL and counted as 0. A final row with treecode 9999
            ' carries the three header totals and 100.
            strSql = "declare @AllPeopleMoveFee decimal(18,2),@AllPeopleMoveFee01 decimal(18,2),@AllPeopleMoveFee02 decimal(18,2)" & _
                        " select @AllPeopleMoveFee01=total from projtable where sortid=7 and len(treecode)=8 and  memo like '%{水库}%'" & _
                                    " select @AllPeopleMoveFee02=total from projtable where sortid=7 and len(treecode)=8 and  memo like '%{枢纽}%'" & _
                                    " select @AllPeopleMoveFee=total from projtable where sortid=7 and len(treecode)=4  " & _
                                 "if @AllPeopleMoveFee=0 begin " & _
                                 " set @AllPeopleMoveFee=1 end" & _
                        " select isnull(A.treecode,B.treecode) as treecode ,isnull(A.code,B.code) as code,isnull(A.name,B.name) as name,A.total as totalA ,B.total as TotalB  ,isnull(A.total,0) +isnull(B.total,0) as totalALL ," & _
                        "100*(isnull(A.total,0) +isnull(B.total,0))/@AllPeopleMoveFee as PercentALL from (" & _
                        " select treecode, code,name,total from projtable where sortid=7 and len(treecode)=12 and memo like '%{水库}%'" & _
                        " )A full outer join" & _
                        " (select treecode ,code,name,total from projtable where sortid=7 " & _
                        "and len(treecode)=12 and memo like '%{枢纽}%' )B on A.name=B.name" & _
                        " union select'9999' as treecode, '' as code,'合计'as name ,@AllPeopleMoveFee01 as totalA,@AllPeopleMoveFee02 as totalB,@AllPeopleMoveFee as totalALL, 100 as PercentALL "

            ' Each detail row's totalALL is its two totals added, and PercentALL is that sum over
            ' the overall total. For example, totals of 30 and 20 against an overall 200 give
            ' totalALL 50 and PercentALL 25.
            dtTable = SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSql).Tables(0)
            frmPB.Show()

            Try
                With cell
                    .ReDraw()
                    .Refresh()
                    .PrintGetBottomTitle(HeadRow, BottomRow)

                    index = beginSheetIndex

                    ' Only the mCurRows from this first call, made with False, is kept, and it
                    ' becomes the first sheet row to write. mCurRows is then cleared and refilled
                    ' by the second call, made with True, and the sequence numbers below subtract
                    ' that second value.
                    ReportCommon.ReportGetTableProperty(cell, index, ColCount, RowCount, DigCount, mCurRows, strFiled, intNumDigital, False)
                    CurrentRow = mCurRows
                    rowIndex = 1
                    mCurRows = 0
                    ReportCommon.ReportGetTableProperty(cell, index, ColCount, RowCount, DigCount, mCurRows, strFiled, intNumDigital, True)
                    ReportCommon.ReportSetGysOrGs(Me._module, cell, index, DigCount, mCurRows, False)

                    With frmPB
                        .setPB(dtTable.Rows.Count, 0)
                    End With
                    ' Each result row goes to one sheet row, starting at CurrentRow. Columns run
                    ' from 1 to one less than the sheet's column count, and each column's token in
                    ' strFiled decides what is written there.
                    For Each Row As DataRow In dtTable.Rows
                        For colRow = 1 To cell.GetCols(index) - 1
                            ' A token of [1] in column 1 writes a running number instead of data.
                            ' If CurrentRow and mCurRows are both 5, the first row gets 1, the
                            ' next 2, and so on.
                            If strFiled(1) & "" = "[1]" And colRow = 1 Then '序列号
                                cell.SetCellString(1, CurrentRow, index, CStr(CurrentRow - mCurRows + 1)) '得到序列号
                            ElseIf (strFiled(colRow) & "").Length > 2 Then
                                ' Tokens shorter than 3 characters are ignored. Longer ones lose
                                ' their first and last characters to give the column name, so
                                ' [totalALL] reads totalALL. A name that is not in the result
                                ' throws and ends the fill through the inner Catch.
                                strTmpCode = strFiled(colRow).Substring(1, strFiled(colRow).Length - 2)

                                If IsDBNull(Row(strTmpCode)) = False Then


                                    ' Numeric values in a column with a digit count are written as
                                    ' numbers only when positive, so zeros and negatives leave the
                                    ' cell empty. Other values, including numbers in a column with
                                    ' a digit count of zero, are written as text, and NULLs leave
                                    ' the cell untouched.
                                    If IsNumeric(Row(strTmpCode)) And intNumDigital(colRow) > 0 Then
                                        If Row(strTmpCode) > 0 Then
                                            tmpValue = CDec(Row(strTmpCode))
                                            strCurValue = New String("0", intNumDigital(colRow))

                                            ' Format rounds to the column's digit count and the
                                            ' string is converted back, so 1234.567 with 2 digits
                                            ' becomes "1234.57" and then 1234.57.
                                            tmpValue = Format(tmpValue, "#." & strCurValue)
                                            cell.SetCellDouble(colRow, CurrentRow, index, CDbl(tmpValue))
                                        End If
                                    Else
                                        strTmp = CStr(Row(strTmpCode))
                                        cell.SetCellString(colRow, CurrentRow, index, strTmp)
                                    End If

                                End If
                            End If
                        Next

                        CurrentRow = CurrentRow + 1

                        totalRow = totalRow + 1

                    Next

                End With
                IsChangeRow = True

            Catch ex As Exception
                ' Any failure while filling closes the progress window, is shown and returns
                ' False.
                IsChangeRow = False
                frmPB.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Finally
            End Try


            frmPB.Close()
            frmPB = Nothing
            ' This is True only when every result row was written without an exception.
            Return IsChangeRow


        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me._module.UnLockConnection()
        End Try

    End Function

    ''' <summary>
    ''' Writes one DataRow into sheet row curRow, columns 1 to ColCount, using the same token rules
    ''' as WriteWorkSheet with two additions: [DECODEANDNUM] and [DECODE] are expanded by
    ''' getDeCodeNum, and text in the code column may be blanked. Any exception is swallowed, so
    ''' columns after the failing one stay unwritten and the caller gets no signal.
    ''' </summary>
    Public Shared Function FillCellData(ByVal item As PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)
        Try
            Dim d As Decimal, tmpString, strTmpCode As String
            Dim stmode, strCurValue As String
            With cell
                For i As Integer = 1 To ColCount
                    If strFiled(i).Length > 2 Then
                        If strFiled(i) = "[DECODEANDNUM]" Or strFiled(i) = "[DECODE]" Then  '设置代码解析,deCodeNum是自定义的解析函数
                            tmpString = getDeCodeNum(item, DtRow, strFiled(i))
                            .SetCellString(i, curRow, curSheet, tmpString)
                        Else
                            strTmpCode = strFiled(i).Substring(1, strFiled(i).Length - 2)
                            If IsDBNull(DtRow(strTmpCode)) = False Then
                                If IsNumeric(DtRow(strTmpCode)) And intNumDigital(i) > 0 Then
                                    If DtRow(strTmpCode) > 0 Then
                                        d = CDec(DtRow(strTmpCode))
                                        strCurValue = New String("0", intNumDigital(i))
                                        d = Format(d, "#." & strCurValue)
                                        .SetCellDouble(i, curRow, curSheet, CDbl(d))
                                    End If
                                Else
                                    tmpString = CStr(DtRow(strTmpCode))
                                    ' The code value is compared as a string. "b12" lies between
                                    ' "a" and "z" and is blanked, while "101" sorts before "a" and
                                    ' "za" sorts after "z", so both are kept.
                                    If strTmpCode.ToLower.Equals("code") And tmpString >= "a" And tmpString <= "z" Then
                                        tmpString = ""
                                    End If
                                    .SetCellString(i, curRow, curSheet, tmpString)
                                End If
                            End If
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Reads the ration codes and amounts linked to the row's priceId and joins them into a
    ''' comma-separated list. [DECODE] gives codes only, and [DECODEANDNUM] appends *amount to each
    ''' code. The key is compared in upper case; any other key returns Nothing, and a query error
    ''' returns an empty string.
    ''' </summary>
    Public Shared Function getDeCodeNum(ByVal item As PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Dim strDeCode, strSql, strcode As String
        Dim dt As DataTable
        Try
            If strKey.ToUpper = "[DECODE]" Then
                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=@priceId"
                dt = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                For Each drA As DataRow In dt.Rows
                    strcode = Trim(CStr(drA(0)))

                    ' Codes longer than 2 characters lose up to two leading non-digit characters.
                    ' "AB123" becomes "B123" and then "123", "A12" becomes "12", and "AB" is kept
                    ' as is. Only two characters are checked, so "ABC1" ends as "C1".
                    If strcode.Length > 2 Then
                        If Left(strcode, 1) <> "0" And Left(strcode, 1) <> "1" And Left(strcode, 1) <> "2" And Left(strcode, 1) <> "3" And Left(strcode, 1) <> "4" And Left(strcode, 1) <> "5" And Left(strcode, 1) <> "6" And Left(strcode, 1) <> "7" And Left(strcode, 1) <> "8" And Left(strcode, 1) <> "9" Then
                            strcode = Right(strcode, strcode.Length - 1)
                            If Left(strcode, 1) <> "0" And Left(strcode, 1) <> "1" And Left(strcode, 1) <> "2" And Left(strcode, 1) <> "3" And Left(strcode, 1) <> "4" And Left(strcode, 1) <> "5" And Left(strcode, 1) <> "6" And Left(strcode, 1) <> "7" And Left(strcode, 1) <> "8" And Left(strcode, 1) <> "9" Then
                                strcode = Right(strcode, strcode.Length - 1)

                            End If
                        End If
                    End If
                    ' Each code is added with a leading comma, and the first comma is removed
                    ' after the loop. With no rows, strDeCode stays Nothing, reading its Length
                    ' throws, and the Catch turns the result into an empty string.
                    strDeCode = strDeCode + "," + strcode
                Next
                If strDeCode.Length > 0 Then
                    strDeCode = Right(strDeCode, strDeCode.Length - 1)
                End If
            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=@priceId"
                dt = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                For Each drA As DataRow In dt.Rows
                    strcode = Trim(CStr(drA(0)))

                    If strcode.Length > 2 Then
                        If Left(strcode, 1) <> "0" And Left(strcode, 1) <> "1" And Left(strcode, 1) <> "2" And Left(strcode, 1) <> "3" And Left(strcode, 1) <> "4" And Left(strcode, 1) <> "5" And Left(strcode, 1) <> "6" And Left(strcode, 1) <> "7" And Left(strcode, 1) <> "8" And Left(strcode, 1) <> "9" Then
                            strcode = Right(strcode, strcode.Length - 1)
                            If Left(strcode, 1) <> "0" And Left(strcode, 1) <> "1" And Left(strcode, 1) <> "2" And Left(strcode, 1) <> "3" And Left(strcode, 1) <> "4" And Left(strcode, 1) <> "5" And Left(strcode, 1) <> "6" And Left(strcode, 1) <> "7" And Left(strcode, 1) <> "8" And Left(strcode, 1) <> "9" Then
                                strcode = Right(strcode, strcode.Length - 1)

                            End If
                        End If
                    End If
                    ' Amounts go through Val, so rows ("X101", 3) and ("205", 1) give
                    ' "101*3,205*1", and a blank or non-numeric amount gives 0.
                    strDeCode = strDeCode + "," + strcode + "*" + CStr(Val(Trim(drA(1) & "")))

                Next
                If strDeCode.Length > 0 Then
                    strDeCode = Right(strDeCode, strDeCode.Length - 1)
                End If
            End If

        Catch ex As Exception
            strDeCode = ""
        End Try
        Return strDeCode
    End Function


#End Region

#Region " Methods import "
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

#Region "自动设置表格的格式"

    ''' <summary>
    ''' With an empty body, the function returns False, the default for Boolean.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

    End Function

#End Region

End Class

' Fills a report sheet in the cell control from the project database, using rows from the stored
' procedure PR_Report_ProjTableFixture grouped under the sort rows of ProjTableSort.
' WriteWorkSheet reads the saved report option, showing the SetReportFormat dialog first if none
' exists. It uses that option to choose the procedure's second argument, reads layout values from
' the sheet through ReportCommon, inserts rows, then maps each bracketed field name to a data
' column. FillCellData and getDeCodeNum are shared helpers that do the same per-row mapping and
' expand two special keys into ration-code lists read per price id. The connection stays locked
' for the whole fill and is released in Finally.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports ZalbeRex.DataAccess
Imports VbLibrary.DataLayer
Imports System.Data.SqlClient
Imports option_report


Public Class ReportProjTable

    Inherits ReportBase
#Region " 构造函数 "

    Public Sub New(ByVal TheModule As ZalbeRex.PrjModule)
        MyBase.New(TheModule)
    End Sub
#End Region


#Region " 属性 "

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.04、建筑工程概算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_建筑工程概算表.cll"

        End Get
    End Property

    ''' <summary>
    ''' Returns True only when filling the sheet completes; any error is shown and False is
    ''' returned. The connection is unlocked in every case.
    ''' </summary>
    Overloads Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Try
            ' The lock is held until the Finally block, so every exit path, including a failure
            ' while loading the option or running a query, releases it.
            _module.LockConnection()

            Dim obj As Object = Me.LoadOption()
            ' With no saved option the format dialog is shown first. SetReportFormat saves
            ' whenever no option existed before, so the second LoadOption is expected to find one.
            If obj Is Nothing Then
                SetReportFormat()
                obj = Me.LoadOption()
            End If

            Dim SetF As frm_FBGS = obj

            Dim NotPrintSonCode As Integer '0 输出,-1 不输出明细
            ' CInt of a Boolean gives -1 for True and 0 for False, matching the values in the
            ' comment above; the If below treats any nonzero value as True.
            NotPrintSonCode = CInt(SetF.NotShowEndCode)

            Dim _CurrentRow As Integer                    '行号

            Dim BeginRow As Integer, BeginColumn As Integer, MaxColumn As Integer
            Dim PageHeadRowSum As Integer
            Dim BeginPrintRow As Integer
            Dim PageHeadRow As Integer
            Dim MaxRowOfPage As Integer
            Dim strfiled As String()
            Dim types As Integer()
            Dim i As Integer

            Dim pb As frmReportPB
            pb = New frmReportPB()

            Dim strSql As String
            ' The filter sortid=1 limits the outer loop to at most one sort group.
            Dim strSortCode As String = "SELECT sortID, sortcode,sortname ,SortTotal,SortFixtureTotal  FROM ProjTableSort where sortid=1 "
            Dim sortDt As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSortCode).Tables(0)

            '装饰
            strSql = "exec PR_Report_ProjTableFixture 1,1"
            ' Only the procedure's second argument changes: it is 1 by default and 0 when
            ' NotShowEndCode is set.
            If NotPrintSonCode Then
                strSql = "exec PR_Report_ProjTableFixture 1,0"
            End If

            Dim ProjTableInfo_Fixture As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)
            pb.Show()
            Dim result As Boolean
            Try
                With cell
                    .ReDraw()
                    .Refresh()

                    .PrintGetBottomTitle(BeginRow, BeginColumn)

                    Dim SheetIndex As Int16
                    SheetIndex = beginSheetIndex

                    ' The BeginPrintRow returned by this first call becomes the first data row in
                    ' _CurrentRow. BeginPrintRow is then cleared to 0 before the second call with
                    ' True, and the value after that call is the base for the head fill, row
                    ' insertion, clearing and sequence numbers.
                    ReportCommon.ReportGetTableProperty(cell, SheetIndex, PageHeadRow, PageHeadRowSum, MaxColumn, BeginPrintRow, strfiled, types, False)

                    _CurrentRow = BeginPrintRow
                    MaxRowOfPage = 1
                    BeginPrintRow = 0

                    ReportCommon.ReportGetTableProperty(cell, SheetIndex, PageHeadRow, PageHeadRowSum, MaxColumn, BeginPrintRow, strfiled, types, True)

                    ReportCommon.ReportSetGysOrGs(_module, cell, SheetIndex, MaxColumn, BeginPrintRow, False)
                    pb.setPB(sortDt.Rows.Count, 0)
                    For Each r As DataRow In sortDt.Rows
                        ' When PBAdd returns True the loop stops; rows already written stay and
                        ' the result is still True.
                        If pb.PBAdd(1) Then
                            Exit For
                        End If

                        Dim SortID As Integer = r("Sortid")
                        'FILL head
                        ReportCommon.ReportFillHeadBotton(_module, cell, SheetIndex, Nothing, 1, BeginPrintRow, BeginPrintRow + PageHeadRowSum, PageHeadRow)

                        ' Rows are inserted only when the data has more rows than PageHeadRowSum.
                        ' With PageHeadRowSum 20 and 45 rows, DivRem gives 2 remainder 5, so 40
                        ' rows are inserted; with 40 rows the remainder is 0, so 40 - 20 = 20 rows
                        ' are inserted.
                        If ProjTableInfo_Fixture.Rows.Count > PageHeadRowSum Then
                            Try
                                Dim row As Integer
                                Dim count As Integer
                                Dim temp As Integer
                                count = ProjTableInfo_Fixture.Rows.Count
                                temp = 0
                                i = Math.DivRem(count, PageHeadRowSum, temp)
                                If temp = 0 Then
                                    row = count - PageHeadRowSum

                                Else
                                    row = PageHeadRowSum * i
                                End If
                                ' A failure here only shows the stack trace; filling carries on
                                ' with the sheet as it is.
                                .InsertRow(BeginPrintRow + 1, row, SheetIndex)
                            Catch ex As Exception
                                MessageBox.Show(ex.StackTrace)
                            End Try
                        End If

                        .ClearArea(1, BeginPrintRow, MaxColumn, PageHeadRow, SheetIndex, 1)

                        ' The view is restricted to the current sort group. From here i is reused
                        ' as the view index after its DivRem use above.
                        ProjTableInfo_Fixture.DefaultView.RowFilter = "sortID =" & SortID
                        For i = 0 To ProjTableInfo_Fixture.DefaultView.Count - 1

                            Dim mydr As DataRow
                            mydr = ProjTableInfo_Fixture.DefaultView(i).Row

                            ' Columns run from 1 to GetCols - 1, and strfiled and types are
                            ' indexed by the same column number, so both must cover that range.
                            For columnId As Integer = 1 To .GetCols(SheetIndex) - 1
                                ' A "[1]" field in column 1 writes a running number: the first
                                ' data row gets _CurrentRow - BeginPrintRow + 1.
                                If strfiled(1) & "" = "[1]" And columnId = 1 Then
                                    .SetCellString(1, _CurrentRow, SheetIndex, CStr(_CurrentRow - BeginPrintRow + 1))
                                ElseIf Len(strfiled(columnId)) > 2 Then
                                    Dim strcol As String
                                    ' The first and last characters are stripped, so "[Name]"
                                    ' becomes "Name", which must then be a column of the
                                    ' procedure's result.
                                    strcol = strfiled(columnId).Substring(1, strfiled(columnId).Length - 2)
                                    If mydr(strcol) IsNot DBNull.Value Then
                                        ' A positive number is rounded to types(columnId)
                                        ' decimals; with 2 decimals, 3.456 formats as "3.46" and
                                        ' is written as 3.46. Zero or negative numbers are not
                                        ' written, so the cell stays as ClearArea left it.
                                        If IsNumeric(mydr(strcol)) And types(columnId) > 0 Then
                                            If mydr(strcol) > 0 Then
                                                Dim tempDe As Decimal = mydr(strcol)
                                                Dim strtemp As String = New String("0"c, types(columnId))
                                                tempDe = CDec(Format(tempDe, "#." & strtemp))

                                                .SetCellDouble(columnId, _CurrentRow, SheetIndex, tempDe)
                                            End If
                                        Else
                                            Dim tempStr As String = mydr(strcol)
                                            ' In the code column a value that compares as a string
                                            ' between "a" and "z" inclusive, such as "b01", is
                                            ' written blank; "1.1" or "z1" is kept.
                                            If strcol.ToLower.Equals("code") And tempStr >= "a" And tempStr <= "z" Then
                                                tempStr = ""
                                            End If
                                            .SetCellString(columnId, _CurrentRow, SheetIndex, tempStr)
                                        End If

                                    End If
                                End If

                            Next
                            ' Each data row takes exactly one sheet row, continuing across sort
                            ' groups.
                            _CurrentRow = _CurrentRow + 1

                        Next
                    Next
                End With
                result = True

            Catch ex As Exception
                ' An error while filling closes the progress form here and shows the message; the
                ' Close call after the Try runs as well.
                result = False
                pb.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            pb.Close()
            pb = Nothing
            Return result
        Catch ex As Exception
            ' Failures outside the fill itself, such as option loading or the queries, show a
            ' message and leave the function's default return value of False.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try

    End Function

    ''' <summary>
    ''' Writes one DataRow into sheet row curRow with the same bracket mapping as WriteWorkSheet,
    ''' but over columns 1 to ColCount inclusive. "[DECODE]" and "[DECODEANDNUM]", matched
    ''' case-sensitively here, are filled from getDeCodeNum. Any exception silently ends the loop,
    ''' so the remaining columns of that row stay unwritten.
    ''' </summary>
    Shared Function FillCellData(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)

        Dim strcol As String
        Dim i As Integer

        Try
            With cell
                For i = 1 To ColCount
                    If strFiled(i).Length > 2 Then
                        If strFiled(i) = "[DECODEANDNUM]" Or strFiled(i) = "[DECODE]" Then

                            Dim tmpCode As String
                            tmpCode = getDeCodeNum(item, DtRow, strFiled(i))
                            .SetCellString(i, curRow, curSheet, tmpCode)
                        Else
                            strcol = strFiled(i).Substring(1, strFiled(i).Length - 2)


                            If DtRow(strcol) IsNot DBNull.Value Then
                                If IsNumeric(DtRow(strcol)) And intNumDigital(i) > 0 Then
                                    If DtRow(strcol) > 0 Then
                                        Dim tempDe As Decimal = DtRow(strcol)

                                        Dim strTempDigital As String
                                        strTempDigital = New String("0"c, intNumDigital(i))

                                        tempDe = CDec(Format(tempDe, "#." & strTempDigital))
                                        .SetCellDouble(i, curRow, curSheet, tempDe)

                                    End If
                                Else
                                    Dim tempStr As String
                                    tempStr = DtRow(strcol)
                                    If strcol.ToLower.Equals("code") And tempStr >= "a" And tempStr <= "z" Then
                                        tempStr = ""
                                    End If
                                    .SetCellString(i, curRow, curSheet, tempStr)
                                End If
                            End If
                        End If
                    End If
                Next i
            End With
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Builds a comma-separated list of the ration codes linked to the row's priceId. "[DECODE]"
    ''' gives codes only, and "[DECODEANDNUM]" gives code*amount pairs.
    ''' </summary>
    Shared Function getDeCodeNum(ByVal item As ZalbeRex.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Dim strCode, strSql As String
        Dim temp As String
        Dim codeNumarray() As String
        Try
            If strKey.ToUpper = "[DECODE]" Then
                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=@priceId"
                Dim dtdecode As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                For Each deRow As DataRow In dtdecode.Rows
                    ' For codes longer than two characters, up to two leading non-digit characters
                    ' are removed: "AB12" becomes "12" and "A1-1" becomes "1-1". "A1" is kept
                    ' because its length is 2.
                    strCode = Trim(deRow(0))
                    If strCode.Length > 2 Then
                        If Not Left(strCode, 1) = "0" And Not Left(strCode, 1) = "1" And Not Left(strCode, 1) = "2" And Not Left(strCode, 1) = "3" And Not Left(strCode, 1) = "4" And Not Left(strCode, 1) = "5" And Not Left(strCode, 1) = "6" And Not Left(strCode, 1) = "7" And Not Left(strCode, 1) = "8" And Not Left(strCode, 1) = "9" Then
                            strCode = Right(strCode, strCode.Length - 1)

                            If Not Left(strCode, 1) = "0" And Not Left(strCode, 1) = "1" And Not Left(strCode, 1) = "2" And Not Left(strCode, 1) = "3" And Not Left(strCode, 1) = "4" And Not Left(strCode, 1) = "5" And Not Left(strCode, 1) = "6" And Not Left(strCode, 1) = "7" And Not Left(strCode, 1) = "8" And Not Left(strCode, 1) = "9" Then
                                strCode = Right(strCode, strCode.Length - 1)
                            End If
                        End If
                    End If

                    ' temp starts as Nothing, which concatenates as an empty string, so this
                    ' builds ",c1,c2", and the leading comma is dropped afterwards.
                    temp = temp & "," & strCode
                Next
                ' With no ration rows temp is still Nothing, so the Length check throws and the
                ' Catch returns an empty string.
                If temp.Length > 0 Then
                    temp = Right(temp, temp.Length - 1)
                End If
            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=@priceId"
                Dim dtdecode As DataTable = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                For Each deRow As DataRow In dtdecode.Rows
                    strCode = Trim(deRow(0))
                    If strCode.Length > 2 Then
                        If Not Left(strCode, 1) = "0" And Not Left(strCode, 1) = "1" And Not Left(strCode, 1) = "2" And Not Left(strCode, 1) = "3" And Not Left(strCode, 1) = "4" And Not Left(strCode, 1) = "5" And Not Left(strCode, 1) = "6" And Not Left(strCode, 1) = "7" And Not Left(strCode, 1) = "8" And Not Left(strCode, 1) = "9" Then
                            strCode = Right(strCode, strCode.Length - 1)

                            If Not Left(strCode, 1) = "0" And Not Left(strCode, 1) = "1" And Not Left(strCode, 1) = "2" And Not Left(strCode, 1) = "3" And Not Left(strCode, 1) = "4" And Not Left(strCode, 1) = "5" And Not Left(strCode, 1) = "6" And Not Left(strCode, 1) = "7" And Not Left(strCode, 1) = "8" And Not Left(strCode, 1) = "9" Then
                                strCode = Right(strCode, strCode.Length - 1)
                            End If
                        End If
                    End If
                    codeNumarray = New String(4) {}
                    codeNumarray(0) = temp
                    codeNumarray(1) = ","
                    codeNumarray(2) = strCode
                    codeNumarray(3) = "*"
                    ' Val keeps the leading numeric part of the amount, so "2.50" becomes "2.5"
                    ' and an empty amount becomes "0". Codes "A1-1" with amount 2 and "3-5" with
                    ' amount 0.5 give "1-1*2,3-5*0.5".
                    codeNumarray(4) = CStr(Val(Trim(deRow(1) & "")))

                    temp = String.Concat(codeNumarray)
                Next
                If temp.Length > 0 Then
                    temp = Right(temp, temp.Length - 1)
                End If
            End If
        Catch
            ' Any query or conversion failure also yields an empty string.
            temp = ""
        End Try
        Return temp

    End Function

#End Region


#Region " 函数 "


#End Region

#Region " 报表选项 "


    ''' <summary>
    ''' True makes the format dialog available for this report; WriteWorkSheet also calls it itself
    ''' when no option is saved.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The dialog is prefilled from the saved NotShowEndCode, or False when nothing is saved. How
    ''' the dialog was closed is not checked, so its current value is always taken. The option is
    ''' saved and True returned only when none existed before or Equals reports a difference;
    ''' otherwise the result is False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim obj As Object = Me.LoadOption()
        Dim frm As New frmFbGS
        If obj Is Nothing Then
            frm.NotPrintSonCode = False
        Else
            Dim aSetF As frm_FBGS = obj
            frm.loadSet(aSetF.NotShowEndCode)
        End If
        frm.ShowDialog()
        '设置报表格式。
        Dim newobj As New frm_FBGS
        newobj.NotShowEndCode = frm.NotPrintSonCode
        frm.Dispose()

        If obj Is Nothing OrElse Not obj.Equals(newobj) Then
            Me.SaveOption(newobj) '保存报表选项
            Return True
        End If
        Return False
    End Function

#End Region
End Class

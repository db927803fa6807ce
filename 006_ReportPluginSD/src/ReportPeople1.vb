' Fills the reservoir inundation estimate sheet with ProjTable rows of sortid 7 under treecode
' prefix 00010001. It uses the same two-pass ReportCommon layout read, row insertion and
' tag-driven cell fill as the other estimate reports, but has no format dialog. FillCellData and
' getDeCodeNum are shared helpers that fill a single row. For the [DECODE] and [DECODEANDNUM]
' tags, they look up the ration codes linked to the row's priceId and can append amounts to them.
Imports System.Data.SqlClient
Imports VbLibrary.DataLayer
Imports ZalbeRex
Imports ZalbeRex.DataAccess.PrjReport.ReportClass

Public Class ReportPeople1
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

    Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
#Region "属性"
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.08、水库淹没处理概算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_水库淹没处理概算表.cll"
        End Get
    End Property

#End Region

#Region "填充报表数据"
    ''' <summary>
    ''' Holds the module connection lock for the whole fill and releases it in Finally. A failure
    ''' while filling returns False. A failure in the query is shown in a message and leaves the
    ''' default False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Try
            _module.LockConnection()

            Dim dt As DataTable

            Dim pbSeek As Integer
            Dim strSQL As String

            ' The eight-character prefix keeps only the subtree under 00010001. For example,
            ' "000100010003" is included and "00010002" is not. Ordering by treecode keeps each
            ' parent ahead of its children.
            strSQL = "select * from ProjTable where sortid=7 and left(treecode,8)='00010001' order by treecode"
            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSQL).Tables(0)

            Dim pb As frmReportPB = New frmReportPB
            pb.Show()

            Try
                With cell
                    Dim strText As String
                    Dim rowCount As Integer
                    Dim row As Integer 'Excel行索引
                    Dim iSheet As Short
                    Dim iLevel As Integer
                    Dim iColum As Integer
                    Dim i As Integer
                    Dim strTmp As String 'Excel数据          
                    Dim bReadBottom As Boolean
                    Dim xBottomStart As Integer, yBottomStart As Integer
                    Dim xHeaderStart As Integer, yHeaderStart As Integer
                    Dim colCount As Integer
                    Dim rowBottom As Integer
                    Dim rowHead As Integer
                    Dim colHead As Integer
                    Dim intFlag As Integer
                    Dim lngCost As Decimal
                    Dim strFormat As String
                    Dim lngInput As Decimal
                    Dim j As Integer, m As Integer, n As Integer
                    Dim rowMore As Integer
                    Dim curRow As Integer
                    Dim strFiled() As String
                    Dim intNumDigital() As Integer

                    Dim rowsParameter As Integer
                    Dim colsParameter As Integer


                    .ReDraw()
                    .Refresh()
                    .PrintGetBottomTitle(xBottomStart, yBottomStart)
                    iSheet = beginSheetIndex

                    Dim RowPoint As Integer, ColPoint As Integer

                    ' The first read, with the row value from the template, gives the data start
                    ' row that RowPoint begins at. row is then set to 0 and the layout is read a
                    ' second time, with head and bottom excluded.
                    ReportCommon.ReportGetTableProperty(cell, iSheet, colCount, rowCount, xHeaderStart, row, strFiled, intNumDigital, False)

                    RowPoint = row

                    colsParameter = 1
                    row = 0

                    ReportCommon.ReportGetTableProperty(cell, iSheet, colCount, rowCount, xHeaderStart, row, strFiled, intNumDigital, True)

                    ReportCommon.ReportSetGysOrGs(_module, cell, iSheet, xHeaderStart, row, False)

                    Dim CurrPrjId As String
                    Dim WhereStr As String
                    Dim ValidCols As Integer
                    ' The progress form is sized to the number of records before any row is
                    ' written.
                    pb.setPB(dt.Rows.Count, 0)
                    ' Same growth rule as the yearly report. With rowCount = 10, 25 records insert
                    ' 20 rows and 30 records also insert 20 rows.
                    If dt.Rows.Count > rowCount Then

                        '有效的行数，
                        Dim intDYx As Integer = 0
                        Dim intValidRows As Integer = 0
                        Dim intDYxReturn As Integer = 0
                        intValidRows = 0
                        '有效的行数，

                        intValidRows = Math.DivRem(dt.Rows.Count, rowCount, intDYxReturn)
                        If intDYxReturn = 0 Then
                            '整除
                            intDYx = dt.Rows.Count - rowCount
                        Else
                            '多余一部分
                            intDYx = rowCount * intValidRows
                        End If


                        .InsertRow(row + 1, intDYx, CShort(iSheet))
                    End If

                    For Each drTmp As DataRow In dt.Rows
                        ' A column whose tag is two characters or fewer stays blank. A tag naming
                        ' no column of the query result throws, and the fill returns False.
                        For iColum = 1 To .GetCols(CShort(iSheet)) - 1
                            ''写左侧列头
                            If String.Concat(strFiled(1), "").Equals("[1]") And iColum = 1 Then
                                ' The running number counts from the data start row, and it
                                ' replaces any field in column 1.
                                .SetCellString(1, RowPoint, CShort(iSheet), CStr(RowPoint - row + 1))
                            ElseIf String.Concat(strFiled(iColum), "").Length > 2 Then
                                strTmp = strFiled(iColum).Substring(1, strFiled(iColum).Length - 2)
                                If Not drTmp.Item(strTmp) Is System.DBNull.Value Then
                                    If IsNumeric(drTmp.Item(strTmp)) And intNumDigital(iColum) > 0 Then
                                        ' Positive numbers only. Zero and negative amounts in
                                        ' columns with a digit count stay blank, and text values
                                        ' are written unchanged.
                                        If drTmp.Item(strTmp) > 0 Then
                                            lngCost = drTmp.Item(strTmp)
                                            strFormat = StrDup(intNumDigital(iColum), "0")
                                            lngCost = Format(lngCost, "#." & strFormat)
                                            .SetCellDouble(iColum, RowPoint, CShort(iSheet), CDbl(lngCost))
                                        End If
                                    Else
                                        strText = CStr(drTmp.Item(strTmp))
                                        .SetCellString(iColum, RowPoint, CShort(iSheet), strText)
                                    End If
                                End If
                            End If
                        Next

                        RowPoint = RowPoint + 1
                        ColPoint = ColPoint + 1
                    Next
                End With
                WriteWorkSheet = True
            Catch ex As Exception
                WriteWorkSheet = False
                pb.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            pb.Close()
            pb = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try




    End Function

    ''' <summary>
    ''' Writes one DataRow into curRow across columns 1 to ColCount, using the tag and digit arrays
    ''' that ReportGetTableProperty returns. Any exception, such as a tag naming no column, silently
    ''' ends the row and leaves the later columns unwritten.
    ''' </summary>
    Public Shared Function FillCellData(ByVal item As PrjModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)

        Try
            Dim i As Integer
            Dim strText As String
            Dim strTmp As String                'Excel数据          
            Dim lngCost As Decimal
            Dim lngInput As Decimal
            Dim strFormat As String

            With cell
                For i = 1 To ColCount
                    If strFiled(i).Length > 2 Then
                        '量价
                        If strFiled(i) = "[DECODEANDNUM]" Or strFiled(i) = "[DECODE]" Then
                            strText = ReportPeople1.getDeCodeNum(item, DtRow, strFiled(i))
                            .SetCellString(i, curRow, CShort(curSheet), strText)
                        Else
                            ' For other tags, the same rule applies as in WriteWorkSheet: remove
                            ' the brackets, skip DBNull, round positive numbers to the column's
                            ' digit count, and write everything else as text.
                            strTmp = strFiled(i).Substring(1, strFiled(i).Length - 2)
                            If Not DtRow.Item(strTmp) Is System.DBNull.Value Then
                                If IsNumeric(DtRow.Item(strTmp)) And intNumDigital(i) > 0 Then
                                    If DtRow.Item(strTmp) > 0 Then
                                        lngCost = DtRow.Item(strTmp)
                                        strFormat = StrDup(intNumDigital(i), "0")
                                        lngCost = Format(lngCost, "#." & strFormat)
                                        .SetCellDouble(i, curRow, CShort(curSheet), CDbl(lngCost))
                                    End If
                                Else
                                    strText = CStr(DtRow.Item(strTmp))
                                    .SetCellString(i, curRow, CShort(curSheet), strText)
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
    ''' Returns a comma-joined list of the ration codes linked to dtRow's priceId, and, for
    ''' "[DECODEANDNUM]", each code's amount as well. The key is compared in upper case. Any other
    ''' key returns Nothing. Any failure, including a priceId column that is missing from dtRow,
    ''' returns an empty string.
    ''' </summary>
    Public Shared Function getDeCodeNum(ByVal item As PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        Dim dtEjrWET As DataTable
        Dim strReturnValue As String
        Dim strCode As String
        Try

            If strKey.ToUpper = "[DECODE]" Then

                Dim strSQL1 As String
                strSQL1 = "select A.rationcode , B.amount  " & _
                    "from ProjRation A, ProjPriceAndRation B  " & _
                    "where   a.rationid=B.rationid and  B.priceid=@priceId"
                ' The priceId is passed as a parameter. The result has the code in column 0 and
                ' the amount in column 1.
                dtEjrWET = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSQL1, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                For Each drTmp As DataRow In dtEjrWET.Rows
                    strCode = Trim(drTmp.Item(0))
                    ' Codes longer than two characters lose up to two leading non-digit
                    ' characters. For example, "AB123" gives "B123" and then "123", and "A12"
                    ' gives "12". "X1" is too short and is left as it is.
                    If strCode.Length > 2 Then
                        If Not (Left(strCode, 1) = "0") And Not (Left(strCode, 1) = "1") And Not (Left(strCode, 1) = "2") And Not (Left(strCode, 1) = "3") And Not (Left(strCode, 1) = "4") And _
                           Not (Left(strCode, 1) = "5") And Not (Left(strCode, 1) = "6") And Not (Left(strCode, 1) = "7") And Not (Left(strCode, 1) = "8") And Not (Left(strCode, 1) = "9") Then
                            strCode = Strings.Right(strCode, strCode.Length - 1)
                            If Not (Left(strCode, 1) = "0") And Not (Left(strCode, 1) = "1") And Not (Left(strCode, 1) = "2") And Not (Left(strCode, 1) = "3") And Not (Left(strCode, 1) = "4") And _
                               Not (Left(strCode, 1) = "5") And Not (Left(strCode, 1) = "6") And Not (Left(strCode, 1) = "7") And Not (Left(strCode, 1) = "8") And Not (Left(strCode, 1) = "9") Then
                                strCode = Strings.Right(strCode, strCode.Length - 1)
                            End If
                        End If
                    End If
                    ' Each code is added with a leading comma, which is removed after the loop.
                    ' For example, the codes "123" and "45" give "123,45".
                    strReturnValue = strReturnValue & "," & strCode
                Next
                ' When the query returns no rows, strReturnValue is still Nothing, so Length
                ' throws and the Catch turns the result into an empty string.
                If strReturnValue.Length > 0 Then
                    strReturnValue = Strings.Right(strReturnValue, strReturnValue.Length - 1)
                End If
            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                Dim strSQL1 As String
                strSQL1 = "select A.rationcode , B.amount  " & _
                    "from ProjRation A, ProjPriceAndRation B  " & _
                    "where   a.rationid=B.rationid and  B.priceid=@priceId"
                dtEjrWET = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSQL1, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
                For Each drTmp As DataRow In dtEjrWET.Rows
                    strCode = Trim(drTmp.Item(0))
                    If strCode.Length > 2 Then
                        If Not (Left(strCode, 1) = "0") And Not (Left(strCode, 1) = "1") And Not (Left(strCode, 1) = "2") And Not (Left(strCode, 1) = "3") And Not (Left(strCode, 1) = "4") And _
                           Not (Left(strCode, 1) = "5") And Not (Left(strCode, 1) = "6") And Not (Left(strCode, 1) = "7") And Not (Left(strCode, 1) = "8") And Not (Left(strCode, 1) = "9") Then
                            strCode = Strings.Right(strCode, strCode.Length - 1)
                            If Not (Left(strCode, 1) = "0") And Not (Left(strCode, 1) = "1") And Not (Left(strCode, 1) = "2") And Not (Left(strCode, 1) = "3") And Not (Left(strCode, 1) = "4") And _
                               Not (Left(strCode, 1) = "5") And Not (Left(strCode, 1) = "6") And Not (Left(strCode, 1) = "7") And Not (Left(strCode, 1) = "8") And Not (Left(strCode, 1) = "9") Then
                                strCode = Strings.Right(strCode, strCode.Length - 1)
                            End If
                        End If
                    End If
                    ' Val turns the amount into a number, and an empty or null amount becomes 0.
                    ' For example, the rows ("AB123", 2) and ("456", 0.5) give "123*2,456*0.5".
                    strReturnValue = strReturnValue & "," & strCode & "*" & Val(Trim(drTmp.Item(1) & ""))
                Next
                If strReturnValue.Length > 0 Then
                    strReturnValue = Strings.Right(strReturnValue, strReturnValue.Length - 1)
                End If
            End If
        Catch ex As Exception
            strReturnValue = ""
        End Try
        Return strReturnValue

    End Function

#End Region

#Region "格式设置"
    '是否需要格式设置的
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            ' False tells the base class this report has no format dialog, so SetReportFormat
            ' below does nothing and returns False.
            Return False
        End Get
    End Property
    Public Overrides Function SetReportFormat() As Boolean
    End Function

#End Region

End Class

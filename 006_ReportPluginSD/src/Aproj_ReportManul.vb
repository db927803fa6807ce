' Three report classes fill a templated cell control from SQL tables through the ReportBase hooks.
' Each class names its report, its report group and its template file, and overrides
' WriteWorkSheet to write data into the loaded template. The two transport-fee classes share one
' flow: read the sort rows of priceMaterialDriveSort and clone the template sheet once per sort.
' They then substitute {column} placeholders in the header and lay out one five-row block per
' condition from priceMaterialDriveMain, each filled with up to four rows from
' priceMaterialDriveDetail. ReportManul instead writes a single paged list of labour prices, each
' split into a base part and a computed surcharge; every WriteWorkSheet locks the module
' connection around its work and shows errors in a message box before returning False.
Imports VbLibrary.DataLayer
Imports System.Math
''' <summary>
''' Style 1 layout: the conditions of a sort sit side by side in columns 2 to 6 of rows 3 to 5, and
''' each condition's block of four detail rows plus one total row starts at row 7.
''' </summary>
Public Class ReportPriceMaterialDriveFee_1
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase
    Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.02_1、主要材料运输费用计算表(样式1)"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    ''' <summary>
    ''' The template named here must already hold the layout that the hard-coded rows and columns in
    ''' WriteWorkSheet address.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_主要材料运输费用计算表(样式1).cll"
        End Get
    End Property

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property


    Public Overrides Function SetReportFormat() As Boolean
        '根据不同的报表在此进行格式化，如果不要格式化，返回FALSE
        Return False
    End Function
    ''' <summary>
    ''' Sheets are addressed directly as 0 to n-1 for the n sort rows, while copies are placed from
    ''' sheet 1 on, so the template is expected at sheet 0 with beginSheetIndex 0; endSheetIndex is
    ''' not read.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            Dim pagecount As Integer
            Dim pagenum As Integer
            Dim i, j, ii, k As Integer
            Dim sqlMain, sqlDetail As String

            Try
                ' Taken before the first query; the outer Finally releases it on every exit,
                ' including the Return False branches and a failure inside LockConnection itself.
                _module.LockConnection()
                '先取得需要几个表
                Dim strSqlSheet As String
                Dim dtableSheetData As DataTable
                ' Sort -1 is excluded, and ordering by driveSortID fixes which sheet index each
                ' sort receives.
                strSqlSheet = "select * from dbo.priceMaterialDriveSort where driveSortID<>-1 order by driveSortID"
                dtableSheetData = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSqlSheet).Tables(0)

                ' A frmReportPB instance is created, shown and closed at once, before any cell
                ' writing.
                Dim aa As New frmReportPB
                aa.Show()
                aa.Close()

                Try
                    With cell
                        .ReDraw()

                        .Refresh()
                        ' One sheet is inserted per sort beyond the first, then the template at
                        ' beginSheetIndex is copied into each, so n sort rows give n identical
                        ' sheets. Example: 3 sorts insert 2 sheets and copy into sheets 1 and 2.
                        .InsertSheet(beginSheetIndex + 1, dtableSheetData.Rows.Count - 1)
                        For ib As Integer = 1 To dtableSheetData.Rows.Count - 1
                            .CopySheet(ib, beginSheetIndex)
                        Next
                        '一个sheet一个单价
                        Dim dTable As DataTable
                        Dim rowTemp As Integer
                        Dim strCellText As String
                        For s As Integer = 0 To dtableSheetData.Rows.Count - 1
                            .SetCurSheet(s)
                            .PrintGetBottomTitle(pagecount, pagenum)
                            ' Appending "" turns a DBNull name into an empty label instead of
                            ' throwing.
                            .SetSheetLabel(s, dtableSheetData.Rows(s)("driveSortName") & "")
                            ' The header scan covers rows 1 to 5 from column 7 on, leaving columns
                            ' 2 to 6 of rows 3 to 5 to the condition values written below.
                            For r As Integer = 1 To 5
                                For c As Integer = 7 To .GetCols(s)
                                    'dtableSheetData (r, c, s) 不为空就设置
                                    strCellText = .GetCellString(c, r, s) & ""
                                    ' A cell holding {colname} is replaced by that column of the
                                    ' current sort row. A name that is not a column of the sort
                                    ' row makes the DataRow indexer throw, which ends the whole
                                    ' report through the outer Catch.
                                    If strCellText.StartsWith("{") AndAlso strCellText.EndsWith("}") Then
                                        strCellText = strCellText.Replace("{", "").Replace("}", "")
                                        .SetCellString(c, r, s, CType(dtableSheetData.Rows(s)(strCellText) & "", String))
                                    End If
                                Next
                            Next
                            '取得相同的driveSortID的数据,driveSortMainID
                            rowTemp = 1
                            Dim nowinstallid As Integer = CInt(dtableSheetData.Rows(s)("driveSortID"))
                            sqlMain = "select * from dbo.priceMaterialDriveMain " & _
                                " where driveSortID =" & CStr(nowinstallid)
                            dTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlMain).Tables(0)
                            ' rowTemp is the number of conditions for this sort and sets how many
                            ' five-row blocks the sheet gets.
                            rowTemp = dTable.Rows.Count
                            For i = 0 To rowTemp - 1
                                ' Only the first five conditions get header columns 2 to 6; later
                                ' conditions still get blocks below but no header column.
                                If i > 4 Then Exit For
                                ' CType on a DBNull field throws here, which ends the report
                                ' through the outer Catch, unlike the detail cells further down.
                                .SetCellString(2 + i, 3, s, CType(dTable.Rows(i)("Condition"), String))
                                .SetCellString(2 + i, 4, s, CType(dTable.Rows(i)("ConditionAdress"), String))
                                .SetCellString(2 + i, 5, s, CType(dTable.Rows(i)("ConditionPercent"), String))
                            Next
                            '如果大于1，插入行
                            If rowTemp > 1 Then
                                ' Block 0 (rows 7 to 11) comes from the template, so rowTemp-1
                                ' extra blocks of five rows are inserted at row 11. Example: 3
                                ' conditions insert 10 rows, giving blocks at rows 7-11, 12-16 and
                                ' 17-21.
                                .InsertRow(11, 5 * (rowTemp - 1), s)
                                For i = 0 To rowTemp - 1
                                    ' Column 1 spans the block's five rows for the condition
                                    ' number, and in each row columns 2-4, 5-6, 7-8 and 9-10 are
                                    ' joined to match the detail fields. Block 0 is merged again
                                    ' here too, while a single condition relies on the template's
                                    ' own merges.
                                    .MergeCells(1, 7 + i * 5, 1, 11 + i * 5)

                                    For j = 0 To 4
                                        .MergeCells(2, 7 + j + i * 5, 4, 7 + j + i * 5)
                                        .MergeCells(5, 7 + j + i * 5, 6, 7 + j + i * 5)
                                        .MergeCells(7, 7 + j + i * 5, 8, 7 + j + i * 5)
                                        .MergeCells(9, 7 + j + i * 5, 10, 7 + j + i * 5)
                                    Next
                                    .SetCellString(1, 7 + i * 5, s, CStr(i + 1))
                                    .SetCellAlign(1, 7 + i * 5, s, 36)
                                    ' Row 5 of each block is its total row, labelled in column 2
                                    ' and given ConditionNum in column 11 further down.
                                    .SetCellString(2, 11 + i * 5, s, "综合运杂费")
                                    .SetCellAlign(1, 7 + i * 5, s, 36)

                                Next
                            End If

                            For i = 0 To rowTemp - 1
                                ' ii is the ConditionID used to fetch this condition's detail
                                ' rows; both ids are integers formatted straight into the SQL
                                ' text.
                                ii = CInt(dTable.Rows(i)("ConditionID"))
                                ' At most four detail rows are read because each block has four
                                ' detail lines before its total row; top without order by leaves
                                ' the choice of rows to the server.
                                sqlDetail = "select top 4 DriveDtailID,driveSortID,ConditionID,DriveBEAdress,DriveFeeSortName,DriveLenght, DriveFeeFormula ,DriveFeeFormulaOther ,DriveFeeSUM from dbo.priceMaterialDriveDetail " & _
                                    " where driveSortID =" & CStr(nowinstallid) & " and  ConditionID =" & CStr(ii)

                                Dim dTabledetail As DataTable
                                dTabledetail = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlDetail).Tables(0)
                                ' With fewer than four detail rows, Rows(k) throws and the empty
                                ' Catch leaves that line blank. A DBNull in a field converted with
                                ' CType stops the line at that cell, and the cells already written
                                ' stay.
                                For k = 0 To 3
                                    Try
                                        .SetCellString(2, 7 + k + i * 5, s, CType(dTabledetail.Rows(k)("DriveFeeSortName"), String))
                                        .SetCellString(5, 7 + k + i * 5, s, CType(dTabledetail.Rows(k)("DriveBEAdress"), String))
                                        .SetCellDouble(7, 7 + k + i * 5, s, CType(dTabledetail.Rows(k)("DriveLenght"), Double))
                                        Dim feeformula As String = CType(dTabledetail.Rows(k)("DriveFeeFormula") & "", String)
                                        Dim feeformulaother As String = CType(dTabledetail.Rows(k)("DriveFeeFormulaOther") & "", String)
                                        Dim strformulaFee As String
                                        strformulaFee = ""
                                        ' The two formula parts are joined with a plus only when
                                        ' both are present. Example: "L*0.5" and "3" give
                                        ' "L*0.5+3", "L*0.5" and "" give "L*0.5", and two empty
                                        ' parts give an empty cell.
                                        If feeformula = "" And feeformulaother = "" Then
                                            strformulaFee = ""
                                        ElseIf feeformulaother = "" And feeformula <> "" Then
                                            strformulaFee = feeformula
                                        ElseIf feeformula = "" And feeformulaother <> "" Then
                                            strformulaFee = feeformulaother
                                        Else
                                            strformulaFee = feeformula & "+" & feeformulaother
                                        End If

                                        .SetCellString(9, 7 + k + i * 5, s, strformulaFee)
                                        .SetCellString(11, 7 + k + i * 5, s, CType(dTabledetail.Rows(k)("DriveFeeSUM"), String))
                                    Catch ex As Exception

                                    End Try

                                Next

                                ' The total row of block i is row 11+i*5, and ConditionNum goes
                                ' into its column 11.
                                .SetCellString(11, 11 + i * 5, s, CType(dTable.Rows(i)("ConditionNum"), String))
                            Next
                            ' The sort's price goes into column 11 of the row one above the
                            ' GetRows count, a position that moves down with every inserted block.
                            .SetCellString(11, .GetRows(s) - 1, s, dtableSheetData.Rows(s)("price") & "")

                        Next

                    End With

                    ' Reached only after every sort sheet is filled.
                    Return True
                Catch ex As Exception
                    ' Errors from the cell work land here, while query and setup errors reach the
                    ' outer Catch; both show the message and return False, and Finally still
                    ' unlocks.
                    MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End Try
            Catch ex As Exception
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        Finally

            _module.UnLockConnection()
        End Try

    End Function
End Class


''' <summary>
''' Style 2 layout: each condition keeps its captions and values inside its own block in columns 2
''' and 3, with blocks starting at row 8, and the unit of the sort is swapped into the text of the
''' last row.
''' </summary>
Public Class ReportPriceMaterialDriveFee
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase
    Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.02_2、主要材料运输费用计算表(样式2)"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_主要材料运输费用计算表(样式2).cll"
        End Get
    End Property

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property


    Public Overrides Function SetReportFormat() As Boolean
        '根据不同的报表在此进行格式化，如果不要格式化，返回FALSE
        Return False
    End Function
    ''' <summary>
    ''' Same flow as the style 1 writer, except that placeholders are searched in every column of
    ''' rows 1 to 6, the number of conditions is not capped, and the drawing of blocks skips the
    ''' template's first block.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            Dim pagecount As Integer
            Dim pagenum As Integer
            Dim i, j, ii, k As Integer
            Dim sqlMain, sqlDetail As String

            Try
                _module.LockConnection()
                '先取得需要几个表
                Dim strSqlSheet As String
                Dim dtableSheetData As DataTable
                strSqlSheet = "select * from dbo.priceMaterialDriveSort where driveSortID<>-1 order by driveSortID"
                dtableSheetData = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSqlSheet).Tables(0)

                Dim aa As New frmReportPB
                aa.Show()
                aa.Close()

                Try
                    With cell
                        .ReDraw()

                        .Refresh()
                        .InsertSheet(beginSheetIndex + 1, dtableSheetData.Rows.Count - 1)
                        For ib As Integer = 1 To dtableSheetData.Rows.Count - 1
                            .CopySheet(ib, beginSheetIndex)
                        Next
                        '一个sheet一个单价
                        Dim dTable As DataTable
                        Dim rowTemp As Integer
                        Dim strCellText As String
                        For s As Integer = 0 To dtableSheetData.Rows.Count - 1
                            .SetCurSheet(s)
                            .PrintGetBottomTitle(pagecount, pagenum)
                            .SetSheetLabel(s, dtableSheetData.Rows(s)("driveSortName") & "")
                            ' Rows 1 to 6 are scanned in all columns, since this template keeps
                            ' the condition values inside the blocks rather than in header
                            ' columns.
                            For r As Integer = 1 To 6
                                For c As Integer = 1 To .GetCols(s)
                                    'dtableSheetData (r, c, s) 不为空就设置
                                    strCellText = .GetCellString(c, r, s) & ""
                                    If strCellText.StartsWith("{") AndAlso strCellText.EndsWith("}") Then
                                        strCellText = strCellText.Replace("{", "").Replace("}", "")
                                        .SetCellString(c, r, s, CType(dtableSheetData.Rows(s)(strCellText) & "", String))
                                    End If
                                Next
                            Next
                            '取得相同的driveSortID的数据,driveSortMainID
                            rowTemp = 1
                            Dim nowinstallid As Integer = CInt(dtableSheetData.Rows(s)("driveSortID"))
                            sqlMain = "select * from dbo.priceMaterialDriveMain " & _
                                " where driveSortID =" & CStr(nowinstallid)
                            dTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlMain).Tables(0)
                            rowTemp = dTable.Rows.Count
                            If rowTemp > 1 Then
                                ' The template holds block 0 in rows 8 to 12, so extra blocks are
                                ' inserted at row 13. Example: 2 conditions insert 5 rows, and
                                ' block 1 covers rows 13 to 17.
                                .InsertRow(13, 5 * (rowTemp - 1), s)
                                ' The loop starts at 1 because block 0's merges, captions and
                                ' number are already in the template. Each new block merges column
                                ' 1 over five rows, columns 2 and 3 over row pairs 1-2 and 3-4,
                                ' and columns 5-6 and 8-11 in every row.
                                For i = 1 To rowTemp - 1
                                    .MergeCells(1, 8 + i * 5, 1, 12 + i * 5)
                                    .MergeCells(2, 8 + i * 5, 2, 9 + i * 5)
                                    .MergeCells(2, 10 + i * 5, 2, 11 + i * 5)
                                    .MergeCells(3, 8 + i * 5, 3, 9 + i * 5)
                                    .MergeCells(3, 10 + i * 5, 3, 11 + i * 5)

                                    .SetCellAlign(2, 8 + i * 5, s, 36)
                                    .SetCellAlign(2, 10 + i * 5, s, 36)
                                    .SetCellAlign(2, 12 + i * 5, s, 36)
                                    .SetCellAlign(3, 8 + i * 5, s, 36)
                                    .SetCellAlign(3, 10 + i * 5, s, 36)
                                    .SetCellAlign(3, 12 + i * 5, s, 36)
                                    For j = 0 To 4
                                        .MergeCells(5, 8 + j + i * 5, 6, 8 + j + i * 5)
                                        .MergeCells(8, 8 + j + i * 5, 11, 8 + j + i * 5)
                                    Next
                                    ' The captions copy the template's block 0: the number goes in
                                    ' column 1, fixed captions in column 2 at block rows 1, 3 and
                                    ' 5, and a total caption in column 4 of row 5.
                                    .SetCellString(1, 8 + i * 5, s, CStr(i + 1))
                                    .SetCellAlign(1, 8 + i * 5, s, 36)
                                    .SetCellString(2, 8 + i * 5, s, "条件")
                                    .SetCellString(2, 10 + i * 5, s, "地点")
                                    .SetCellString(2, 12 + i * 5, s, "比例")
                                    .SetCellString(4, 12 + i * 5, s, "综合")

                                Next
                            End If
                            For i = 0 To rowTemp - 1
                                ' Condition, place and percent go into column 3 beside those
                                ' captions, at block rows 1, 3 and 5, so the percent shares row
                                ' 12+i*5 with ConditionNum in column 12.
                                .SetCellString(3, 8 + i * 5, s, CType(dTable.Rows(i)("Condition"), String))
                                .SetCellString(3, 10 + i * 5, s, CType(dTable.Rows(i)("ConditionAdress"), String))
                                .SetCellString(3, 12 + i * 5, s, CType(dTable.Rows(i)("ConditionPercent"), String))

                                ii = CInt(dTable.Rows(i)("ConditionID"))
                                sqlDetail = "select top 4 DriveDtailID,driveSortID,ConditionID,DriveBEAdress,DriveFeeSortName,DriveLenght, DriveFeeFormula ,DriveFeeFormulaOther ,DriveFeeSUM from dbo.priceMaterialDriveDetail " & _
                                    " where driveSortID =" & CStr(nowinstallid) & " and  ConditionID =" & CStr(ii)

                                Dim dTabledetail As DataTable
                                dTabledetail = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlDetail).Tables(0)
                                ' Detail lines fill block rows 1 to 4 in columns 4, 5, 7, 8 and
                                ' 12. Missing rows and null fields are handled the same way as in
                                ' the style 1 writer.
                                For k = 0 To 3
                                    Try
                                        .SetCellString(4, 8 + k + i * 5, s, CType(dTabledetail.Rows(k)("DriveFeeSortName"), String))
                                        .SetCellString(5, 8 + k + i * 5, s, CType(dTabledetail.Rows(k)("DriveBEAdress"), String))
                                        .SetCellDouble(7, 8 + k + i * 5, s, CType(dTabledetail.Rows(k)("DriveLenght"), Double))
                                        Dim feeformula As String = CType(dTabledetail.Rows(k)("DriveFeeFormula") & "", String)
                                        Dim feeformulaother As String = CType(dTabledetail.Rows(k)("DriveFeeFormulaOther") & "", String)
                                        Dim strformulaFee As String
                                        strformulaFee = ""
                                        If feeformula = "" And feeformulaother = "" Then
                                            strformulaFee = ""
                                        ElseIf feeformulaother = "" And feeformula <> "" Then
                                            strformulaFee = feeformula
                                        ElseIf feeformula = "" And feeformulaother <> "" Then
                                            strformulaFee = feeformulaother
                                        Else
                                            strformulaFee = feeformula & "+" & feeformulaother
                                        End If
                                        .SetCellString(8, 8 + k + i * 5, s, strformulaFee)
                                        .SetCellString(12, 8 + k + i * 5, s, CType(dTabledetail.Rows(k)("DriveFeeSUM"), String))
                                    Catch ex As Exception

                                    End Try

                                Next
                                .SetCellString(12, 12 + i * 5, s, CType(dTable.Rows(i)("ConditionNum"), String))
                            Next
                            .SetCellString(12, .GetRows(s) - 1, s, dtableSheetData.Rows(s)("price") & "")
                            Dim curUnit As String
                            ' Every lowercase t in the caption of the last row is replaced with
                            ' driveunit, and a DBNull unit gives an empty string. Example:
                            ' driveunit "m3" turns "/t" into "/m3".
                            curUnit = .GetCellString(1, .GetRows(s) - 1, s) & ""
                            curUnit = curUnit.Replace("t", CType(dtableSheetData.Rows(s)("driveunit") & "", String))
                            .SetCellString(1, .GetRows(s) - 1, s, curUnit)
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
            End Try
        Finally

            _module.UnLockConnection()
        End Try

    End Function
End Class


''' <summary>
''' Labour unit price list: one table row per PriceManual item, with its price split into a base
''' part and one surcharge shared by all items, derived from pricemanulpara.
''' </summary>
Public Class ReportManul
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase
    Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.01、人工预算单价表(格式1)"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property
    ''' <summary>
    ''' The template must carry the bracketed field markers and the paging layout that
    ''' ReportCommon.ReportGetTableProperty reads from the sheet.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_人工预算单价表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Works on the single sheet beginSheetIndex. It computes the surcharge, reads the priced
    ''' items, grows the table to whole pages, and then writes each item into the columns named by
    ''' the template markers.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            Dim pagecount As Integer
            Dim pagenum As Integer
            Dim addTotal, addFour, addOne, addThree, addTwo As Double
            Dim dtablePara, dtableManual As DataTable
            Dim strSqlPara, strSqlManual As String
            Dim tableOther As Integer
            Dim curRow As Integer
            Dim sheetIndex As Short
            Dim fieldName As String
            Dim rowNo As Integer
            Dim fieldDecimals() As Integer
            Dim startRow As Integer
            Dim pageIndex As Integer
            Dim tableCols, pageRows As Integer
            Dim decValue As Decimal
            Dim strValue As String
            Dim fieldNames() As String
            Dim drow As DataRow
            Dim strZero As String

            Try
                _module.LockConnection()
                '取得人工单价的加成参数
                strSqlPara = "select orderid ,moneyaddone,moneyaddtwo,moneyaddthree,moneyaddfour,memo from dbo.pricemanulpara order by orderid "
                ' At least two parameter rows are needed in orderid order, and the first two are
                ' paired column by column. Fewer than two rows make Rows(1) throw, which the outer
                ' Catch reports.
                dtablePara = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSqlPara).Tables(0)
                addOne = dtablePara.Rows(0)("moneyaddone") * dtablePara.Rows(1)("moneyaddone")
                addTwo = dtablePara.Rows(0)("moneyaddtwo") * dtablePara.Rows(1)("moneyaddtwo")
                addThree = dtablePara.Rows(0)("moneyaddthree") * dtablePara.Rows(1)("moneyaddthree")
                addFour = dtablePara.Rows(0)("moneyaddfour") * dtablePara.Rows(1)("moneyaddfour")
                ' The four products are summed, divided by 100 and rounded to 2 places with
                ' Math.Round's default round-half-to-even. Example: products 50, 30, 0 and 20 sum
                ' to 100, so addTotal is 1.00.
                addTotal = (addOne + addTwo + addThree + addFour) / 100
                addTotal = Round(addTotal, 2)

                ' addTotal enters the SQL both as the amount subtracted and as a constant column,
                ' so priceFirst + Append equals price for every row; item A0010 is left out.
                strSqlManual = "select gljcode,name,price-" & CStr(addTotal) & " as priceFirst, " & CStr(addTotal) & " as Append, price from dbo.PriceManual where gljcode<>'A0010'"
                dtableManual = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSqlManual).Tables(0)

                Dim aa As New frmReportPB
                aa.Show()
                aa.Close()

                Try
                    With cell
                        .ReDraw()

                        .Refresh()
                        .PrintGetBottomTitle(pagecount, pagenum)
                        sheetIndex = CShort(beginSheetIndex)
                        ' The first call reads the table layout (columns, rows per page, field
                        ' markers and decimals), and the startRow it returns becomes curRow, the
                        ' first data row.
                        ReportCommon.ReportGetTableProperty(cell, sheetIndex, tableCols, pageRows, tableOther, startRow, fieldNames, fieldDecimals, False)
                        curRow = startRow
                        pageIndex = 1
                        ' startRow is cleared before the second call with True. The value that
                        ' call leaves in it bounds the header and footer fill, the insertion point
                        ' and the serial numbers.
                        startRow = 0
                        ReportCommon.ReportGetTableProperty(cell, sheetIndex, tableCols, pageRows, tableOther, startRow, fieldNames, fieldDecimals, True)
                        ' The header and footer text comes from the second parameter row,
                        ' dtablePara.Rows(1).
                        ReportCommon.ReportFillHeadBotton(_module, cell, sheetIndex, dtablePara.Rows(1), 1, startRow, startRow + pageRows, tableCols)
                        '行数超过一页时插入行
                        If dtableManual.Rows.Count > pageRows Then
                            Dim remainder As Integer = 0
                            Dim pages As Integer = 0
                            Dim insertCount As Integer = 0
                            ' The table is padded to whole pages. Example: pageRows 20 and 45
                            ' items give pages 2 and remainder 5, so 40 rows are inserted for 60
                            ' in all; 40 items give remainder 0 and 20 inserted rows, for exactly
                            ' 40.
                            pages = DivRem(dtableManual.Rows.Count, pageRows, remainder)
                            If remainder = 0 Then
                                insertCount = dtableManual.Rows.Count - pageRows
                            Else
                                insertCount = pageRows * pages
                            End If
                            .InsertRow(startRow + 1, insertCount, sheetIndex)
                        End If

                        For Each drow In dtableManual.Rows
                            ' fieldNames(col) holds one bracketed marker per column, such as
                            ' [name]. The last column is not visited.
                            For col As Integer = 1 To .GetCols(sheetIndex) - 1
                                ' A [1] marker in column 1 asks for a serial number, computed from
                                ' the row offset rather than from rowNo.
                                If fieldNames(1) & "" = "[1]" And col = 1 Then
                                    .SetCellString(1, curRow, sheetIndex, CStr(curRow - startRow + 1))
                                ElseIf (fieldNames(col) & "").Length > 2 Then
                                    ' The first and last characters are stripped, so [priceFirst]
                                    ' selects the query field priceFirst. A marker of two
                                    ' characters or fewer leaves its column empty.
                                    fieldName = fieldNames(col).Substring(1, fieldNames(col).Length - 2)
                                    If drow(fieldName) IsNot DBNull.Value Then
                                        ' Numbers in a column with decimals are written as doubles
                                        ' only when greater than zero, so zero and negative
                                        ' amounts stay blank. Numeric fields in columns with zero
                                        ' decimals fall through to plain text.
                                        If IsNumeric(drow(fieldName)) And fieldDecimals(col) > 0 Then
                                            If drow(fieldName) > 0 Then
                                                decValue = CDec(drow(fieldName))
                                                strZero = New String("0"c, fieldDecimals(col))
                                                ' A round trip through Format fixes the value to
                                                ' that many decimals. Example: 12.345 with 2
                                                ' decimals formats with "#.00" to "12.35" and is
                                                ' written as the double 12.35.
                                                decValue = CDec(Format(decValue, "#." & strZero))
                                                .SetCellDouble(col, curRow, sheetIndex, Convert.ToDouble(decValue))
                                            End If
                                        Else
                                            strValue = CStr(drow(fieldName))
                                            .SetCellString(col, curRow, sheetIndex, strValue)
                                        End If
                                    End If
                                End If
                            Next
                            ' curRow advances one row per item, whether or not any cell was
                            ' written.
                            curRow = curRow + 1
                            rowNo = rowNo + 1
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
            End Try
        Finally

            ' Runs on every exit, including the Return statements inside both Try blocks.
            _module.UnLockConnection()
        End Try

    End Function

    ''' <summary>
    ''' Fixed at False, as in the two transport-fee classes.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property
End Class

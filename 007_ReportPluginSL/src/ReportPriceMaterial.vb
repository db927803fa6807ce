' Two report writers fill a cell-control worksheet with material price rows read from
' PriceMaterial and PriceMaterialComp. ReportPriceMaterial03 writes the detail sheet and
' ReportPriceMaterial writes the summary sheet. Both ask LoadOption for a saved setup string and
' fall back to the MaterialSetUp dialog through SetReportFormat when none exists. Both then run
' the same four-part UNION query and copy each row into template columns named by bracketed header
' markers. The summary writer also widens its template with one column per fee name in the setup
' string before reading the layout. Both hold the module connection lock from the start of a call
' until its Finally block.
Imports ZalbeRex.DataAccess
Imports ZalbeRex.DataAccess.PrjReport
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
''' <summary>
''' Writes the detail price sheet, splitting the memo text into pieces across the memo, memo1 and
''' memo2 columns.
''' </summary>
Public Class ReportPriceMaterial03
    Inherits ReportBase
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ReportName = "2.3_1、主要材料预算价格计算表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            ReportSortName = "2、概算附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            TempletFileName = "概算附件附表_主要材料预算价格计算表(2).cll"
        End Get
    End Property
    ''' <summary>
    ''' False here, while the summary report returns True, because this sheet's layout does not
    ''' depend on the chosen fee columns.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            NeedSetFormat = False
        End Get
    End Property

    ''' <summary>
    ''' Seeds MaterialSetUp with the saved setup and the module connection, then shows it modally.
    ''' The result is True only when the dialog produced a setup different from the saved one, or no
    ''' setup was saved, and that new setup is then saved. An unchanged setup or any exception
    ''' leaves the result False. The connection stays locked while the dialog is open.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Try
            _module.LockConnection()
            Dim frm As New MaterialSetUp
            Dim ss As Object = LoadOption()
            Dim newSetup As String

            With frm
                .strSetup = ss
                .sql = _module.Connection
                .loadData()
                .ShowDialog()
                newSetup = .strSetup
                .Dispose()
            End With
            ' ss is Nothing on first use, so OrElse must short-circuit before Equals is called on
            ' it.
            If ss Is Nothing OrElse ss.Equals(newSetup) = False Then
                SaveOption(newSetup)
                SetReportFormat = True
            End If
        Catch ex As Exception
        Finally
            ' Runs on every path, including the caught exceptions above, so the lock taken at
            ' entry is always released.
            _module.UnLockConnection()
        End Try
    End Function

    ''' <summary>
    ''' Loads or prompts for the setup, queries the price rows, adds body rows when the data
    ''' outgrows the template, and then writes one worksheet row per data row. It returns True only
    ''' after every row has been written.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            _module.LockConnection()
            Dim op As Object = Me.LoadOption

            ' With no saved setup the user gets one chance in the dialog; if they close it without
            ' a setup, the second LoadOption still returns Nothing.
            If op Is Nothing Then
                Call SetReportFormat()
            End If
            op = Me.LoadOption
            ' Exit Function inside the Try still runs the Finally block, so the connection is
            ' unlocked on this early return.
            If op Is Nothing Then
                WriteWorkSheet = False : Exit Function
            End If
            Dim strSetup As String = op

            Dim sql As String
            Dim dt As DataTable
            ' Four unioned selects each attach order1 (treeid mapped to rank 0 to 4, any other
            ' treeid to 500), orderMain and orderSecond. Composite materials and rows with
            ' mastergive=1 use their own gljcode with orderSecond 1. Component rows use parent
            ' code + own code with orderSecond 2, so they sort right after their parent within the
            ' same order1 rank. The remaining priced main materials, outside both comp lists and
            ' the listed code and memo exclusions, use 'ZZZZ' with orderSecond 3, which groups
            ' them behind code-keyed rows that compare lower. Each UNION also drops duplicate
            ' rows.
            sql = " select *,case treeid when 22 then 0 " & _
                        " when 2 then 0 " & _
                        " when 3 then 0 " & _
                        " when 4 then 0 " & _
                        " when 5 then 0 " & _
                        " when 6 then 0 " & _
                        " when 7 then 0 " & _
                        "  " & _
                        " when  23  then 1  " & _
                        " when  8  then 2  " & _
                        "  " & _
                        " when  10  then 3 " & _
                        " when 11 then 3 " & _
                        " when 12 then 3 " & _
                        " when 81 then 3 " & _
                        " " & _
                        " when  13  then 4 " & _
                        " when 14 then 4 " & _
                        " when 15 then 4 " & _
                        " when 41 then 4 " & _
                        " when 42 then 4 " & _
                        "  " & _
                        " else 500 " & _
                        " end as order1,  " & _
                        " gljcode as orderMain,  " & _
                        "               1 as orderSecond from PriceMaterial where gljcode in(select gljcode from PriceMaterialComp) " & _
                        " union " & _
                        " select *,case treeid when 22 then 0 " & _
                        " when 2 then 0 " & _
                        " when 3 then 0 " & _
                        " when 4 then 0 " & _
                        " when 5 then 0 " & _
                        " when 6 then 0 " & _
                        " when 7 then 0 " & _
                        "  " & _
                        " when  23  then 1  " & _
                        " when  8  then 2  " & _
                        "  " & _
                        " when  10  then 3 " & _
                        " when 11 then 3 " & _
                        " when 12 then 3 " & _
                        " when 81 then 3 " & _
                        " " & _
                        " when  13  then 4 " & _
                        " when 14 then 4 " & _
                        " when 15 then 4 " & _
                        " when 41 then 4 " & _
                        " when 42 then 4 " & _
                        "  " & _
                        " else 500 " & _
                        " end as order1,  " & _
                        " gljcode as orderMain,  " & _
                        " 1 as orderSecond from PriceMaterial where  mastergive=1 " & _
                        " union " & _
                        " select A.*,case A.treeid when 22 then 0 " & _
                        " when 2 then 0 " & _
                        " when 3 then 0 " & _
                        " when 4 then 0 " & _
                        " when 5 then 0 " & _
                        " when 6 then 0 " & _
                        " when 7 then 0 " & _
                        "  " & _
                        " when  23  then 1  " & _
                        " when  8  then 2  " & _
                        "  " & _
                        " when  10  then 3 " & _
                        " when 11 then 3 " & _
                        " when 12 then 3 " & _
                        " when 81 then 3 " & _
                        " " & _
                        " when  13  then 4 " & _
                        " when 14 then 4 " & _
                        " when 15 then 4 " & _
                        " when 41 then 4 " & _
                        " when 42 then 4 " & _
                        "  " & _
                        " else 500 " & _
                        " end as order1,  " & _
                        " B.gljcode + A.gljcode  as orderMain,2 as orderSecond from PriceMaterial A,PriceMaterialComp B where A.gljcode in(select detailgljcode from PriceMaterialComp) " & _
                        " and A.gljcode=B.detailgljcode  " & _
                        " union " & _
                        " select *,case treeid when 22 then 0 " & _
                        " when 2 then 0 " & _
                        " when 3 then 0 " & _
                        " when 4 then 0 " & _
                        " when 5 then 0 " & _
                        " when 6 then 0 " & _
                        " when 7 then 0 " & _
                        "  " & _
                        " when  23  then 1  " & _
                        " when  8  then 2  " & _
                        "  " & _
                        " when  10  then 3 " & _
                        " when 11 then 3 " & _
                        " when 12 then 3 " & _
                        " when 81 then 3 " & _
                        " " & _
                        " when  13  then 4 " & _
                        " when 14 then 4 " & _
                        " when 15 then 4 " & _
                        " when 41 then 4 " & _
                        " when 42 then 4 " & _
                        "  " & _
                        " else 500 " & _
                        " end as order1,  " & _
                        " 'ZZZZ' as orderMain,  " & _
                        "               3 as orderSecond from PriceMaterial where gljcode not in(select gljcode from PriceMaterialComp union select detailgljcode from PriceMaterialComp ) " & _
                        " and   Price>0 " & _
                        " and not(gljcode in " & _
                        " ('C110010', 'C110020','C110030' )  " & _
                        " or (left(GljCode,7) in ('C110010','C110020','C110030') and memo " & _
                        " in('电' , '风'  ,'水'))) " & _
                        "  and mastergive=0 and IsMainMaterial =1 order by order1,orderMain,orderSecond "
            ' Only the first table of the returned DataSet is used; its row order is the order
            ' written to the sheet.
            dt = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
            Dim frm As New frmReportPB() : frm.Show() : frm.Close()

            Try
                With cell
                    .ReDraw()
                    .Refresh()
                    Dim i As Integer, rowCount As Integer, colCount As Integer, bottomLine As Integer, beginRow As Integer, endRow As Integer
                    Dim arrayHeadOfBody() As String, titleRow As Integer, arrayColLen() As Integer
                    Dim str As Integer, SheetIndex As Short
                    ' Reads the print bottom-title row count and line from the control; neither
                    ' value is used later in this method.
                    .PrintGetBottomTitle(rowCount, bottomLine)
                    SheetIndex = beginSheetIndex
                    Dim currRow As Integer, currSeq As Integer
                    Dim haveSetValue As Boolean
                    Dim decTemp As Decimal
                    Dim strTemp As String
                    ' Fills the layout by reference: body begin and end rows, column count, the
                    ' marker row titleRow, the header texts arrayHeadOfBody and the per-column
                    ' decimal counts arrayColLen, all indexed by template column.
                    Call ReportGetTableProperty(cell, SheetIndex, beginRow, endRow, colCount, titleRow, arrayHeadOfBody, arrayColLen, False)
                    ' Writing starts on the marker row itself; the markers are already held in
                    ' arrayHeadOfBody, and ClearArea below blanks that row before data goes in.
                    currRow = titleRow : currSeq = 1
                    Dim strDriveSortFee() As String
                    strDriveSortFee = strSetup.Split(",")
                    Call ReportFillHeadBotton(_module, cell, SheetIndex, Nothing, 1, titleRow, titleRow + endRow, beginRow)
                    ' The template body holds endRow rows, so extra rows are inserted below the
                    ' marker row only when the data has more rows than that.
                    If dt.Rows.Count > endRow Then
                        Try
                            Dim yushu As Integer = 0
                            Dim shang = 0
                            Dim sumRowN = 0
                            ' Worked example with endRow 10. For 25 rows the quotient is 2 and the
                            ' remainder 5, giving 10*2 = 20 inserted rows and 30 in all. For 20
                            ' rows the remainder is 0, giving 20-10 = 10 inserted rows. An
                            ' insertion failure only shows its stack trace and writing continues.
                            shang = Math.DivRem(dt.Rows.Count, endRow, yushu)

                            If yushu = 0 Then
                                sumRowN = dt.Rows.Count - endRow
                            Else
                                sumRowN = endRow * shang
                            End If
                            .InsertRow(titleRow + 1, sumRowN, SheetIndex)
                        Catch ex As Exception
                            MessageBox.Show(ex.StackTrace)
                        End Try
                    End If
                    ' Clears the body block from the marker row down through titleRow+endRow, so
                    ' template markers and sample values do not remain between written rows.
                    .ClearArea(1, titleRow, colCount, titleRow + endRow, 0, 1)
                    str = titleRow
                    haveSetValue = False
                    ' str counts numbered rows from titleRow, so str - titleRow is the running
                    ' sequence number; currRow advances for every data row, numbered or not.
                    For Each dr As DataRow In dt.Rows
                        ' Parent rows (orderSecond 1) and stand-alone rows (orderSecond 3) get the
                        ' next number, and component rows (orderSecond 2) get a blank cell. For
                        ' example, orderSecond values 1, 2, 2, 3 are numbered 1, blank, blank, 2.
                        If dr("orderSecond") = 1 Or dr("orderSecond") = 3 Then
                            str = str + 1
                            haveSetValue = False
                        Else
                            haveSetValue = True
                        End If
                        If haveSetValue Then


                            .SetCellString(1, currRow, 0, "")

                        Else

                            .SetCellDouble(1, currRow, 0, str - titleRow)

                        End If
                        ' Columns are read from 1 up to one less than GetCols, and each uses the
                        ' marker text stored at the same index in arrayHeadOfBody.
                        For j = 1 To .GetCols(SheetIndex) - 1
                            ' A "[1]" marker in column 1 means that column holds the sequence
                            ' number already written, so it is not filled from the data row.
                            If (arrayHeadOfBody(1) & "" = "[1]" And j = 1) Then
                            ElseIf (arrayHeadOfBody(j) & "").Length > 2 Then
                                Dim colName As String
                                ' Strips the first and last characters of a marker such as
                                ' "[Price]" to get the DataRow column name "Price". Markers of two
                                ' characters or fewer are skipped by the test above.
                                colName = arrayHeadOfBody(j).Substring(1, arrayHeadOfBody(j).Length - 2)
                                If Not dr.Item(colName) Is DBNull.Value Then
                                    ' Numbers go through the rounding path only when the column
                                    ' has a positive decimal count; otherwise they are written as
                                    ' text below. Numeric values of zero or less leave the cell
                                    ' blank.
                                    If IsNumeric(dr.Item(colName)) And arrayColLen(j) > 0 Then
                                        If dr(colName) > 0 Then
                                            decTemp = dr.Item(colName)

                                            strTemp = New String("0", arrayColLen(j))
                                            ' With arrayColLen(j) = 2 the format is "#.00". For
                                            ' example, 12.3456 becomes the text "12.35", which is
                                            ' converted back to Decimal before being written as a
                                            ' double.
                                            decTemp = Format(decTemp, "#." & strTemp)
                                            .SetCellDouble(j, currRow, SheetIndex, decTemp)
                                        End If
                                    Else
                                        strTemp = dr.Item(colName) & ""

                                        Dim piece() As String
                                        ' Memo text is split on "-". For "a-b-c", memo gets "a",
                                        ' memo1 gets "b" and memo2 gets "c". When memo1 or memo2
                                        ' has no matching piece, the whole unsplit text is
                                        ' written.
                                        piece = strTemp.Split("-")
                                        If colName.ToLower() = "memo" Then
                                            strTemp = (piece(0))

                                        ElseIf colName.ToLower() = "memo1" Then
                                            If piece.Length > 1 Then
                                                strTemp = (piece(1))
                                            End If

                                        ElseIf colName.ToLower() = "memo2" Then
                                            If piece.Length > 2 Then
                                                strTemp = (piece(2))
                                            End If

                                        End If

                                        .SetCellString(j, currRow, SheetIndex, strTemp)
                                    End If
                                End If

                            End If
                        Next
                        ' i is advanced alongside currRow but is not read later in this loop.
                        currRow = currRow + 1
                        i = i + 1
                    Next
                    WriteWorkSheet = True
                End With
            Catch ex As Exception
                ' Any failure while writing cells shows this fixed message and returns False; rows
                ' already written remain on the sheet.
                MessageBox.Show("材料单价表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                WriteWorkSheet = False
            Finally

            End Try
        Catch ex As Exception
            ' Catches failures outside the cell writing, such as the query or the setup step,
            ' shows the exception message and returns False.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteWorkSheet = False
        Finally
            ' Releases the lock taken at entry; this Finally also runs for the early Exit Function
            ' when no setup exists.
            _module.UnLockConnection()
        End Try

    End Function
End Class
''' <summary>
''' Writes the summary price sheet. It uses the same query and row numbering as
''' ReportPriceMaterial03, but it builds its fee columns from the setup string and writes text
''' values without splitting them.
''' </summary>
Public Class ReportPriceMaterial
    Inherits ReportBase
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ReportName = "2.3、主要材料预算价格汇总表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            ReportSortName = "2、概算附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            TempletFileName = "概算附表_主要材料预算价格汇总表.cll"
        End Get
    End Property
    ''' <summary>
    ''' True because the fee columns come from the saved setup, so the report needs its format
    ''' chosen before it can be written.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            NeedSetFormat = True
        End Get
    End Property

    ''' <summary>
    ''' Works like ReportPriceMaterial03.SetReportFormat. It returns True only when a new or changed
    ''' setup string was saved.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Try
            _module.LockConnection()
            Dim frm As New MaterialSetUp
            Dim ss As Object = LoadOption()
            Dim newSetup As String

            With frm
                .strSetup = ss
                .sql = _module.Connection
                .loadData()
                .ShowDialog()
                newSetup = .strSetup
                .Dispose()
            End With
            If ss Is Nothing OrElse ss.Equals(newSetup) = False Then
                SaveOption(newSetup)
                SetReportFormat = True
            End If
        Catch ex As Exception
        Finally
            _module.UnLockConnection()
        End Try
    End Function

    ''' <summary>
    ''' Reads the layout twice, once to locate the marker row and once after the fee columns are
    ''' added. Then it pages and writes rows the same way as the detail report.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Try
            _module.LockConnection()
            Dim op As Object = Me.LoadOption

            If op Is Nothing Then
                Call SetReportFormat()
            End If
            op = Me.LoadOption
            If op Is Nothing Then
                WriteWorkSheet = False : Exit Function
            End If
            Dim strSetup As String = op

            Dim sql As String
            Dim dt As DataTable
            ' Same four-part query and ordering as the detail report, so component rows follow
            ' their parent and stand-alone main materials come last within each treeid rank.
            sql = " select *,case treeid when 22 then 0 " & _
                        " when 2 then 0 " & _
                        " when 3 then 0 " & _
                        " when 4 then 0 " & _
                        " when 5 then 0 " & _
                        " when 6 then 0 " & _
                        " when 7 then 0 " & _
                        "  " & _
                        " when  23  then 1  " & _
                        " when  8  then 2  " & _
                        "  " & _
                        " when  10  then 3 " & _
                        " when 11 then 3 " & _
                        " when 12 then 3 " & _
                        " when 81 then 3 " & _
                        " " & _
                        " when  13  then 4 " & _
                        " when 14 then 4 " & _
                        " when 15 then 4 " & _
                        " when 41 then 4 " & _
                        " when 42 then 4 " & _
                        "  " & _
                        " else 500 " & _
                        " end as order1,  " & _
                        " gljcode as orderMain,  " & _
                        "               1 as orderSecond from PriceMaterial where gljcode in(select gljcode from PriceMaterialComp) " & _
                        " union " & _
                        " select *,case treeid when 22 then 0 " & _
                        " when 2 then 0 " & _
                        " when 3 then 0 " & _
                        " when 4 then 0 " & _
                        " when 5 then 0 " & _
                        " when 6 then 0 " & _
                        " when 7 then 0 " & _
                        "  " & _
                        " when  23  then 1  " & _
                        " when  8  then 2  " & _
                        "  " & _
                        " when  10  then 3 " & _
                        " when 11 then 3 " & _
                        " when 12 then 3 " & _
                        " when 81 then 3 " & _
                        " " & _
                        " when  13  then 4 " & _
                        " when 14 then 4 " & _
                        " when 15 then 4 " & _
                        " when 41 then 4 " & _
                        " when 42 then 4 " & _
                        "  " & _
                        " else 500 " & _
                        " end as order1,  " & _
                        " gljcode as orderMain,  " & _
                        " 1 as orderSecond from PriceMaterial where  mastergive=1 " & _
                        " union " & _
                        " select A.*,case A.treeid when 22 then 0 " & _
                        " when 2 then 0 " & _
                        " when 3 then 0 " & _
                        " when 4 then 0 " & _
                        " when 5 then 0 " & _
                        " when 6 then 0 " & _
                        " when 7 then 0 " & _
                        "  " & _
                        " when  23  then 1  " & _
                        " when  8  then 2  " & _
                        "  " & _
                        " when  10  then 3 " & _
                        " when 11 then 3 " & _
                        " when 12 then 3 " & _
                        " when 81 then 3 " & _
                        " " & _
                        " when  13  then 4 " & _
                        " when 14 then 4 " & _
                        " when 15 then 4 " & _
                        " when 41 then 4 " & _
                        " when 42 then 4 " & _
                        "  " & _
                        " else 500 " & _
                        " end as order1,  " & _
                        " B.gljcode + A.gljcode  as orderMain,2 as orderSecond from PriceMaterial A,PriceMaterialComp B where A.gljcode in(select detailgljcode from PriceMaterialComp) " & _
                        " and A.gljcode=B.detailgljcode  " & _
                        " union " & _
                        " select *,case treeid when 22 then 0 " & _
                        " when 2 then 0 " & _
                        " when 3 then 0 " & _
                        " when 4 then 0 " & _
                        " when 5 then 0 " & _
                        " when 6 then 0 " & _
                        " when 7 then 0 " & _
                        "  " & _
                        " when  23  then 1  " & _
                        " when  8  then 2  " & _
                        "  " & _
                        " when  10  then 3 " & _
                        " when 11 then 3 " & _
                        " when 12 then 3 " & _
                        " when 81 then 3 " & _
                        " " & _
                        " when  13  then 4 " & _
                        " when 14 then 4 " & _
                        " when 15 then 4 " & _
                        " when 41 then 4 " & _
                        " when 42 then 4 " & _
                        "  " & _
                        " else 500 " & _
                        " end as order1,  " & _
                        " 'ZZZZ' as orderMain,  " & _
                        "               3 as orderSecond from PriceMaterial where gljcode not in(select gljcode from PriceMaterialComp union select detailgljcode from PriceMaterialComp ) " & _
                        " and   Price>0 " & _
                        " and not(gljcode in " & _
                        " ('C110010', 'C110020','C110030' )  " & _
                        " or (left(GljCode,7) in ('C110010','C110020','C110030') and memo " & _
                        " in('电' , '风'  ,'水'))) " & _
                        "  and mastergive=0 and IsMainMaterial =1 order by order1,orderMain,orderSecond "
            dt = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
            Dim frm As New frmReportPB() : frm.Show() : frm.Close()

            Try

                With cell
                    .ReDraw()
                    .Refresh()
                    Dim i As Integer, rowCount As Integer, colCount As Integer, bottomLine As Integer, beginRow As Integer, endRow As Integer
                    Dim arrayHeadOfBody() As String, titleRow As Integer, arrayColLen() As Integer
                    Dim str As Integer, SheetIndex As Short
                    .PrintGetBottomTitle(rowCount, bottomLine)
                    SheetIndex = beginSheetIndex
                    Dim currRow As Integer, currSeq As Integer
                    Dim haveSetValue As Boolean
                    Dim decTemp As Decimal
                    Dim strTemp As String
                    Call ReportGetTableProperty(cell, SheetIndex, beginRow, endRow, colCount, titleRow, arrayHeadOfBody, arrayColLen, False)
                    currRow = titleRow : currSeq = 1
                    Dim strDriveSortFee() As String
                    ' The setup string is a comma-separated list of fee names. An empty setup
                    ' splits into one empty element, which the ElseIf below leaves untouched.
                    strDriveSortFee = strSetup.Split(",")
                    ' One fee item takes template column 5. With n items, n-1 columns are
                    ' inserted at column 6 so the items fill columns 5 to 5+n-1. An empty setup
                    ' keeps the template's column.
                    If strDriveSortFee.Length > 1 Then
                        .InsertCol(6, strDriveSortFee.Length - 1, 0)

                        ' Each fee gets its display name in the row above the markers and a
                        ' "[name]" marker in the marker row. The marker lets the write loop below
                        ' look up a DataRow column of that name.
                        For i = 0 To strDriveSortFee.Length - 1
                            .SetCellString(i + 5, titleRow - 1, SheetIndex, strDriveSortFee(i))
                            ' The fee name 运杂费 is written as its own header text, but its marker
                            ' becomes "[driveSortFee]" so the value is read from the driveSortFee
                            ' column.
                            If strDriveSortFee(i) = "运杂费" Then
                                strDriveSortFee(i) = "driveSortFee"
                            End If
                            .SetCellString(i + 5, titleRow, SheetIndex, "[" & strDriveSortFee(i) & "]")

                        Next
                        ' Merges the group header row, two rows above the markers, across all fee
                        ' columns. For example, three fees merge columns 5 to 7.
                        .MergeCells(5, titleRow - 2, 5 + strDriveSortFee.Length - 1, titleRow - 2)
                        ' Rows 1 and 2 are merged again across the new column count so the title
                        ' rows span the widened sheet.
                        .MergeCells(1, 1, .GetCols(SheetIndex), 1)
                        .MergeCells(1, 2, .GetCols(SheetIndex), 2)
                    ElseIf strDriveSortFee(0) <> "" Then
                        .SetCellString(5, titleRow - 1, SheetIndex, strDriveSortFee(0))
                        If strDriveSortFee(0) = "运杂费" Then
                            strDriveSortFee(0) = "driveSortFee"
                        End If
                        .SetCellString(5, titleRow, SheetIndex, "[" & strDriveSortFee(0) & "]")
                    End If
                    titleRow = 0
                    ' The layout is read again after the header edits, so arrayHeadOfBody,
                    ' arrayColLen and colCount used in the write loop include the fee columns just
                    ' added. titleRow is reset before the call that fills it again.
                    Call ReportGetTableProperty(cell, SheetIndex, beginRow, endRow, colCount, titleRow, arrayHeadOfBody, arrayColLen, True)
                    Call ReportFillHeadBotton(_module, cell, SheetIndex, Nothing, 1, titleRow, titleRow + endRow, beginRow)
                    ' Same row insertion rule as the detail report. For example, with 25 rows and
                    ' endRow 10, 20 rows are inserted.
                    If dt.Rows.Count > endRow Then
                        Try
                            Dim yushu As Integer = 0
                            Dim shang = 0
                            Dim sumRowN = 0
                            shang = Math.DivRem(dt.Rows.Count, endRow, yushu)

                            If yushu = 0 Then
                                sumRowN = dt.Rows.Count - endRow
                            Else
                                sumRowN = endRow * shang
                            End If
                            .InsertRow(titleRow + 1, sumRowN, SheetIndex)
                        Catch ex As Exception
                            MessageBox.Show(ex.StackTrace)
                        End Try
                    End If
                    .ClearArea(1, titleRow, colCount, titleRow + endRow, 0, 1)
                    str = titleRow

                    haveSetValue = False
                    For Each dr As DataRow In dt.Rows
                        ' Numbering follows the detail report: orderSecond 1 and 3 rows get the
                        ' next sequence number, and orderSecond 2 component rows stay blank.
                        If dr("orderSecond") = 1 Or dr("orderSecond") = 3 Then
                            str = str + 1
                            haveSetValue = False
                        Else
                            haveSetValue = True
                        End If
                        If haveSetValue Then


                            .SetCellString(1, currRow, 0, "")

                        Else

                            .SetCellDouble(1, currRow, 0, str - titleRow)

                        End If
                        For j = 1 To .GetCols(SheetIndex) - 1
                            If (arrayHeadOfBody(1) & "" = "[1]" And j = 1) Then
                            ElseIf (arrayHeadOfBody(j) & "").Length > 2 Then
                                Dim colName As String
                                colName = arrayHeadOfBody(j).Substring(1, arrayHeadOfBody(j).Length - 2)
                                If Not dr.Item(colName) Is DBNull.Value Then
                                    ' Positive numeric values are rounded to the column's decimal
                                    ' count; zero or negative numbers leave the cell empty.
                                    If IsNumeric(dr.Item(colName)) And arrayColLen(j) > 0 Then
                                        If dr(colName) > 0 Then
                                            decTemp = dr.Item(colName)

                                            strTemp = New String("0", arrayColLen(j))
                                            decTemp = Format(decTemp, "#." & strTemp)
                                            .SetCellDouble(j, currRow, SheetIndex, decTemp)
                                        End If
                                    Else
                                        ' Non-numeric values are written as they are, without the
                                        ' memo splitting used by the detail report.
                                        strTemp = dr.Item(colName)

                                        .SetCellString(j, currRow, SheetIndex, strTemp)
                                    End If
                                End If

                            End If
                        Next
                        currRow = currRow + 1
                        i = i + 1
                    Next
                    WriteWorkSheet = True
                End With


            Catch ex As Exception
                ' Shows the fixed report error message and returns False if writing any cell
                ' fails.
                MessageBox.Show("材料单价表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                WriteWorkSheet = False
            Finally

            End Try
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteWorkSheet = False
        Finally
            ' Always releases the connection lock taken at the start of the method, including
            ' after the early return.
            _module.UnLockConnection()
        End Try
    End Function
End Class

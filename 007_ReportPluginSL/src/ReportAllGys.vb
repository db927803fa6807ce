' Three report classes fill one worksheet of a Cell control with a summary estimate table, each
' from its own .cll template, SQL resource text and saved option object. Each WriteWorkSheet takes
' the module's connection lock and loads the saved option. If no option is stored, it first runs
' SetReportFormat. It then formats the option's level values into the SQL and reads the template
' layout through ReportCommon. It rewrites the header and writes one sheet row per result record.
' SetReportFormat opens a level dialog prefilled from the stored option and saves the new choice
' only when nothing was stored or it differs, and WriteWorkSheet relies on that save to get an
' option on first use. The classes differ in option type, in which header rows they rewrite, and
' in the extra per-row handling that ReportAllGys02 adds.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports option_report
Imports VbLibrary.DataLayer

''' <summary>
''' Format 2 of the table. One query returns two tables: the rows to print, and a second table
''' searched by treecode for units. The settings are a frm_Table_Pars holding a level and a print
''' flag.
''' </summary>
Public Class ReportAllGys02
    Inherits ReportBase
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.2_2、总概算表(格式2)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    ''' <summary>
    ''' Template for this format; ReportAllGys01 and ReportAllGys both name a different, shared
    ''' template file.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_总概算表02.cll"
        End Get
    End Property

    ''' <summary>
    ''' Fills the sheet at beginSheetIndex. Returns True once every result row is written and False
    ''' when the inner Catch handles a fill error.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            ' Paired with UnLockConnection in Finally, so the lock spans option loading, the query
            ' and the whole fill.
            _module.LockConnection()
            Dim ds As DataSet         '保存生成报表的数据库记录数据集
            Dim trData As DataTable, dtData As DataTable  '保存生成报表的数据库记录数据集
            Dim theTableParas As frm_Table_Pars
            Dim beginRow As Integer    '开始行
            Dim theSelectLevel As Integer
            Dim tempObj As Object
            ' With nothing stored, SetReportFormat shows the dialog and always saves in that case,
            ' so the second LoadOption reads the object just saved. The assignment below then
            ' treats it as a frm_Table_Pars.
            tempObj = Me.LoadOption()
            If tempObj Is Nothing Then
                SetReportFormat()
                tempObj = Me.LoadOption()
            End If
            theTableParas = tempObj
            ' The chosen level goes unchanged into placeholder {0} of the query text; unlike
            ' ReportAllGys01, a level of 0 is passed as is.
            theSelectLevel = theTableParas.Level

            '查询数据库记录
            ds = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, String.Format(Resource.Items("Report_GetTotalGys_02"), theSelectLevel))
            ' Table 0 supplies one sheet row per record. Table 1 is only searched by treecode for
            ' the unit of rows whose tpercent is 100.
            trData = ds.Tables(0)
            dtData = ds.Tables(1)

            '显示进度窗口

            Dim frmReportPB As New frmReportPB
            ' The progress window is opened and closed at once, before any cell is written.
            frmReportPB.Show()
            frmReportPB.Close()

            Try
                '下面加入生成报表的代码
                With cell
                    Dim begRow As Integer, bottomLvl As Integer  '表格底部开始行
                    Dim iCol As Integer         '列
                    Dim DetailstartRow As Integer   '细目开始行
                    Dim i As Integer
                    Dim j As Integer
                    Dim iTitleRows As Integer       '标题行数
                    Dim iDelRow As Integer          '多行剩余
                    Dim RowCount As Integer         '行计数
                    Dim TmpCount As Integer         '行计数
                    Dim iHeadBottomLvl As Integer
                    Dim tbl_info() As String
                    Dim Column_Decimals() As Integer
                    .ReDraw()
                    .Refresh()

                    .PrintGetBottomTitle(begRow, bottomLvl)

                    ' Only this one sheet is filled; beginSheetIndex has to fit in a Short.
                    Dim sheetIndex As Short = beginSheetIndex

                    '表格属性
                    '                         表格其实行数（根据标题填充模版），表头数据仍然数量，属性列号数组
                    ReportCommon.ReportGetTableProperty(cell, sheetIndex, DetailstartRow, iTitleRows, iCol, iHeadBottomLvl, tbl_info, Column_Decimals, False)
                    ' The first ReportGetTableProperty call (last argument False) gives the header
                    ' depth that RowCount keeps as the sheet row of the first record.
                    ' iHeadBottomLvl is then zeroed so the second call, with True, sets it afresh
                    ' along with tbl_info and Column_Decimals.
                    RowCount = iHeadBottomLvl
                    beginRow = 1
                    iHeadBottomLvl = 0
                    ReportCommon.ReportGetTableProperty(cell, sheetIndex, DetailstartRow, iTitleRows, iCol, iHeadBottomLvl, tbl_info, Column_Decimals, True)
                    '填行头
                    ReportCommon.ReportFillHeadBotton(_module, cell, sheetIndex, Nothing, 1, iHeadBottomLvl, iHeadBottomLvl + iTitleRows, DetailstartRow)
                    Dim NeedRowsCount As Integer    '需要的行
                    Dim strTmp As String = ""

                    ' Scans header rows 1 to iHeadBottomLvl in columns 1 to one less than GetCols.
                    ' "RMB" becomes 元 when the project's CalcluteUnit is 1 (within 0.00001) and 万元
                    ' for any other unit, e.g. 10000. A cell holding "RMB" only gets the currency
                    ' replaced, even if it also holds "{ItemName}". Every scanned cell is written
                    ' back, changed or not.
                    For i = 1 To .GetCols(sheetIndex) - 1
                        For j = 1 To iHeadBottomLvl
                            strTmp = .GetCellString(i, j, sheetIndex)
                            If strTmp.IndexOf("RMB") >= 0 Then
                                If Math.Abs(_module.m_PrjProperty.CalcluteUnit - 1) < 0.00001 Then
                                    strTmp = strTmp.Replace("RMB", "元")
                                Else
                                    strTmp = strTmp.Replace("RMB", "万元")
                                End If
                            ElseIf strTmp.IndexOf("{ItemName}") >= 0 Then
                                strTmp = strTmp.Replace("{ItemName}", _module.m_PrjProperty.PrjName)
                            End If
                            .SetCellString(i, j, sheetIndex, strTmp)
                        Next
                    Next
                    '设置公司或工程名称
                    ReportCommon.ReportSetGysOrGs(_module, cell, sheetIndex, iCol, iHeadBottomLvl)

                    ' The template has iTitleRows detail rows. When the records exceed them, rows
                    ' are inserted below the header so the total is the smallest multiple of
                    ' iTitleRows that holds every record. For 25 records and 10 rows, DivRem gives
                    ' 2 remainder 5, so 20 are inserted for 30 in all. For 20 records, remainder
                    ' 0, so 10 are inserted for exactly 20.
                    If trData.Rows.Count > iTitleRows Then
                        Try
                            Dim IremRows As Integer = 0
                            iDelRow = 0
                            NeedRowsCount = 0
                            iDelRow = System.Math.DivRem(trData.Rows.Count, iTitleRows, IremRows)
                            If IremRows = 0 Then
                                NeedRowsCount = trData.Rows.Count - iTitleRows
                            Else
                                NeedRowsCount = iTitleRows * iDelRow
                            End If
                            .InsertRow(iHeadBottomLvl + 1, NeedRowsCount, sheetIndex)
                        Catch ex As Exception
                            ' Any failure here, including DivRem with iTitleRows of 0, only shows
                            ' the stack trace, and filling continues on the rows that exist.
                            MessageBox.Show(ex.StackTrace)
                        End Try
                    End If
                    ' Clears columns 1 to iCol, rows iHeadBottomLvl to DetailstartRow, before
                    ' writing. Cells the loop skips (null fields, non-positive numbers, columns
                    ' without a key) therefore end up blank.
                    .ClearArea(1, iHeadBottomLvl, iCol, DetailstartRow, sheetIndex, 1)
                    ' Each record goes to sheet row RowCount, which advances by one per record
                    ' whether or not any cell in it was written.
                    For Each theDataRow As DataRow In trData.Rows
                        For i = 1 To .GetCols(sheetIndex) - 1
                            ' When the first column key is "[1]", column 1 gets the running number
                            ' RowCount - iHeadBottomLvl + 1 instead of a field value, so it rises
                            ' by one per record.
                            If (CStr(tbl_info(1) & "") = "[1]" And i = 1) Then
                                .SetCellString(1, RowCount, sheetIndex, CStr(RowCount - iHeadBottomLvl + 1))
                            ElseIf Len(tbl_info(i)) > 2 Then
                                ' tbl_info entries are bracketed column keys, and the first and
                                ' last characters are stripped, so "[code]" becomes "code". Shorter
                                ' entries are skipped. A key that names no column of the result
                                ' row makes the row lookup throw, and the outer handler ends the
                                ' fill.
                                Dim strKey As String = tbl_info(i).Substring(1, tbl_info(i).Length - 2)
                                If theDataRow(strKey) IsNot DBNull.Value Then
                                    ' Positive numbers in a column with more than zero decimals
                                    ' are written as doubles, rounded through Format. With 2
                                    ' decimals the pattern is "#.00", so 1234.5678 becomes
                                    ' "1234.57", which converts back to 1234.57. Zero or negative
                                    ' numbers in such a column are not written. Non-numeric
                                    ' values, and any value in a column with zero decimals, are
                                    ' written as text.
                                    If IsNumeric(theDataRow(strKey)) And Column_Decimals(i) > 0 Then
                                        If theDataRow(strKey) > 0 Then
                                            Dim ff As Decimal
                                            ff = CDec(theDataRow(strKey))
                                            Dim strA As String = New String("0"c, Column_Decimals(i))
                                            ff = Format(ff, "#." & strA)
                                            .SetCellDouble(i, RowCount, sheetIndex, ff)
                                        End If
                                    Else
                                        Dim strTmpA As String = CStr(theDataRow(strKey))
                                        .SetCellString(i, RowCount, sheetIndex, strTmpA)
                                    End If
                                End If
                            End If
                        Next
                        ' A record whose code is Ⅱ gets fixed captions in columns 3 to 6,
                        ' overwriting the values just written there.
                        If theDataRow("code") = ("Ⅱ") Then
                            .SetCellString(3, RowCount, sheetIndex, ("实物数量"))
                            .SetCellString(4, RowCount, sheetIndex, ("单位"))
                            .SetCellString(5, RowCount, sheetIndex, ("补偿（助）标准"))
                            .SetCellString(6, RowCount, sheetIndex, ("合计"))
                            .SetCellAlign(3, RowCount, sheetIndex, 36)
                            .SetCellAlign(4, RowCount, sheetIndex, 36)
                            .SetCellAlign(5, RowCount, sheetIndex, 36)
                            .SetCellAlign(6, RowCount, sheetIndex, 36)
                        End If
                        ' When tpercent is 100, column 4 is overwritten with the unit from the
                        ' first table 1 row sharing this record's treecode. If none matches,
                        ' taking item 0 of the empty Select result throws, and the inner Catch
                        ' shows its message and returns False.
                        If (theDataRow("tpercent") = 100) Then
                            Dim dataRow1 As DataRow
                            dataRow1 = dtData.Select(String.Format("treecode ='{0}'", theDataRow("treecode")))(0)
                            .SetCellString(4, RowCount, sheetIndex, CType(dataRow1("unit"), String))
                            .SetCellAlign(4, RowCount, sheetIndex, 36)
                        End If
                        RowCount = RowCount + 1
                        TmpCount = TmpCount + 1
                    Next
                End With
                Return True
            Catch ex As Exception
                ' The error message is shown and False is returned.
                MessageBox.Show("总概算表生成过程中出现了错误！" & vbCr & "请检查资金流部分是计算完毕。", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on every exit path, including the Return inside the inner Try, so the lock
            ' taken at the start is always released. An exception outside the inner Try is
            ' shown in a message, and the function then returns False.
            _module.UnLockConnection()
        End Try
    End Function

    ''' <summary>
    ''' Tells the base class that this report has a settings dialog, namely SetReportFormat.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Prefills the level dialog from the stored option, or with the print flag off and level 0
    ''' when none is stored. After ShowDialog, whatever values the dialog holds are copied into a
    ''' new frm_Table_Pars. Saves it and returns True when nothing was stored or Equals reports a
    ''' difference; otherwise returns False and leaves the stored option as it was.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim tempObj As Object = Me.LoadOption()
        Dim frmLvl As New frmTableLevelSelect
        Dim newSet As Object
        With frmLvl
            If tempObj Is Nothing Then
                .blnPrintSon = False
                .Level = 0
            Else
                Dim tempData As frm_Table_Pars
                tempData = tempObj
                ' loadSet takes the print flag first, then the level.
                .loadSet(tempData.IsPrintPercentChangne, tempData.Level)
            End If
            .ShowDialog()
            Dim allGysSet As New frm_Table_Pars
            allGysSet.IsPrintPercentChangne = frmLvl.blnPrintSon
            allGysSet.Level = frmLvl.Level
            newSet = allGysSet
        End With
        ' Disposed only after its values were copied into allGysSet, which is what gets saved.
        frmLvl.Dispose()
        If tempObj Is Nothing OrElse Not tempObj.Equals(newSet) Then
            Me.SaveOption(newSet)
            Return True
        Else
            Return False
        End If
    End Function
End Class

''' <summary>
''' Format 1, with a single result table and the same frm_Table_Pars settings and dialog as format
''' 2. It has no code Ⅱ captions and no unit lookup.
''' </summary>
Public Class ReportAllGys01
    Inherits ReportBase
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.2_1、总概算表(格式1)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            ' Same template file as ReportAllGys, unlike format 2.
            Return "概算表_总概算表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Same flow as ReportAllGys02.WriteWorkSheet with one query table. Returns True after all rows
    ''' are written and False when the inner Catch handles a fill error; the lock is released in
    ''' Finally on every path.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            _module.LockConnection()
            Dim dtData As DataTable  '保存生成报表的数据库记录数据集
            Dim theTableParas As frm_Table_Pars
            Dim beginRow As Integer    '开始行

            Dim tempObj As Object
            tempObj = Me.LoadOption()
            If tempObj Is Nothing Then
                SetReportFormat()
                tempObj = Me.LoadOption()
            End If
            theTableParas = tempObj
            Dim theSelectLevel As Integer
            theSelectLevel = theTableParas.Level
            ' A level of 0 (the dialog's default) goes to the query as 100. Any other level is
            ' passed unchanged into placeholder {0}.
            If theSelectLevel = 0 Then theSelectLevel = 100

            '查询数据库记录
            dtData = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, String.Format(Resource.Items("Report_GetTotalGys_01"), theSelectLevel)).Tables(0)

            '显示进度窗口

            Dim frmReportPB As New frmReportPB
            frmReportPB.Show()
            frmReportPB.Close()

            Try
                '下面加入生成报表的代码
                With cell
                    Dim begRow As Integer, bottomLvl As Integer  '表格底部开始行
                    Dim iCol As Integer         '列
                    Dim DetailstartRow As Integer   '细目开始行
                    Dim i As Integer
                    Dim j As Integer
                    Dim iTitleRows As Integer       '标题行数
                    Dim iDelRow As Integer          '多行剩余
                    Dim RowCount As Integer         '行计数
                    Dim TmpCount As Integer         '行计数
                    Dim iHeadBottomLvl As Integer
                    Dim tbl_info() As String
                    Dim Column_Decimals() As Integer
                    .ReDraw()
                    .Refresh()

                    .PrintGetBottomTitle(begRow, bottomLvl)
                    Dim sheetIndex As Short = beginSheetIndex

                    ReportCommon.ReportGetTableProperty(cell, sheetIndex, DetailstartRow, iTitleRows, iCol, iHeadBottomLvl, tbl_info, Column_Decimals, False)
                    ' Same two-pass table read as format 2: RowCount keeps the header depth from
                    ' the False call, and iHeadBottomLvl is recomputed from zero.
                    RowCount = iHeadBottomLvl
                    beginRow = 1
                    iHeadBottomLvl = 0
                    ReportCommon.ReportGetTableProperty(cell, sheetIndex, DetailstartRow, iTitleRows, iCol, iHeadBottomLvl, tbl_info, Column_Decimals, True)
                    '填行头
                    ReportCommon.ReportFillHeadBotton(_module, cell, sheetIndex, Nothing, 1, iHeadBottomLvl, iHeadBottomLvl + iTitleRows, DetailstartRow)

                    Dim NeedRowsCount As Integer    '需要的行
                    Dim strTmp As String = ""

                    For i = 1 To .GetCols(sheetIndex) - 1
                        ' Only the last three header rows, iHeadBottomLvl - 2 to iHeadBottomLvl,
                        ' are scanned. A cell is written back only when it held "RMB", using the
                        ' same 元 / 万元 rule, and no "{ItemName}" replacement is done.
                        For j = iHeadBottomLvl - 2 To iHeadBottomLvl
                            strTmp = .GetCellString(i, j, sheetIndex)
                            If strTmp.IndexOf("RMB") >= 0 Then
                                If Math.Abs(_module.m_PrjProperty.CalcluteUnit - 1) < 0.00001 Then
                                    strTmp = strTmp.Replace("RMB", "元")
                                Else
                                    strTmp = strTmp.Replace("RMB", "万元")
                                End If
                                .SetCellString(i, j, sheetIndex, strTmp)
                            End If
                        Next
                    Next
                    ReportCommon.ReportSetGysOrGs(_module, cell, sheetIndex, iCol, iHeadBottomLvl)
                    ' Same insertion rule as format 2: total detail rows become the smallest
                    ' multiple of iTitleRows that holds every record in dtData.
                    If dtData.Rows.Count > iTitleRows Then
                        Try
                            Dim IremRows As Integer = 0
                            iDelRow = 0
                            NeedRowsCount = 0
                            iDelRow = System.Math.DivRem(dtData.Rows.Count, iTitleRows, IremRows)
                            If IremRows = 0 Then
                                NeedRowsCount = dtData.Rows.Count - iTitleRows
                            Else
                                NeedRowsCount = iTitleRows * iDelRow
                            End If
                            .InsertRow(iHeadBottomLvl + 1, NeedRowsCount, sheetIndex)
                        Catch ex As Exception
                            MessageBox.Show(ex.StackTrace)
                        End Try
                    End If
                    .ClearArea(1, iHeadBottomLvl, iCol, DetailstartRow, sheetIndex, 1)
                    ' Records are written just as in format 2's main loop: a running number when
                    ' column 1's key is "[1]", rounded doubles for positive numbers in decimal
                    ' columns, and text otherwise.
                    For Each theDataRow As DataRow In dtData.Rows
                        For i = 1 To .GetCols(sheetIndex) - 1
                            If (CStr(tbl_info(1) & "") = "[1]" And i = 1) Then
                                .SetCellString(1, RowCount, sheetIndex, CStr(RowCount - iHeadBottomLvl + 1))
                            ElseIf Len(tbl_info(i)) > 2 Then
                                Dim strKey As String = tbl_info(i).Substring(1, tbl_info(i).Length - 2)
                                If theDataRow(strKey) IsNot DBNull.Value Then
                                    If IsNumeric(theDataRow(strKey)) And Column_Decimals(i) > 0 Then
                                        If theDataRow(strKey) > 0 Then
                                            Dim ff As Decimal
                                            ff = CDec(theDataRow(strKey))
                                            Dim strA As String = New String("0"c, Column_Decimals(i))
                                            ff = Format(ff, "#." & strA)
                                            .SetCellDouble(i, RowCount, sheetIndex, ff)
                                        End If
                                    Else
                                        Dim strTmpA As String = CStr(theDataRow(strKey))
                                        .SetCellString(i, RowCount, sheetIndex, strTmpA)
                                    End If
                                End If
                            End If
                        Next
                        RowCount = RowCount + 1
                        TmpCount = TmpCount + 1
                    Next
                End With
                Return True
            Catch ex As Exception
                MessageBox.Show("总概算表生成过程中出现了错误！" & vbCr & "请检查资金流部分是计算完毕。", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try
    End Function


    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Same dialog, defaults and save rule as ReportAllGys02.SetReportFormat, storing a
    ''' frm_Table_Pars through this class's own LoadOption and SaveOption.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

        Dim tempObj As Object = Me.LoadOption()
        Dim frmLvl As New frmTableLevelSelect
        Dim newSet As Object
        With frmLvl
            If tempObj Is Nothing Then
                .blnPrintSon = False
                .Level = 0
            Else
                Dim tempData As frm_Table_Pars
                tempData = tempObj
                .loadSet(tempData.IsPrintPercentChangne, tempData.Level)
            End If
            .ShowDialog()
            Dim allGysSet As New frm_Table_Pars
            allGysSet.IsPrintPercentChangne = frmLvl.blnPrintSon
            allGysSet.Level = frmLvl.Level
            newSet = allGysSet
        End With
        frmLvl.Dispose()
        If tempObj Is Nothing OrElse Not tempObj.Equals(newSet) Then
            Me.SaveOption(newSet)
            Return True
        Else
            Return False
        End If
    End Function

End Class


''' <summary>
''' Variant with five level settings, taken from the frmAllGys dialog and stored as a frm_ALLGYs.
''' All five are formatted into the AllGys_GZ query.
''' </summary>
Public Class ReportAllGys
    Inherits ReportBase
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)

    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.2、总概算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_总概算表.cll"
        End Get
    End Property

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Prefills frmAllGys with F, DL and LS at 2 and JD and JJ at 1 when nothing is stored,
    ''' otherwise from the stored frm_ALLGYs. After the dialog closes, the five values it holds form
    ''' a new frm_ALLGYs. That object is saved, returning True, when nothing was stored or Equals
    ''' finds a change.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

        Dim AllGys As New frmAllGys
        Dim tempObj As Object = Me.LoadOption()
        Dim newSet As Object
        With AllGys
            If tempObj Is Nothing Then
                .LevelF = 2
                .LevelDL = 2
                .LevelLS = 2
                .LevelJD = 1
                .LevelJJ = 1
            Else
                Dim gys As frm_ALLGYs
                gys = tempObj
                ' loadSet takes the levels in the order DL, F, JJ, JD, LS, which differs from the
                ' argument order of the query in WriteWorkSheet.
                .loadSet(gys.oDL, gys.oF, gys.oJJ, gys.oJD, gys.oLS)
            End If
            .ShowDialog()
            Dim allGysSet As New frm_ALLGYs
            allGysSet.oDL = .LevelDL
            allGysSet.oLS = .LevelLS
            allGysSet.oF = .LevelF
            allGysSet.oJJ = .LevelJJ
            allGysSet.oJD = .LevelJD
            newSet = allGysSet
        End With
        AllGys.Dispose()
        If tempObj Is Nothing OrElse Not tempObj.Equals(newSet) Then
            Me.SaveOption(newSet)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same flow as the other two classes, but the query takes the five levels of the stored
    ''' frm_ALLGYs. Returns True after all rows are written and False when the inner Catch handles
    ''' an error.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            _module.LockConnection()
            Dim trData As DataTable  '保存生成报表的数据库记录数据集
            Dim theTableParas As frm_ALLGYs
            Dim beginRow As Integer    '开始行

            Dim tempObj As Object
            tempObj = Me.LoadOption()
            ' As in the other classes, the first use saves a settings object through
            ' SetReportFormat before it is read back.
            If tempObj Is Nothing Then
                SetReportFormat()
                tempObj = Me.LoadOption()
            End If
            theTableParas = tempObj
            Dim f As Integer = theTableParas.oF
            Dim LS As Integer = theTableParas.oLS
            Dim DL As Integer = theTableParas.oDL
            Dim JJ As Integer = theTableParas.oJJ
            Dim JD As Integer = theTableParas.oJD

            '查询数据库记录
            trData = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, String.Format(Resource.Items("AllGys_GZ"), f, JD, JJ, LS, DL)).Tables(0)

            '显示进度窗口

            Dim frmReportPB As New frmReportPB
            frmReportPB.Show()
            frmReportPB.Close()

            Try
                '下面加入生成报表的代码
                With cell
                    Dim begRow As Integer, bottomLvl As Integer  '表格底部开始行
                    Dim iCol As Integer         '列
                    Dim DetailstartRow As Integer   '细目开始行
                    Dim i As Integer
                    Dim j As Integer
                    Dim iTitleRows As Integer       '标题行数
                    Dim iDelRow As Integer          '多行剩余
                    Dim RowCount As Integer         '行计数
                    Dim TmpCount As Integer         '行计数
                    Dim iHeadBottomLvl As Integer
                    Dim tbl_info() As String
                    Dim Column_Decimals() As Integer
                    .ReDraw()
                    .Refresh()

                    .PrintGetBottomTitle(begRow, bottomLvl)

                    Dim sheetIndex As Short = beginSheetIndex

                    '表格属性
                    '                         表格其实行数（根据标题填充模版），表头数据仍然数量，属性列号数组,toop_title_desc
                    ReportCommon.ReportGetTableProperty(cell, sheetIndex, DetailstartRow, iTitleRows, iCol, iHeadBottomLvl, tbl_info, Column_Decimals, False)
                    ' RowCount keeps the header depth from the False call; iHeadBottomLvl is
                    ' zeroed and recomputed by the True call that also fills tbl_info and
                    ' Column_Decimals.
                    RowCount = iHeadBottomLvl
                    beginRow = 1
                    iHeadBottomLvl = 0
                    ReportCommon.ReportGetTableProperty(cell, sheetIndex, DetailstartRow, iTitleRows, iCol, iHeadBottomLvl, tbl_info, Column_Decimals, True)
                    '填行头
                    ReportCommon.ReportFillHeadBotton(_module, cell, sheetIndex, Nothing, 1, iHeadBottomLvl, iHeadBottomLvl + iTitleRows, DetailstartRow)
                    Dim NeedRowsCount As Integer    '需要的行
                    Dim strTmp As String = ""

                    For i = 1 To .GetCols(sheetIndex) - 1
                        ' Like format 1, only the last three header rows are scanned, and only
                        ' cells holding "RMB" are rewritten.
                        For j = iHeadBottomLvl - 2 To iHeadBottomLvl
                            strTmp = .GetCellString(i, j, sheetIndex)
                            If strTmp.IndexOf("RMB") >= 0 Then
                                If Math.Abs(_module.m_PrjProperty.CalcluteUnit - 1) < 0.00001 Then
                                    strTmp = strTmp.Replace("RMB", "元")
                                Else
                                    strTmp = strTmp.Replace("RMB", "万元")
                                End If
                                .SetCellString(i, j, sheetIndex, strTmp)
                            End If
                        Next
                    Next
                    '设置公司或工程名称
                    ReportCommon.ReportSetGysOrGs(_module, cell, sheetIndex, iCol, iHeadBottomLvl)
                    '将明细表数据写入表格
                    If trData.Rows.Count > iTitleRows Then
                        Try
                            Dim IremRows As Integer = 0
                            iDelRow = 0
                            NeedRowsCount = 0
                            iDelRow = System.Math.DivRem(trData.Rows.Count, iTitleRows, IremRows)
                            If IremRows = 0 Then
                                NeedRowsCount = trData.Rows.Count - iTitleRows
                            Else
                                NeedRowsCount = iTitleRows * iDelRow
                            End If
                            .InsertRow(iHeadBottomLvl + 1, NeedRowsCount, sheetIndex)
                        Catch ex As Exception
                            MessageBox.Show(ex.StackTrace)
                        End Try
                    End If
                    ' Clearing first leaves skipped cells blank: null fields, non-positive numbers
                    ' in decimal columns, and columns without a key.
                    .ClearArea(1, iHeadBottomLvl, iCol, DetailstartRow, sheetIndex, 1)
                    ' One sheet row per record from RowCount on, filled by the same column-key
                    ' rules as the other two classes.
                    For Each theDataRow As DataRow In trData.Rows
                        For i = 1 To .GetCols(sheetIndex) - 1
                            If (CStr(tbl_info(1) & "") = "[1]" And i = 1) Then
                                .SetCellString(1, RowCount, sheetIndex, CStr(RowCount - iHeadBottomLvl + 1))
                            ElseIf Len(tbl_info(i)) > 2 Then
                                Dim strKey As String = tbl_info(i).Substring(1, tbl_info(i).Length - 2)
                                If theDataRow(strKey) IsNot DBNull.Value Then
                                    If IsNumeric(theDataRow(strKey)) And Column_Decimals(i) > 0 Then
                                        If theDataRow(strKey) > 0 Then
                                            Dim ff As Decimal
                                            ff = CDec(theDataRow(strKey))
                                            Dim strA As String = New String("0"c, Column_Decimals(i))
                                            ff = Format(ff, "#." & strA)
                                            .SetCellDouble(i, RowCount, sheetIndex, ff)
                                        End If
                                    Else
                                        Dim strTmpA As String = CStr(theDataRow(strKey))
                                        .SetCellString(i, RowCount, sheetIndex, strTmpA)
                                    End If
                                End If
                            End If
                        Next
                        RowCount = RowCount + 1
                        TmpCount = TmpCount + 1
                    Next
                End With
                Return True
            Catch ex As Exception
                MessageBox.Show("总概算表生成过程中出现了错误！" & vbCr & "请检查资金流部分是计算完毕。", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try
    End Function

End Class

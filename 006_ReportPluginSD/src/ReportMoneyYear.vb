' Builds the yearly investment sheet from ProjTableYear. The YearSum count in ProjTableYearSetup
' sets how many YP columns are queried and inserted into the template. Three saved depth levels
' limit how deep each sortid group of rows goes. SetReportFormat asks for those levels through
' frmMoneyYear and saves them. WriteWorkSheet calls it first when nothing has been saved yet.
' WriteWorkSheet then holds the module connection lock, reads the template layout through
' ReportCommon, widens the header for the years and writes one sheet row per query row.
Imports VbLibrary.DataLayer
Imports option_report
Imports ZalbeRex
Public Class ReportMoneyYear
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase
    Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

#Region "属性"

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "1.11、分年度投资表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "1、概算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算表_分年度投资表.cll"
        End Get
    End Property

#End Region

#Region "格式设置"

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Seeds the dialog from the saved option, or from defaults of 2 for every level when none
    ''' exists. It then packs the three chosen levels into a new frm_MoneyYear as o1, o2 and o3. The
    ''' result is True when the option was saved and False when it was left alone.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim optionObject As Object
        Dim packBusinessOption As Object
        optionObject = Me.LoadOption()
        Dim frmReportSet As New frmMoneyYear
        With frmReportSet
            If optionObject Is Nothing Then
                .PeopleLevel = 2
                .foundationLevel = 2
                .DependLevel = 2
            Else
                ' The saved o1, o2 and o3 fill both the numeric up-downs and the level properties,
                ' so the dialog opens on the stored depths.
                With CType(optionObject, frm_MoneyYear)
                    frmReportSet.nupFoundation.Value = .o1
                    frmReportSet.nupPeople.Value = .o2
                    frmReportSet.nupdepend.Value = .o3
                    frmReportSet.foundationLevel = .o1
                    frmReportSet.PeopleLevel = .o2
                    frmReportSet.DependLevel = .o3
                End With
            End If

            ' The levels are read back after ShowDialog returns, however the dialog was closed.
            .ShowDialog()

            Dim packObject As New frm_MoneyYear
            packObject.o1 = .foundationLevel
            packObject.o2 = .PeopleLevel
            packObject.o3 = .DependLevel
            packBusinessOption = packObject
        End With
        frmReportSet.Dispose()

        '报表格式需要设置

        If (Not optionObject Is Nothing) AndAlso optionObject.Equals(packBusinessOption) Then
            ' Reached only when an option was loaded and Equals the newly packed one. Nothing is
            ' saved, and False reports that the format did not change.
            Return False
        Else
            ' A first run, with no stored option, always lands here, so the chosen levels are
            ' saved and True is returned.
            Me.SaveOption(packBusinessOption)
            Return True
        End If
    End Function

#End Region

#Region "填充报表数据"

    ''' <summary>
    ''' Builds the sheet in this order: options, year count, data query, header widening, layout
    ''' re-read, row insertion, cell fill. If an error is caught while filling the sheet, the result
    ''' is False. If an error is caught during the options or the query, the result keeps its
    ''' default of False and only the message is shown.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Try
            _module.LockConnection()

            Dim dtYearNum As DataTable '年度个数
            Dim dt As DataTable
            Dim packBusinessOption As Object
            Dim packOption As frm_MoneyYear
            packBusinessOption = Me.LoadOption()
            ' No saved option yet: SetReportFormat opens the dialog and saves the choice, and the
            ' option is then loaded again.
            If packBusinessOption Is Nothing Then
                Call Me.SetReportFormat()
                packBusinessOption = Me.LoadOption()
            End If
            ' No type check is made here. A loaded object that is not a frm_MoneyYear throws into
            ' the outer Catch.
            packOption = packBusinessOption
            Dim foundationLevel As Integer
            Dim PeopleLevel As Integer
            Dim DependLevel As Integer

            foundationLevel = packOption.o1
            PeopleLevel = packOption.o2
            DependLevel = packOption.o3

            Dim strSql As String
            Dim Temp As Integer

            strSql = "SELECT YearSum FROM ProjTableYearSetup"
            dtYearNum = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)

            ' A missing ProjTableYearSetup row or an unreadable YearSum falls back to a single
            ' year.
            Temp = 1
            Try
                Temp = dtYearNum.Rows(0)("YearSum")
            Catch ex As Exception
                Temp = 1
            End Try

            Dim i As Integer
            Dim strTemp As String
            strTemp = ""
            ' Builds the bracketed year column list. For example, Temp = 3 gives
            ' "[YP1],[YP2],[YP3]", and arrTemp then holds the three bracketed names.
            For i = 1 To Temp
                strTemp = strTemp & "[YP" & i.ToString & "],"
            Next
            ' Drops the trailing comma. A YearSum of zero or less leaves strTemp empty, so Remove
            ' throws and the outer Catch shows the message.
            strTemp = strTemp.Remove(strTemp.Length - 1, 1)
            Dim arrTemp() As String
            arrTemp = strTemp.Split(",")

            '取出记录集

            strSql = "Select code,name,Totalmoney, " & strTemp & ", sortid ,treecode from dbo.ProjTableYear " & _
                    " where IsMoneyyear = 1  and  sortid<8 and len(treecode)/4<={0} " & _
                    " union Select code,name,Totalmoney, " & strTemp & " , sortid ,treecode from dbo.ProjTableYear " & _
                    " where IsMoneyyear = 1  and  sortid=8 and len(treecode)/4<={1} " & _
                    " union Select code,name,Totalmoney, " & strTemp & " , sortid ,treecode from dbo.ProjTableYear " & _
                    " where IsMoneyyear = 1  and  sortid=9 and len(treecode)/4<={2} " & _
                    " union Select code,name,Totalmoney, " & strTemp & " , sortid ,treecode from dbo.ProjTableYear " & _
                    " where IsMoneyyear = 1  and  sortid=90  " & _
                    " order by  sortid,Treecode"
            ' {0}, {1} and {2} become the three levels, and len(treecode)/4 is the tree depth. For
            ' example, treecode "00010002" has depth 2 and is kept when the level is 2 or more.
            ' Rows with sortid below 8 use foundationLevel, rows with sortid 8 use PeopleLevel and
            ' rows with sortid 9 use DependLevel. Rows with sortid 90 are never limited by depth.
            ' UNION also drops duplicate rows.
            strSql = String.Format(strSql, foundationLevel, PeopleLevel, DependLevel)
            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)


            Dim pb As frmReportPB = New frmReportPB
            pb.Show()

            Dim pbSeek As Integer

            pb.Close()

            Try

                With cell
                    Dim strText As String
                    Dim rowCount As Integer
                    Dim row As Integer 'Excel行索引
                    Dim iSheet As Short
                    Dim iLevel As Integer
                    Dim iColum As Integer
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

                    ReportCommon.ReportGetTableProperty(cell, iSheet, colCount, rowCount, xHeaderStart, row, strFiled, intNumDigital, False)

                    RowPoint = row

                    colsParameter = 1


                    '写每年的标题
                    If Temp > 1 Then
                        ' Adds Temp - 1 columns at column 5. Year i then takes column i + 3. For
                        ' Temp = 3, columns 4 to 6 get "1" to "3" in the row above, and "[YP1]" to
                        ' "[YP3]" in the row that the data loop reads back as field tags.
                        .InsertCol(5, Temp - 1, 0)
                        For i = 1 To Temp
                            .SetCellString(i + 3, row - 1, CShort(iSheet), i.ToString)
                            .SetCellString(i + 3, row, CShort(iSheet), arrTemp(i - 1))
                        Next
                        ' Spreads the three header rows above the year captions across the widened
                        ' width, to the last column but one.
                        .MergeCells(4, row - 2, .GetCols(iSheet) - 1, row - 2)
                        .MergeCells(1, row - 3, .GetCols(iSheet) - 1, row - 3)
                        .MergeCells(1, row - 4, .GetCols(iSheet) - 1, row - 4)
                    End If

                    ' The layout is read again only after the year columns exist, so colCount,
                    ' rowCount and the tag arrays reflect the widened sheet.
                    row = 0  '第二个参数为0条忽略head、bottom
                    ReportCommon.ReportGetTableProperty(cell, iSheet, colCount, rowCount, xHeaderStart, row, strFiled, intNumDigital, True)

                    ReportCommon.ReportFillHeadBotton(_module, cell, iSheet, Nothing, 1, row, row + rowCount, colCount)

                    Dim CurrPrjId As String
                    Dim WhereStr As String
                    Dim ValidCols As Integer
                    ' Adds rows when the data outnumbers the template rows. With rowCount = 10, 25
                    ' rows give a quotient of 2 and a remainder of 5, so 20 rows are inserted. 30
                    ' rows divide evenly, so 30 - 10 = 20 rows are inserted. An error here is only
                    ' shown, and the fill carries on.
                    If dt.Rows.Count > rowCount Then
                        Try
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

                        Catch ex As Exception
                            MessageBox.Show(ex.StackTrace)
                        End Try
                    End If
                    .ClearArea(1, row, xHeaderStart, colCount, CShort(iSheet), 1)
                    ' RowPoint starts at the data row found by the first layout read and moves
                    ' down one row per record. The last column is not written.
                    For Each drTmp As DataRow In dt.Rows
                        For iColum = 1 To .GetCols(CShort(iSheet)) - 1
                            ''写左侧列头
                            If String.Concat(strFiled(1), "").Equals("[1]") And iColum = 1 Then
                                ' When column 1 is tagged "[1]", it gets a running number,
                                ' RowPoint - row + 1, in place of a field.
                                .SetCellString(1, RowPoint, CShort(iSheet), CStr(RowPoint - row + 1))
                            ElseIf (strFiled(iColum) & "").Length > 2 Then
                                ' Strips the brackets from the tag to get the result column name,
                                ' so "[Totalmoney]" reads Totalmoney. Tags of two characters or
                                ' fewer are skipped, and DBNull values leave the cell blank.
                                strTmp = strFiled(iColum).Substring(1, strFiled(iColum).Length - 2)
                                If Not drTmp.Item(strTmp) Is System.DBNull.Value Then
                                    ' Numeric values in columns with a digit count above zero are
                                    ' written only when positive, so zero and negative amounts
                                    ' stay blank.
                                    If IsNumeric(drTmp.Item(strTmp)) And intNumDigital(iColum) > 0 Then
                                        If drTmp.Item(strTmp) > 0 Then
                                            lngCost = drTmp.Item(strTmp)
                                            strFormat = StrDup(intNumDigital(iColum), "0")
                                            ' The digit count sets the pattern. For example, 2
                                            ' digits give "#.00", which rounds 1234.567 to 1234.57
                                            ' before the number is written as a Double.
                                            lngCost = Format(lngCost, "#." & strFormat)
                                            .SetCellDouble(iColum, RowPoint, CShort(iSheet), CDbl(lngCost))
                                        End If
                                    Else
                                        strText = CStr(drTmp.Item(strTmp))
                                        ' In the code column, a text that compares between "a" and
                                        ' "z" as a string, such as "b" or "abc", is blanked. A
                                        ' text such as "1.1" sorts below "a" and is kept.
                                        If strTmp.ToLower.Equals("code") And strText >= "a" And strText <= "z" Then strText = ""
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
                ' A failure while filling the cells returns False after this message.
                MessageBox.Show("分年度投资表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                WriteWorkSheet = False
            End Try

        Catch ex As Exception
            ' A failure before the fill leaves the result at its default of False.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on every path, so the lock taken at the start is always released.
            _module.UnLockConnection()
        End Try

    End Function

#End Region

End Class

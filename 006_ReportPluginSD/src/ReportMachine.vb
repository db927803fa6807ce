''' <summary>
''' Fills a spreadsheet template with one row per machine used and one column per cost detail,
''' showing each machine's price, limit price and detail totals. WriteWorkSheet first reads two
''' stored settings: a Boolean from LoadOption and a scope string from GeteOptionAddPar. When either
''' is missing, it calls SetReportFormat or asks the user. The Boolean picks the SumManualMaterial
''' stored procedures, and the scope picks the limit-price variants. All database work runs while
''' the module's connection is locked, and the outer Finally releases that lock.
''' </summary>
Public Class ReportMachine
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "2.5、施工机械台(组)班(时)费计算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "2、概算附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_施工机械台(组)班(时)费计算表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Try
            ' The lock covers every query below and is released by the Finally block, even after a
            ' caught error.
            _module.LockConnection()

            Dim Sumit As Boolean = True
            Dim Sumitoption As Object
            Sumitoption = LoadOption()
            ' No option is stored yet, so SetReportFormat asks the user and saves one, and then
            ' the option is read again.
            If Sumitoption Is Nothing Then
                SetReportFormat()
                Sumitoption = LoadOption()
            End If
            Sumit = DirectCast(Sumitoption, Boolean)
            Dim showdetailScope As Boolean = True
            Dim scope As String
            scope = GeteOptionAddPar()
            ' Scope "1" means limit-price output. Any value other than "0" or "1", such as an
            ' unsaved setting, triggers a prompt whose answer is saved, so later runs skip the
            ' question.
            If scope = "0" Then
                showdetailScope = False
            ElseIf scope = "1" Then
                showdetailScope = True
            Else
                Dim dlgresult As DialogResult = MessageBox.Show("按照限价输出报表？", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                If dlgresult = DialogResult.No Then
                    scope = "0"
                    showdetailScope = False
                Else
                    scope = "1"
                    showdetailScope = True
                End If
                SaveOptionAddPar(scope)
            End If

            Dim JDItem As New frmReportPB
            Dim strSQL As String

            strSQL = "exec PR_Report_PriceMachineSelectAllMachineUsed"
            ' One row per machine used, and each becomes one report row.
            Dim dtNodeMachine As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSQL).Tables(0)

            ' Passes 1 or 0 to the procedure, matching the summing mode read above.
            If Sumit Then
                strSQL = "exec PR_Report_PriceMachineSelectDistinctDetail 1"
            Else
                strSQL = "exec PR_Report_PriceMachineSelectDistinctDetail 0"
            End If

            Dim tbDetail As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSQL).Tables(0)
            JDItem.Show()

            Dim maxRecordRow As Integer
            Dim TotalCol As Integer
            Dim PageRowCount As Integer
            Dim PageRecordRow As Integer
            Dim pageIndex As Integer
            Dim HeadTexts() As String
            Dim MergeCols() As Integer

            Dim Beginsno As Integer
            Dim j As Integer
            Dim k As Short
            Dim l As Short
            Dim writeOk As Boolean

            Try
                With cell
                    Dim BeginIndex As Short = beginSheetIndex
                    Dim BeginRow As Integer = 1
                    .PrintGetBottomTitle(k, l)
                    Dim BeginCol As Integer = 9
                    ' Detail columns start at BeginCol - 1 = 8. Inserting Count - 2 columns at 9
                    ' gives Count columns when two already sit there, e.g. 5 details insert 3,
                    ' filling columns 8 to 12.
                    .InsertCol(BeginCol, tbDetail.Rows.Count - 2, 0)
                    ReportCommon.ReportGetTableProperty(cell, BeginIndex, PageRowCount, maxRecordRow, TotalCol, PageRecordRow, HeadTexts, MergeCols, True)
                    ' pageIndex is still 0 here, so the header and footer are filled for the first
                    ' page's rows: 1, PageRecordRow, PageRecordRow + maxRecordRow and
                    ' PageRowCount.
                    ReportCommon.ReportFillHeadBotton(_module, cell, BeginIndex, Nothing, pageIndex * PageRowCount + 1, pageIndex * PageRowCount + PageRecordRow, pageIndex * PageRowCount + PageRecordRow + maxRecordRow, (pageIndex + 1) * PageRowCount)

                    For j = 0 To tbDetail.Rows.Count - 1
                        ' Detail names go into the header row just above the first record row, one
                        ' per inserted column.
                        .SetCellString(j + BeginCol - 1, PageRecordRow - 1, 0, tbDetail.Rows(j).Item("name"))
                    Next
                    ' Clears the whole record area before any machine data is written.
                    .ClearArea(1, PageRecordRow, TotalCol, PageRecordRow + maxRecordRow, 0, 1)

                    If dtNodeMachine.Rows.Count > maxRecordRow Then
                        Dim intleft As Integer = 0
                        Dim intpages As Integer = 0
                        Dim inttotalrecord As Integer = 0
                        ' Inserts enough rows for every machine. With 20 rows per page, 45
                        ' machines give 2 pages with remainder 5, so 40 rows are inserted for 60
                        ' in total. 40 machines give remainder 0, so 20 rows are inserted for
                        ' exactly 40.
                        intpages = Math.DivRem(dtNodeMachine.Rows.Count, maxRecordRow, intleft)
                        If intleft = 0 Then
                            inttotalrecord = dtNodeMachine.Rows.Count - maxRecordRow
                        Else
                            inttotalrecord = maxRecordRow * intpages
                        End If
                        .InsertRow(PageRecordRow + 1, inttotalrecord, BeginIndex)
                    End If
                    ' The progress range is one step per machine.
                    JDItem.setPB(dtNodeMachine.Rows.Count, 0)
                    Dim sno As Integer = PageRecordRow
                    ' Beginsno counts numbered rows, and subtracting PageRecordRow gives the
                    ' displayed sequence 1, 2, 3.
                    Beginsno = PageRecordRow '记录开始行
                    Dim detailCode As String
                    Dim bfourCol As Boolean = False

                    For Each drmachine As DataRow In dtNodeMachine.Rows
                        ' PBAdd advances the progress form. A True result ends the loop and leaves
                        ' the remaining machines unwritten.
                        If JDItem.PBAdd(1) Then
                            Exit For
                        End If

                        Dim gljcode As String = drmachine.Item("gljcode")
                        If Sumit Then
                            ' Single quotes in the code are doubled so the value stays inside the
                            ' SQL string literal.
                            strSQL = "exec PR_Report_PriceMachineDetail_SelectAllSumManualMaterial " & "'" & Replace(gljcode, "'", "''") & "'"
                            If showdetailScope = True Then
                                strSQL = "exec PR_Report_PriceMachineDetail_SelectAllSumManualMaterial_Limit " & "'" & Replace(gljcode, "'", "''") & "'"
                            End If
                        Else
                            strSQL = "exec PR_Report_PriceMachineDetail_SelectAll " & "'" & Replace(gljcode, "'", "''") & "'"
                            If showdetailScope = True Then
                                strSQL = "exec PR_Report_PriceMachineDetail_SelectAll_LimitPrice " & "'" & Replace(gljcode, "'", "''") & "'"
                            End If
                        End If

                        Dim tbsheet As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSQL).Tables(0)
                        ' Only rows with orderSecond 1 or 3 get a sequence number, and other rows
                        ' leave column 1 blank. For example, orders 1, 2, 3 show 1, blank, 2.
                        If CBool(drmachine.Item("orderSecond") = 1 Or drmachine.Item("orderSecond") = 3) Then
                            Beginsno += 1
                            bfourCol = False
                        Else
                            bfourCol = True
                        End If

                        If bfourCol Then
                            .SetCellString(1, sno, 0, "")
                        Else
                            .SetCellDouble(1, sno, 0, Beginsno - PageRecordRow)
                        End If

                        .SetCellString(2, sno, 0, gljcode)
                        .SetCellString(3, sno, 0, drmachine.Item("belt"))
                        .SetCellString(4, sno, 0, drmachine.Item("name"))
                        .SetCellString(5, sno, 0, drmachine.Item("unit"))
                        ' Formatting to two decimals and converting back rounds the value, e.g.
                        ' 12.346 becomes "12.35" and then 12.35.
                        .SetCellDouble(6, sno, 0, CDbl(Format(drmachine.Item("price"), ".00")))
                        .SetCellDouble(7, sno, 0, CDbl(Format(drmachine.Item("Limitprice"), ".00")))
                        For j = 0 To tbDetail.Rows.Count - 1
                            detailCode = tbDetail.Rows(j).Item("code")
                            ' Each detail column is matched by code. A cell is written only when
                            ' exactly one row matches and its total is positive, so missing,
                            ' duplicated or zero totals stay blank.
                            tbsheet.DefaultView.RowFilter = "detailCode = " & "'" & Replace(detailCode, "'", "''") & "'"
                            If tbsheet.DefaultView.Count = 1 Then
                                Dim Total As Double = tbsheet.DefaultView(0).Item("total")
                                If Total > 0 Then
                                    .SetCellDouble(j + BeginCol - 1, sno, 0, CDbl(Format(Total, "0.00")))
                                End If
                            End If
                        Next
                        sno += 1
                    Next

                End With
                writeOk = True
            Catch ex As Exception
                JDItem.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                writeOk = False
            End Try

            JDItem.Close()
            JDItem = Nothing
            Return writeOk

        Catch ex As Exception
            ' Errors raised before writing starts, such as a failed query, land here. The function
            ' then ends without Return and yields False, the Boolean default.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try
    End Function

    ''' <summary>
    ''' Always True, so this report exposes the options asked in SetReportFormat.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Asks both report questions. The scope answer is always saved, while the summing answer is
    ''' saved only when none is stored or it differs. Returns True only after that save; otherwise
    ''' it ends without Return and yields False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

        Dim strShowScope As String = "0"
        Dim dlgresult As DialogResult = MessageBox.Show("按照限价输出报表?", "报表选项", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        If dlgresult = DialogResult.Yes Then
            strShowScope = "1"
        End If
        SaveOptionAddPar(strShowScope)

        Dim Sumitoption As Object
        Sumitoption = LoadOption()
        Dim result1 As DialogResult = MessageBox.Show("是否汇总人工费和材料费？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        Dim Sumitmessage As Boolean = False
        If result1 = DialogResult.Yes Then

            Sumitmessage = True
        End If
        ' Equals compares the boxed stored value with the new answer, so an unchanged choice is
        ' not rewritten.
        If Sumitoption Is Nothing OrElse Not Sumitoption.Equals(Sumitmessage) Then
            SaveOption(Sumitmessage)
            Return True
        End If
    End Function
End Class

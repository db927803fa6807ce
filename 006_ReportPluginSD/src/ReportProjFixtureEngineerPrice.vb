' Builds a unit price summary report in a Cell worksheet, with one row per price and one column
' per cost item chosen in the saved report options. WriteWorkSheet reads the comma-separated
' option string and takes two display flags and the column names from it. It widens the template
' and writes a two-row header. It then fills each row from a per-price stored procedure and from
' PriceAbalyseReport's breakdown table. getDeCodeNum builds the code column from linked ration
' codes. SetReportFormat edits the option string and is shown first when none is saved yet.
Option Strict Off
Option Explicit On

Imports VbLibrary
Imports ZalbeRex.Dialog.EngineePrice

Public Class ReportProjFixtureEngineerPrice
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.new(theModule)
    End Sub
    ''' <summary>
    ''' These fixed strings give the report's display name, its group in the report list and the
    ''' .cll template file it is drawn on.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "2.2、安装工程单价汇总表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "2、概算附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附表_安装工程单价汇总表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns True when the sheet is filled, when the user cancels part-way, and when the
    ''' unselected-fee check stops it. Returns False when no option string can be loaded or an
    ''' exception is caught. Only beginSheetIndex is used as the target sheet.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Dim strSql As String
        strSql = " SELECT  *  from  ProjPrice   where  FeeSortID=-1 and pricesort=2"
        ' If any price still has FeeSortID -1, the user is told to choose a fee first and nothing
        ' is written, though True is still returned.
        If DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0).Rows.Count > 0 Then
            MessageBox.Show("安装工程单价中有单价未选择取费,请选择之后重新生成！")
            Return True
        End If
        Dim dt As DataTable
        Dim dtHojia As DataTable
        Dim oOption As Object = LoadOption()
        If oOption Is Nothing Then
            SetReportFormat()
        End If
        ' Options are loaded again after the dialog, so a user who closes it without saving gets
        ' False here rather than an empty report.
        oOption = LoadOption()
        If oOption Is Nothing Then Return False

        Dim strTemp As String = DirectCast(oOption, String)
        Dim isShowInHuizong As Boolean = True
        Dim IsShowUsed As Boolean = True
        Dim arrOption() As String
        arrOption = strTemp.Split(","c)
        ' The markers "_False" and "_UsedFalse" switch the two flags off; if a marker is missing,
        ' its flag stays True.
        If Array.IndexOf(arrOption, "_False") >= 0 Then
            isShowInHuizong = False
        Else
            isShowInHuizong = True
        End If
        If Array.IndexOf(arrOption, "_UsedFalse") >= 0 Then
            IsShowUsed = False
        Else
            IsShowUsed = True
        End If
        Dim templateOption As String
        ' Once the flag markers are removed, the rest are column names; index 0 is never used as a
        ' column, because both column loops start at 1.
        templateOption = strTemp.Replace(",_False", "").Replace(",_True", "").Replace(",_UsedTrue", "").Replace(",_UsedFalse", "")
        Dim arrName() As String = templateOption.Split(","c)
        Dim valueCount = arrName.Length + 4 - 1 '4列表头
        Dim frmProgress As New frmReportPB
        Dim strSqlSubProj As String
        ' Both flags True lists the project-table rows joined to their prices, with a unit number
        ' taken from the unit. Only the first flag False lists each distinct used price once by
        ' smallorder. The second flag False lists every price of this sort. The last two queries
        ' fix unitnum at 1.
        If IsShowUsed Then
            strSqlSubProj = " SELECT A.* , B.FeeSortID ,[DBO].FUN_GetUnitPreNum(B.unit) unitnum   FROM ProjTable A , ProjPrice B  where a.PriceID=B.priceID  and b.pricesort=2 order by A.sortId,A.Treecode "
            If isShowInHuizong = False Then
                strSqlSubProj = " select   priceid,pricecode ,name,price,unit,FeeSortID,1 as  unitnum from ProjPrice where pricesort=2 and priceid in(select priceid from ProjTable where priceid<>-1 ) order by smallorder "
            End If
        Else
            strSqlSubProj = " select priceid,pricecode  ,name,price,unit,FeeSortID,1 as  unitnum from ProjPrice where pricesort=2 order by smallorder "
        End If

        dt = DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSqlSubProj).Tables(0)
        frmProgress.Show()

        Try

            ' ============================ 前期准备 =============================== '
            Dim m_Cell As AxCELL50Lib.AxCell = cell
            Dim BeginCol, BeginRow As Short
            m_Cell.PrintGetBottomTitle(BeginCol, BeginRow)
            Dim nFullPageRowCount As Integer
            Dim nFullPageColCount As Integer
            Dim nFullPageRowFixed As Integer
            Dim nFullPageColFixed As Integer
            Dim arrFullHead() As String
            Dim arrFullTail() As Integer
            Dim sheetIndex As Short
            Dim nBeginRow, nFixRow As Integer
            Dim strType As String
            ' ============================ 获取现有模板的表头表尾信息，准备复制大量的行 =============================== '
            sheetIndex = beginSheetIndex
            Dim nPageCount As Integer = 1
            Dim nPage As Integer
            ' Reads the template's page size, fixed header rows and head/tail markers; the marker
            ' row decides the code column format below.
            ReportGetTableProperty(cell, sheetIndex, nFullPageColCount, nFullPageRowCount, nFullPageColFixed, nFullPageRowFixed, arrFullHead, arrFullTail, True)
            strType = ""   ' 加载编码 or 序列号 or 都加载
            ' Only a marker at index 1 or later counts. If both markers are present,
            ' "[DECODEANDNUM]" wins because it is checked last.
            If Array.IndexOf(arrFullHead, "[DECODE]") > 0 Then
                strType = "[DECODE]"
            End If
            If Array.IndexOf(arrFullHead, "[DECODEANDNUM]") > 0 Then
                strType = "[DECODEANDNUM]"
            End If
            Dim beginColumns As Integer = 4
            ' nPage is never assigned, so it is 0 and the head and footer of the first page are
            ' filled.
            ReportFillHeadBotton(_module, cell, sheetIndex, Nothing, nPage * nFullPageColCount + 1, nPage * nFullPageColCount + nFullPageRowFixed, nPage * nFullPageColCount + nFullPageRowFixed + nFullPageRowCount, (nPage + 1) * nFullPageColCount)

            ' The template carries one value column. For 5 option names, 3 columns are inserted
            ' and SetCols(9) makes columns 5 to 8 hold the values after the 4 fixed columns.
            m_Cell.InsertCol(beginColumns + 2, arrName.Length - 1 - 1, 0)

            m_Cell.SetCols(arrName.Length + beginColumns, sheetIndex)
            Dim nCount As Integer
            For nCount = 1 To arrName.Length - 1
                m_Cell.SetCellString(nCount + beginColumns, nFullPageRowFixed - 2, 0, arrName(nCount))
                ' "一类费" turns the previous column into a grouped header. Its top cell becomes
                ' "机械使用费" and spans three columns, and the bottom row labels the total and the two
                ' categories under it. "二类费" is expected to follow, since it fills only the lower
                ' header cell.
                If arrName(nCount) = "一类费" Then
                    m_Cell.UnmergeCells(nCount + beginColumns - 1, nFullPageRowFixed - 2, nCount + beginColumns - 1, nFullPageRowFixed - 1)
                    m_Cell.SetCellString(nCount + beginColumns - 1, nFullPageRowFixed - 2, 0, "机械使用费")
                    m_Cell.SetCellString(nCount + beginColumns - 1, nFullPageRowFixed - 1, 0, "合计")
                    m_Cell.SetCellString(nCount + beginColumns, nFullPageRowFixed - 1, 0, "一类费")
                    m_Cell.MergeCells(nCount + beginColumns - 1, nFullPageRowFixed - 2, nCount + beginColumns + 1, nFullPageRowFixed - 2)
                ElseIf arrName(nCount) = "二类费" Then
                    m_Cell.SetCellString(nCount + beginColumns, nFullPageRowFixed - 1, 0, "二类费")
                Else
                    ' Any other name gets its top and bottom header cells merged into one.
                    m_Cell.MergeCells(nCount + beginColumns, nFullPageRowFixed - 2, nCount + beginColumns, nFullPageRowFixed - 1)
                End If

            Next
            m_Cell.MergeCells(1, 2, m_Cell.GetCols(0) - 1, 2)

            ' Clears the template's sample data area so that only written rows show values.
            m_Cell.ClearArea(1, nFullPageRowFixed, m_Cell.GetCols(0), nFullPageRowFixed + nFullPageRowCount, 0, 1)

            '预先插入行
            If dt.Rows.Count > nFullPageRowCount Then
                Dim nRemainder, nPageInclude As Integer
                Dim nIns As Integer = 0
                ' Pads the data area to a whole number of pages. With 25 rows and 10 per page,
                ' DivRem gives 2 remainder 5 and 20 rows are inserted, for 30. With 30 rows the
                ' remainder is 0 and 20 are inserted.
                nPageInclude = Math.DivRem(dt.Rows.Count, nFullPageRowCount, nRemainder)
                If nRemainder = 0 Then
                    nIns = dt.Rows.Count - nFullPageRowCount
                Else
                    nIns = nFullPageRowCount * nPageInclude
                End If
                m_Cell.InsertRow(nFullPageRowFixed + 1, nIns, sheetIndex)

            End If

            frmProgress.setPB(dt.Rows.Count, 0)
            nBeginRow = nFullPageRowFixed
            nFixRow = 1
            For Each row As DataRow In dt.Rows
                ' PBAdd returning True means the user cancelled; the loop stops and the partial
                ' sheet is still reported as success.
                If frmProgress.PBAdd(1) = True Then
                    Exit For
                End If
                Dim priceid As Integer
                Dim feesortId As Integer
                Dim unitNum As Single
                priceid = CInt(row("priceid"))
                ' Appending "" before Val turns DBNull into 0 instead of throwing.
                feesortId = Val(row("FeesortId") & "")
                unitNum = Val(row("unitNum") & "")
                Dim yilei As Single
                Dim strMechnicalNumName As String
                Dim strMechnicalUsed As String = ""
                If True Then
                    Dim strSqlHeja As String
                    strSqlHeja = "exec PR_Report_SumProjPriceOnePrice " & priceid
                    ' The procedure must return at least one row. Column 0 is the first-category
                    ' amount, and column 1 names the breakdown row whose total the second category
                    ' is taken from. An empty result throws at Rows(0) and ends in the catch.
                    dtHojia = DataLayer.SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSqlHeja).Tables(0)
                    yilei = 0
                    If dtHojia.Rows(0)(0) Is DBNull.Value = False Then
                        yilei = dtHojia.Rows(0)(0)
                    End If
                    ' A null here leaves the name empty.
                    If dtHojia.Rows(0)(1) Is DBNull.Value = False Then
                        strMechnicalUsed = dtHojia.Rows(0)(1)
                    End If


                End If

                ' The template marker decides whether column 1 shows the price code or a running
                ' serial number; nFixRow counts every written row.
                If arrFullHead(1).ToLower = "[pricecode]" Then
                    m_Cell.SetCellString(1, nBeginRow, 0, row("pricecode"))
                Else
                    m_Cell.SetCellString(1, nBeginRow, 0, nFixRow.ToString())
                End If

                m_Cell.SetCellString(2, nBeginRow, 0, getDeCodeNum(_module, row, strType))

                m_Cell.SetCellString(3, nBeginRow, 0, row("name"))
                m_Cell.SetCellString(4, nBeginRow, 0, row("unit"))
                nFixRow = nFixRow + 1

                ' Prices with an id of 0 or less get only the four text columns and no cost
                ' values.
                If priceid > 0 Then
                    '获取单价 
                    Dim htTotalCount As Hashtable = New Hashtable
                    Dim d1 As New PriceAbalyseReport
                    Dim dtTable1 As DataTable
                    Dim dtTable2 As DataTable

                    d1.TheModule = _module
                    d1.FeeSortID = feesortId
                    ' dtTable1 comes back with name/total rows, and each value column is matched
                    ' against them by name.
                    d1.GenPriceReportTable(priceid, dtTable1, dtTable2, htTotalCount)


                    For nCount = 1 To arrName.Length - 1

                        Dim dTotalData As Double
                        dTotalData = 0

                        Dim rowMoney As DataRow
                        ' The rename is written back into arrName, so after the first price every
                        ' later lookup searches "合计", while the header already shows the original
                        ' name.
                        If arrName(nCount) = "单价" Then
                            arrName(nCount) = "合计"
                        End If

                        If arrName(nCount) = "一类费" Then
                            ' Format returns a string that Option Strict Off converts back to
                            ' Double, so each amount is rounded to two decimals before use.
                            dTotalData = Format(yilei, "0.00")
                        ElseIf arrName(nCount) = "二类费" Then
                            For Each rowMoney In dtTable1.Rows
                                If rowMoney("name") = strMechnicalUsed Then
                                    ' The second category is the named row's total less the
                                    ' first-category amount; for example, 500.00 minus 120.00
                                    ' gives 380.00.
                                    dTotalData = Format(rowMoney("total"), "0.00") - Format(yilei, "0.00")
                                    Exit For
                                End If
                            Next
                        Else
                            For Each rowMoney In dtTable1.Rows
                                If rowMoney("name") = arrName(nCount) Then
                                    dTotalData = Format(rowMoney("total"), "0.00")
                                    Exit For
                                End If
                            Next
                        End If
                        ' Zero, negative or unmatched amounts leave the cell blank. A rounded
                        ' total of 1234.57 with unitnum 100 is written as 12.3457.
                        If dTotalData > 0 Then
                            m_Cell.SetCellDouble(nCount + beginColumns, nBeginRow, 0, dTotalData / unitNum)
                        End If
                    Next
                End If
                nBeginRow = nBeginRow + 1
            Next
            m_Cell.SetTopRow(1)
            m_Cell = Nothing
            Return True
        Catch ex As Exception
            ' The progress form is closed here and again in Finally, so it is gone before the
            ' error box appears.
            frmProgress.Close()
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            frmProgress.Close()
            frmProgress = Nothing

        End Try

    End Function
    ' 获取编码，序列号，编码和序列号
    Public Shared Function getDeCodeNum(ByVal item As ZalbeRex.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
        ' For both keys, each ration code longer than two characters loses up to two leading
        ' non-digit characters: "AB123" becomes "123", "A12" becomes "12", "ABC1" becomes "C1".
        ' Shorter codes are kept as they are.
        Dim strID As String
        Try
            If strKey.ToUpper = "[DECODE]" Then
                Dim m_str As String
                Dim dtItem As DataTable
                Dim strCode As String
                m_str = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                dtItem = DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, m_str).Tables(0)
                For Each rowItem As DataRow In dtItem.Rows
                    strCode = Trim(rowItem(0))
                    If strCode.Length > 2 Then
                        If Left(strCode, 1) <> "0" And Left(strCode, 1) <> "1" And Left(strCode, 1) <> "2" And Left(strCode, 1) <> "3" And Left(strCode, 1) <> "4" And Left(strCode, 1) <> "5" And Left(strCode, 1) <> "6" And Left(strCode, 1) <> "7" And Left(strCode, 1) <> "8" And Left(strCode, 1) <> "9" Then

                            strCode = Right(strCode, strCode.Length - 1)
                            If Left(strCode, 1) <> "0" And Left(strCode, 1) <> "1" And Left(strCode, 1) <> "2" And Left(strCode, 1) <> "3" And Left(strCode, 1) <> "4" And Left(strCode, 1) <> "5" And Left(strCode, 1) <> "6" And Left(strCode, 1) <> "7" And Left(strCode, 1) <> "8" And Left(strCode, 1) <> "9" Then
                                strCode = Right(strCode, strCode.Length - 1)

                            End If

                        End If
                    End If


                    ' Each code is added with a leading comma, and the first comma is cut off
                    ' after the loop.
                    strID = strID & "," & strCode
                Next
                ' With no linked rations strID is still Nothing, so .Length throws and the catch
                ' returns "" instead.
                If strID.Length > 0 Then strID = Right(strID, strID.Length - 1)

                Return strID


            ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
                Dim m_str As String
                Dim dtItem As DataTable
                Dim strCode As String
                m_str = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow("priceId")
                dtItem = DataLayer.SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, m_str).Tables(0)
                For Each rowItem As DataRow In dtItem.Rows
                    strCode = Trim(rowItem(0))
                    If strCode.Length > 2 Then
                        If Left(strCode, 1) <> "0" And Left(strCode, 1) <> "1" And Left(strCode, 1) <> "2" And Left(strCode, 1) <> "3" And Left(strCode, 1) <> "4" And Left(strCode, 1) <> "5" And Left(strCode, 1) <> "6" And Left(strCode, 1) <> "7" And Left(strCode, 1) <> "8" And Left(strCode, 1) <> "9" Then

                            strCode = Right(strCode, strCode.Length - 1)
                            If Left(strCode, 1) <> "0" And Left(strCode, 1) <> "1" And Left(strCode, 1) <> "2" And Left(strCode, 1) <> "3" And Left(strCode, 1) <> "4" And Left(strCode, 1) <> "5" And Left(strCode, 1) <> "6" And Left(strCode, 1) <> "7" And Left(strCode, 1) <> "8" And Left(strCode, 1) <> "9" Then
                                strCode = Right(strCode, strCode.Length - 1)

                            End If

                        End If
                    End If


                    ' Each entry also carries the ration amount, so code "A12" with amount 2.5
                    ' becomes "12*2.5".
                    strID = strID & "," & strCode & "*" & Val(Trim(rowItem(1) & ""))
                Next
                If strID.Length > 0 Then strID = Right(strID, strID.Length - 1)

                Return strID

            End If
        Catch ex As Exception
            strID = ""
        End Try

        ' Any other key, an empty one included, falls through and returns the unassigned strID,
        ' which is Nothing.
        Return strID

    End Function


    ''' <summary>
    ''' Returning True tells the caller that this report has a format dialog.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    '要有一个可以设置报表格式的地方
    Public Overrides Function SetReportFormat() As Boolean
        ' The connection is locked while the dialog uses it and unlocked in Finally, even when an
        ' exception is swallowed.
        Try
            _module.LockConnection()
            Dim myForm As New ZalbeRex.Dialog.EngineePrice.frmReportSubentrySum

            Dim oFormats As Object
            oFormats = LoadOption()
            Dim strResult As String
            With myForm
                ' The saved option must be a String or Nothing; anything else makes DirectCast
                ' throw, and the catch ignores it.
                .strSetup = DirectCast(oFormats, String)
                .intLx = 1
                .sql = _module.Connection
                .loadData()
                .ShowDialog()
                ' strSetup is read back after the modal dialog closes and before Dispose; it holds
                ' the user's edited option string.
                strResult = .strSetup
                .Dispose()
            End With
            ' Returns True only when the option is saved, which happens when none existed or the
            ' dialog changed it. An unchanged setting or a swallowed exception gives the default
            ' False.
            If oFormats Is Nothing Then
                SaveOption(strResult)
                SetReportFormat = True '不管怎么Save为了刷新相应的设置值，所以必须调用
            Else
                If oFormats.Equals(strResult) = False Then
                    SaveOption(strResult)
                    SetReportFormat = True '不管怎么Save为了刷新相应的设置值，所以必须调用
                End If
            End If
        Catch ex As Exception
            '不做任何动作
        Finally
            _module.UnLockConnection()
        End Try

    End Function


End Class

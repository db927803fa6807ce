' Builds the main work-quantity summary sheet. A temporary table #T gets one decimal column per
' price type. Each tree node in sections 1 and 4 of ProjTable gets a row of per-type amount sums
' in #T, and the joined rows are written into the cell grid under added price-type columns,
' followed by a total row. WriteWorkSheet relies on the option saved by SetReportFormat and calls
' it first when none exists. The project connection stays locked from the first query until #T is
' dropped in Finally, because #T is a session temporary table and every statement must run on that
' one connection.
Option Strict Off
Option Explicit On
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports ZalbeRex.PrjModule
Imports System.Windows.Forms
Imports VbLibrary.DataLayer

Public Class ReportSumEngineer
    Inherits ReportBase
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ReportName = "2.6、主要工程量汇总表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            ReportSortName = "2、概算附表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            TempletFileName = "概算附表_主要工程量汇总表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when the grid fill finishes. An exception inside the grid block closes the
    ''' progress form, shows the message and returns False. An exception before that block shows its
    ''' message and leaves the function's default False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Dim sqlstring As String
        Dim SumMianliao_1_3 As String
        Dim sumstring As String
        Dim _typeString As String
        ' Holds the per-price-type sums of the node currently being summed. It is sized to the
        ' number of price types and overwritten for each node.
        Dim _sumtype As Double()
        Dim rcount As Integer
        Dim hsql2 As String
        Dim sqlSub1 As String
        Dim sqlSub2 As String
        Dim _insertsqlSub As String

        Dim _insertSum As String
        Dim frm As frmReportPB = Nothing
        Try
            _module.LockConnection()
            ' When no option has been saved yet, the settings dialog is shown once and the option
            ' is reloaded, so the cast below always receives the saved option object.
            Dim load As Object = LoadOption()
            If load Is Nothing Then
                SetReportFormat()
                load = LoadOption()
            End If

            Dim chose As option_report.frm_sumEngineer = CType(load, option_report.frm_sumEngineer)

            frm = New frmReportPB

            frm.Show()



            '价格类型汇总  
            frm.setPB(5, 0)
            ' The smallorder ordering fixes one shared sequence for the #T columns, the values of
            ' each insert and the sheet columns, and these must line up position by position.
            Dim strSql As String = _
            "select pricetype,typename from dbo.PriceType order by smallorder"

            Dim dt As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSql).Tables(0)

            Dim arrname(dt.Rows.Count - 1) As String
            ReDim _sumtype(dt.Rows.Count - 1)

            Dim _delsql As String
            _delsql = "delete from  #T"
            ' For price types 1 and 2 this builds "cast(1.0 as decimal(18,2)) as type1,cast(1.0 as
            ' decimal(18,2)) as type2,", the insert column list "type1,type2," and the field
            ' markers "[type1]" and "[type2]". The trailing commas are trimmed just after the
            ' loop.
            For rcount = 0 To dt.Rows.Count - 1
                _typeString = _typeString & "cast(1.0 as decimal(18,2)) as type" & dt.Rows(rcount).Item(0) & ","
                arrname(rcount) = "[type" & dt.Rows(rcount).Item(0) & "]"
                SumMianliao_1_3 = SumMianliao_1_3 & "type" & dt.Rows(rcount).Item(0) & ","
            Next
            _typeString = _typeString.Remove(_typeString.Length - 1, 1)
            SumMianliao_1_3 = SumMianliao_1_3.Remove(SumMianliao_1_3.Length - 1, 1)
            ' SELECT INTO creates #T with treeid plus one decimal(18,2) column per price type; the
            ' cast gives each column its type. The single dummy row it creates is removed by the
            ' delete that follows.
            _typeString = "select 0 as treeid ," & _typeString & " into #T"

            SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, _typeString)

            SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, _delsql)

            frm.PBAdd(1)

            Dim sql1 As String
            Dim sql4 As String
            sql1 = "select * , dbo.FUN_GetIsNode(sortid,treecode) as isnode from dbo.ProjTable where sortid=1 order by treecode"
            sql4 = "select *, dbo.FUN_GetIsNode(sortid,treecode) as isnode from dbo.ProjTable where sortid=4 order by treecode"

            ' With IsPrintEndSon set, the isnode flag is forced to 1, so every row of both
            ' sections gets its own summed row in #T instead of only the rows FUN_GetIsNode flags.
            If chose.IsPrintEndSon Then
                sql4 = "select *, 1 as isnode from dbo.ProjTable where sortid=4 order by treecode"
                sql1 = "select * , 1 as isnode from dbo.ProjTable where sortid=1 order by treecode"
            End If

            Dim table1 As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql1).Tables(0)
            Dim table4 As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql4).Tables(0)
            frm.PBAdd(2)
            ' Section 1 pass: each flagged row becomes one #T row holding, for every price type,
            ' the total amount of that node and all rows beneath it.
            For rcount = 0 To table1.Rows.Count - 1
                If CType(table1.Rows(rcount).Item("isnode"), Boolean) Then
                    Dim j1 As String = CType(table1.Rows(rcount).Item("treecode"), String)
                    Dim tid As Integer = CType(table1.Rows(rcount).Item("treeid"), Integer)
                    _insertsqlSub = "insert into #T (treeid," & SumMianliao_1_3 & ")values (" & tid & ","
                    Dim k As Integer
                    For k = 0 To dt.Rows.Count - 1
                        '以级数的不同求和

                        sqlSub1 = "select sum(amount) from dbo.ProjTable where sortid=1 and left(treecode,len('" + j1.Replace("'", "''") + "'))='" + j1.Replace("'", "''") + "' And typename = " & dt.Rows(k).Item(0)
                        Dim sqlReturn As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlSub1).Tables(0)
                        ' SUM over no matching rows returns NULL, which is stored as 0 so the
                        ' insert still gets a numeric value for every column.
                        If sqlReturn.Rows(0).Item(0) Is Nothing Or sqlReturn.Rows(0).Item(0) Is DBNull.Value Then
                            _sumtype(k) = 0
                        Else : _sumtype(k) = CType(sqlReturn.Rows(0).Item(0), Double)
                        End If
                        _insertsqlSub = _insertsqlSub & _sumtype(k) & ","
                    Next
                    ' Drops the last comma and closes the value list, giving for example "insert
                    ' into #T (treeid,type1,type2)values (15,3.5,0)".
                    _insertsqlSub = _insertsqlSub.Remove(_insertsqlSub.Length - 1, 1) & ")"
                    SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, _insertsqlSub)
                End If
            Next
            frm.PBAdd(3)
            ' Section 4 pass: the same per-node summing as section 1, so #T ends up with rows from
            ' both sections keyed by treeid.
            For rcount = 0 To table4.Rows.Count - 1
                If CType(table4.Rows(rcount).Item("isnode"), Boolean) Then
                    Dim j1 As String = CType(table4.Rows(rcount).Item("treecode"), String)
                    Dim tid As Integer = CType(table4.Rows(rcount).Item("treeid"), Integer)
                    _insertSum = "insert into #T (treeid," & SumMianliao_1_3 & ")values (" & tid & ","
                    Dim k As Integer
                    For k = 0 To dt.Rows.Count - 1
                        sqlSub2 = "select sum(amount) from dbo.ProjTable where sortid=4 and left(treecode,len('" + j1.Replace("'", "''") + "'))='" + j1.Replace("'", "''") + "' And typename = " & dt.Rows(k).Item(0)
                        Dim sqlReturn As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlSub2).Tables(0)
                        If sqlReturn.Rows(0).Item(0) Is Nothing Or sqlReturn.Rows(0).Item(0) Is DBNull.Value Then
                            _sumtype(k) = 0
                        Else : _sumtype(k) = CType(sqlReturn.Rows(0).Item(0), Double)
                        End If
                        _insertSum = _insertSum & _sumtype(k) & ","
                    Next
                    _insertSum = _insertSum.Remove(_insertSum.Length - 1, 1) & ")"
                    SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, _insertSum)
                End If
            Next
            frm.PBAdd(4)
            ' The detail query joins ProjTable to #T, so only rows that received sums appear, and
            ' the listed price codes are excluded. Sorting by sortid descending places section 4
            ' rows before section 1 rows. Without IsPrintEndSon only rows with typename -2 are
            ' listed.
            sqlstring = "select  a.code ,a.name,b.* from dbo.ProjTable a,#T b where a.typename=-2 and a.treeid=b.treeid and a.pricecode not in('税金','材料价差','价差','价差和税金') order by a.sortid desc,a.treecode "
            ' The top-level row (four-character treecode) of each section supplies the figures for
            ' the total row; only its first row is read later.
            sumstring = "select a.code ,a.name, b.* from dbo.ProjTable a,#T b where a.treeid=b.treeid  and  a.sortid=1 and len(a.treecode)=4   "
            hsql2 = "select a.code ,a.name, b.* from dbo.ProjTable a,#T b where a.treeid=b.treeid  and  a.sortid=4 and len(a.treecode)=4   "
            If chose.IsPrintEndSon Then
                sqlstring = " select  a.code ,a.name,b.* from dbo.ProjTable a,#T b where   a.treeid=b.treeid and a.pricecode not in('税金','材料价差','价差','价差和税金') order by a.sortid desc,a.treecode "
                sumstring = "select a.code ,a.name, b.* from dbo.ProjTable a,#T b where a.treeid=b.treeid  and  a.sortid=1 and len(a.treecode)=4   "
                hsql2 = "select a.code ,a.name, b.* from dbo.ProjTable a,#T b where a.treeid=b.treeid  and  a.sortid=4 and len(a.treecode)=4   "
            End If
            Dim ds As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sqlstring).Tables(0)
            Dim dsSum As DataTable
            Dim dsZJSum As DataTable
            ' Failures of these two total queries are caught here without a message; the total-row
            ' step below reads both tables.
            Try
                dsSum = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sumstring).Tables(0)
                dsZJSum = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, hsql2).Tables(0)
            Catch ex As Exception

            End Try
            frm.PBAdd(5)
            Dim result As Boolean
            Try
                With cell
                    Dim sheetIndex As Short = beginSheetIndex

                    Dim i As Integer, i1 As Integer
                    '-------------- 得到底部表头开始--------------------
                    Dim row1 As Short, row2 As Short
                    .PrintGetBottomTitle(row1, row2)
                    '--------------取得底部表头结束 row1,row2 包括了数据-----------------------

                    '-------------------------------------------------
                    '插入列 
                    '-------------------------------------------------
                    .InsertCol(4, dt.Rows.Count - 1, Nothing)

                    For i = 0 To dt.Rows.Count - 1
                        .SetCellString(3 + i, 3, Nothing, arrname(i))
                        .SetCellString(3 + i, 2, Nothing, dt.Rows(i).Item("typename"))
                    Next


                    ' Merges row 1 across the widened sheet so the title spans the newly inserted
                    ' columns.
                    .MergeCells(1, 1, .GetCols(Nothing), 1)
                    '-----------------------------------------

                    '------------------------------------------------
                    '读取表属性：
                    '------------------------------------------------
                    Dim dataRowHeight As Integer
                    Dim perPageRowCount As Integer
                    Dim dataRowBeginIndex As Integer
                    Dim dataColIndex As Integer
                    Dim datafileds As String()
                    Dim dataColWidth As Integer()

                    ' Fills these variables, including the per-column field markers and decimal
                    ' widths, from the sheet after the column insertion, so the new price-type
                    ' columns are part of the field list.
                    ReportCommon.ReportGetTableProperty( _
                            cell, sheetIndex, _
                            dataRowHeight, _
                            perPageRowCount, _
                            dataColIndex, _
                            dataRowBeginIndex, _
                            datafileds, _
                            dataColWidth, True)
                    '-------------------------------------------
                    '填底部表头
                    '-------------------------------------------------
                    ReportCommon.ReportFillHeadBotton( _
                        _module, cell, sheetIndex, Nothing, (i1) * dataRowHeight + 1, _
                        (i1) * dataRowHeight + dataRowBeginIndex, (i1) * dataRowHeight + dataRowBeginIndex + perPageRowCount, (i1 + 1) * dataRowHeight)
                    '--------------------------------------------------------------------------
                    '---- 判断数据条数是否路出一页，如是，增加行
                    .ClearArea(1, dataRowBeginIndex, dataColIndex, dataRowBeginIndex + perPageRowCount, Nothing, 1)

                    ' One extra row is reserved for the total line. With 20 rows per page and 45
                    ' data rows, 46/20 is 2 remainder 6, so 40 rows are inserted, giving 60 slots.
                    ' With 39 rows, 40/20 has remainder 0, so 20 rows are inserted, giving exactly
                    ' 40.
                    If ds.Rows.Count + 1 > perPageRowCount Then
                        Dim subRowCount As Integer
                        Dim outRowCount As Integer
                        Dim reRowCount As Integer
                        outRowCount = System.Math.DivRem(ds.Rows.Count + 1, perPageRowCount, reRowCount)
                        If reRowCount = 0 Then
                            subRowCount = ds.Rows.Count + 1 - perPageRowCount
                        Else
                            subRowCount = perPageRowCount * outRowCount
                        End If
                        .InsertRow(dataRowBeginIndex + 1, subRowCount, sheetIndex)
                    End If

                    Dim dataCurrentRowIndex As Integer = dataRowBeginIndex

                    Dim dr As DataRow, col As Integer
                    Dim tmpstr As String, tmpDecimal As Decimal
                    For Each dr In ds.Rows
                        For col = 1 To .GetCols(sheetIndex) - 1

                            ' When the first field marker is "[1]", column 1 receives a running
                            ' sequence number instead of data.
                            If (datafileds(1) & "") = "[1]" And col = 1 Then
                                .SetCellString(1, dataCurrentRowIndex, sheetIndex, dataCurrentRowIndex - dataRowBeginIndex + 1)
                            ElseIf Len(datafileds(col)) > 2 Then

                                ' Strips the square brackets, so "[type3]" becomes the column name
                                ' "type3" in the joined row.
                                tmpstr = datafileds(col).Substring(1, datafileds(col).Length - 2)
                                If Not dr.Item(tmpstr) Is DBNull.Value Then
                                    If IsNumeric(dr.Item(tmpstr)) And dataColWidth(col) > 0 Then
                                        ' Only positive numbers are written; zero and negative
                                        ' amounts leave the cell blank.
                                        If dr.Item(tmpstr) > 0 Then
                                            tmpDecimal = dr.Item(tmpstr)

                                            Dim fmt As String = New String("0"c, dataColWidth(col))
                                            ' Rounds through a string: with a width of 2 the
                                            ' pattern is "#.00", so 3.14159 becomes "3.14" and is
                                            ' stored back as 3.14.
                                            tmpDecimal = Format(tmpDecimal, "#." & fmt)
                                            .SetCellDouble(col, dataCurrentRowIndex, sheetIndex, tmpDecimal)
                                        End If

                                    Else
                                        tmpstr = dr.Item(tmpstr)
                                        .SetCellString(col, dataCurrentRowIndex, sheetIndex, tmpstr)
                                    End If
                                End If
                            End If
                        Next


                        dataCurrentRowIndex = dataCurrentRowIndex + 1
                        i = i + 1
                    Next
                    For col = 1 To .GetCols(sheetIndex) - 1

                        ' Skips the sequence column and any column whose marker is too short to
                        ' name a field.
                        If (datafileds(1) & "") = "[1]" And col = 1 OrElse Len(datafileds(col)) <= 2 Then Continue For

                        tmpstr = datafileds(col).Substring(1, datafileds(col).Length - 2)

                        ' When both sections have a top-level row, the total is the sum of their
                        ' positive values; when only one section has a row, one of the next two
                        ' branches uses that value alone.
                        If dsSum.Rows.Count >= 1 And dsZJSum.Rows.Count >= 1 Then
                            If (Not dsSum.Rows(0).Item(tmpstr) Is DBNull.Value) Or (Not dsZJSum.Rows(0).Item(tmpstr) Is DBNull.Value) Then
                                If (IsNumeric(dsSum.Rows(0).Item(tmpstr)) Or IsNumeric(dsSum.Rows(0).Item(tmpstr))) Then

                                    If dataColWidth(col) > 0 Then
                                        Dim tmpDecimalsum As Decimal = 0
                                        Dim tmpDecimalsum1 As Decimal = 0
                                        If dsSum.Rows(0).Item(tmpstr) > 0 Then
                                            tmpDecimalsum = dsSum.Rows(0).Item(tmpstr)
                                        End If
                                        If dsZJSum.Rows(0).Item(tmpstr) > 0 Then
                                            tmpDecimalsum1 = dsZJSum.Rows(0).Item(tmpstr)
                                        End If
                                        tmpDecimal = tmpDecimalsum + tmpDecimalsum1
                                        Dim fmt As String = New String("0"c, dataColWidth(col))
                                        tmpDecimal = Format(tmpDecimal, "#." & fmt)
                                        .SetCellDouble(col, dataCurrentRowIndex, sheetIndex, tmpDecimal)
                                    End If
                                End If
                            End If
                        End If

                        If dsSum.Rows.Count >= 1 And dsZJSum.Rows.Count = 0 Then

                            If Not dsSum.Rows(0).Item(tmpstr) Is DBNull.Value Then

                                If IsNumeric(dsSum.Rows(0).Item(tmpstr)) And dataColWidth(col) > 0 Then


                                    Dim tmpDecimalsum As Decimal = 0
                                    Dim tmpDecimalsum1 As Decimal = 0
                                    If dsSum.Rows(0).Item(tmpstr) > 0 Then
                                        tmpDecimalsum = dsSum.Rows(0).Item(tmpstr)
                                    End If
                                    tmpDecimal = tmpDecimalsum + tmpDecimalsum1

                                    Dim fmt As String = New String("0"c, dataColWidth(col))
                                    tmpDecimal = Format(tmpDecimal, "#." & fmt)
                                    .SetCellDouble(col, dataCurrentRowIndex, sheetIndex, tmpDecimal)
                                End If
                            End If
                        End If

                        If dsZJSum.Rows.Count >= 1 And dsSum.Rows.Count = 0 Then
                            If Not dsZJSum.Rows(0).Item(tmpstr) Is DBNull.Value Then
                                If IsNumeric(dsZJSum.Rows(0).Item(tmpstr)) And dataColWidth(col) > 0 Then
                                    Dim tmpDecimalsum As Decimal = 0
                                    Dim tmpDecimalsum1 As Decimal = 0
                                    If dsZJSum.Rows(0).Item(tmpstr) > 0 Then
                                        tmpDecimalsum1 = dsZJSum.Rows(0).Item(tmpstr)
                                    End If
                                    tmpDecimal = tmpDecimalsum + tmpDecimalsum1

                                    Dim fmt As String = New String("0"c, dataColWidth(col))
                                    tmpDecimal = Format(tmpDecimal, "#." & fmt)
                                    .SetCellDouble(col, dataCurrentRowIndex, sheetIndex, tmpDecimal)
                                End If
                            End If
                        End If


                    Next
                    ' The total row sits just after the last data row; its first cell is cleared
                    ' and column 2 gets the total label.
                    .SetCellString(1, dataCurrentRowIndex, Nothing, "")
                    .SetCellString(2, dataCurrentRowIndex, Nothing, "合计")

                End With

                result = True

            Catch ex As Exception
                result = False
                frm.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            frm.Close()
            frm = Nothing
            WriteWorkSheet = result
        Catch ex As Exception
            If frm IsNot Nothing Then frm.Close()
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Try
                ' Dropping #T is attempted even after a failure, and its own errors are ignored so
                ' the connection is still unlocked.
                SqlHelper.ExecuteNonQuery(_module.Connection, CommandType.Text, "drop table #T")
            Catch ex As Exception
            End Try
            _module.UnLockConnection()
        End Try

    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get

    End Property

    ''' <summary>
    ''' Opens the settings dialog, seeded with the saved IsPrintEndSon flag or False when nothing is
    ''' saved. It saves a new option object only when nothing was saved before or Equals reports a
    ''' difference, and returns True only in that case.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim oldobj As Object = LoadOption()
        Dim frm_set As New frmSumEngineer
        With frm_set
            If oldobj Is Nothing Then
                .blnPrintSon = False
            Else
                Dim tmp As option_report.frm_sumEngineer = oldobj
                .loadSet(tmp.IsPrintEndSon)
            End If
            .ShowDialog()
        End With

        Dim thereport As New option_report.frm_sumEngineer
        thereport.IsPrintEndSon = frm_set.blnPrintSon
        frm_set.Dispose()
        Dim newobj As Object = thereport

        If oldobj Is Nothing OrElse Not (oldobj.Equals(newobj)) Then
            SaveOption(newobj)
            Return True
        Else
            Return False
        End If
    End Function
End Class

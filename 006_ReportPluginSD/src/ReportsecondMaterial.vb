' Builds the secondary-material budget price summary sheet from PriceMaterial. It selects
' non-main, non-owner-supplied materials with the listed code prefixes, the 元 and % units
' excluded. WriteWorkSheet reads the PrintType option saved by SetReportFormat, calling it first
' when none exists. PrintType 1 keeps only materials referenced by machine, assortment or ration
' detail tables; otherwise it keeps materials with a positive price. The result is paged into the
' template grid row by row.
Option Strict Off
Option Explicit On
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports ZalbeRex.PrjModule
Imports System.Windows.Forms

Imports VbLibrary.DataLayer

Public Class ReportsecondMaterial
    Inherits ReportBase


    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        '调用报表基类的初始化部分
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ReportName = "2.4、次要材料预算价格汇总表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            ReportSortName = "2、概算附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            TempletFileName = "概算附表_次要材料预算价格汇总表.cll"
        End Get
    End Property
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Seeds the dialog with the saved PrintType, or 1 when nothing is saved. It saves a new option
    ''' only when none existed or Equals reports a change, and returns True only then.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim oldobj As Object = LoadOption()
        Dim frm_set As New frmReportSecond
        With frm_set
            If oldobj Is Nothing Then
                .SecondMaterialType = 1
            Else
                Dim tmp As option_report.frm_SecondMaterial = oldobj
                .loadSet(tmp.PrintType)
            End If
            .ShowDialog()
        End With

        Dim thereport As New option_report.frm_SecondMaterial

        thereport.PrintType = frm_set.SecondMaterialType
        frm_set.Dispose()
        Dim newobj As Object = thereport

        If oldobj Is Nothing OrElse Not (oldobj.Equals(newobj)) Then
            SaveOption(newobj)
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Function WriteWorkSheet( _
            ByVal cell As AxCELL50Lib.AxCell, _
            ByVal beginSheetIndex As Integer, _
            ByVal endSheetIndex As Integer _
            ) _
            As Boolean

        Try
            '锁定项目数据库操作，以排程排程过程中刷新程概数据
            _module.LockConnection()
            Dim load As Object = LoadOption()
            ' When no option is saved, the settings dialog runs once and the option is reloaded,
            ' so the cast below gets a saved object.
            If load Is Nothing Then
                SetReportFormat()
                load = LoadOption()
            End If

            Dim chose As option_report.frm_SecondMaterial = CType(load, option_report.frm_SecondMaterial)

            '-------------------------------------
            '本报表的特殊处理过程实现
            '-------------------------------------
            Dim frm As frmReportPB

            '获取数据
            Dim sql As String
            sql = " SELECT  name,unit,price,driveSortFee,memo FROM PriceMaterial where Price>0  and  left(GljCode,7) not in ('C110010','C110020','C110030')   and mastergive=0 and IsMainMaterial =0 and unit not in('元','%') order by name "
            If (chose.PrintType = 1) Then
                ' The union of detail codes from the machine, assortment and ration tables limits
                ' the list to materials actually referenced there. This variant drops the
                ' positive-price filter of the default query.
                sql = " SELECT  name,unit,price,driveSortFee,memo FROM PriceMaterial where  gljcode in(  select distinct DetailCode as GljCode from dbo.PriceMachineDetail union select distinct DetailCode as GljCode from dbo.PriceAssortDetail union select distinct GljCode from dbo.ProjRationDetail) and  left(GljCode,7) not in ('C110010','C110020','C110030')   and mastergive=0 and IsMainMaterial =0 and unit not in('元','%') order by name "

            End If


            Dim t2 As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)

            frm = New frmReportPB
            frm.Show()
            frm.Close()

            Try

                With cell
                    .ReDraw()
                    .Refresh()
                    '-------------- 得到底部表头开始--------------------
                    Dim row1 As Integer, row2 As Integer
                    .PrintGetBottomTitle(row1, row2)
                    '--------------取得底部表头结束 row1,row2 包括了数据-----------------------


                    Dim sheetIndex As Short = beginSheetIndex

                    '------------------------------------------------
                    '读取表属性：
                    '------------------------------------------------
                    Dim dataRowHeight As Integer
                    Dim perPageRowCount As Integer
                    Dim dataRowBeginIndex As Integer
                    Dim dataColIndex As Integer
                    Dim datafileds As String()
                    Dim dataColWidth As Integer()

                    ReportCommon.ReportGetTableProperty( _
                                  cell, sheetIndex, _
                                  dataRowHeight, _
                                  perPageRowCount, _
                                  dataColIndex, _
                                  dataRowBeginIndex, _
                                  datafileds, _
                                  dataColWidth, False)

                    Dim dataCurrentRowIndex As Integer = dataRowBeginIndex
                    Dim col As Integer, tmpstr As String, rindex As Integer, tmpDecimal As Decimal

                    '-------------------------------------------
                    '增加列【如果需要的话】
                    '-------------------------------------------------

                    If t2.Columns.Count > 15 Then
                        .InsertCol(6, t2.Columns.Count - 15, Nothing)
                        For rindex = 15 To t2.Columns.Count - 1
                            .SetCellString(rindex - 15 + 6, dataRowBeginIndex - 1, sheetIndex, t2.Columns(rindex).Caption)
                            .SetCellString(rindex - 15 + 6, dataRowBeginIndex, sheetIndex, "[" & t2.Columns(rindex).Caption & "]")
                        Next

                        .MergeCells(5, 3, .GetCols(sheetIndex) - 2, 3)

                    End If

                    ' The properties are read again after any column insertion, so the field
                    ' markers and widths used below match the current layout. The start index is
                    ' reset before this second read.
                    dataRowBeginIndex = 0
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
                    ReportCommon.ReportFillHeadBotton(_module, _
                            cell, sheetIndex, Nothing, 1, _
                            dataRowBeginIndex, _
                            dataRowBeginIndex + perPageRowCount, _
                            dataRowHeight)


                    ' ----------插入对应的行--------------------

                    If t2.Rows.Count > perPageRowCount Then
                        Try
                            Dim otherRow As Integer = 0
                            Dim outRowCount As Integer = 0
                            Dim subRowCount As Integer = 0
                            outRowCount = System.Math.DivRem(t2.Rows.Count, perPageRowCount, otherRow)
                            If otherRow = 0 Then
                                subRowCount = t2.Rows.Count - perPageRowCount
                            Else
                                subRowCount = perPageRowCount * outRowCount
                            End If
                            .InsertRow(dataRowBeginIndex + 1, subRowCount, sheetIndex)
                        Catch ex As Exception
                            MessageBox.Show(ex.StackTrace)
                        End Try

                    End If
                    For Each dr As DataRow In t2.Rows
                        For col = 1 To .GetCols(sheetIndex) - 1 '对于单个的列

                            If (datafileds(1) & "") = "[1]" And col = 1 Then
                                ' The sequence number is the row's offset from the first data row
                                ' plus one, so the first material is numbered 1.
                                .SetCellString(1, dataCurrentRowIndex, sheetIndex, dataCurrentRowIndex - dataRowBeginIndex + 1)
                            ElseIf (datafileds(col) & "").Length > 2 Then

                                ' Removes the brackets from the marker to get the result column
                                ' name, such as "price" from "[price]".
                                tmpstr = datafileds(col).Substring(1, datafileds(col).Length - 2)
                                If Not dr.Item(tmpstr) Is DBNull.Value Then
                                    If IsNumeric(dr.Item(tmpstr)) And dataColWidth(col) > 0 Then
                                        ' Non-positive numbers are not written; positive ones are
                                        ' rounded to the column's decimal width through the
                                        ' "#.00…" format before being stored as numbers.
                                        If dr.Item(tmpstr) > 0 Then

                                            tmpDecimal = dr.Item(tmpstr)

                                            Dim fmt As String = New String("0"c, dataColWidth(col))
                                            tmpDecimal = Format(tmpDecimal, "#." & fmt)
                                            .SetCellDouble(col, dataCurrentRowIndex, sheetIndex, tmpDecimal)
                                        End If

                                    Else
                                        ' Non-numeric values, and numeric values in a column whose
                                        ' decimal width is zero, are written as text.
                                        tmpstr = dr.Item(tmpstr)
                                        .SetCellString(col, dataCurrentRowIndex, sheetIndex, tmpstr)
                                    End If
                                End If
                            End If
                        Next
                        dataCurrentRowIndex = dataCurrentRowIndex + 1
                        rindex = rindex + 1
                    Next
                End With
                WriteWorkSheet = True
            Catch ex As Exception
                ' Errors while filling the grid show a fixed regeneration message and return
                ' False. Errors before that, such as in the query, show the exception text
                ' instead.
                MessageBox.Show("材料单价表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                WriteWorkSheet = False
            End Try
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The lock taken at the start is released on every path, including after either error
            ' message.
            _module.UnLockConnection()
        End Try

    End Function
End Class

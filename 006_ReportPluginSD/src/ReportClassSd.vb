' Three report classes that each query the project database over the module's connection and fill
' a Cell control worksheet from a .cll template. Each WriteWorkSheet follows the same path: lock
' the connection, run its SQL, read the template's layout through
' ReportCommon.ReportGetTableProperty, fill header and footer text, insert rows until the data
' fits, write one sheet row per data row, and unlock the connection in Finally. ReportAssortDepart
' and ReportManul01 match columns to fields through the bracketed markers the template carries,
' with per-column decimal places. ReportAssort instead builds a matrix of assortments against
' detail items, adding template columns and making one stored-procedure call per row. Only
' ReportAssort keeps a saved option, ShowAll, which is edited by SetReportFormat and chooses
' between all rows and a filtered set.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Imports ZalbeRex.DataAccess
Imports LordaTor
Imports VbLibrary.DataLayer

''' <summary>
''' Fills a unit-price table from dbo.PriceAssort, placing each row's effective price in either the
''' price or the total-price column according to FUN_GetIsNodeForAssort.
''' </summary>
Public Class ReportAssortDepart
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.14、各部位素混凝土综合单价计算表"
        End Get
    End Property

    ''' <summary>
    ''' All three classes here return this same group name.
    ''' </summary>
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_各部位素混凝土综合单价计算表.cll"
        End Get
    End Property

    ''' <summary>
    ''' Writes every dbo.PriceAssort row into the sheet in treecode order. Returns True on success,
    ''' or False after showing an error message.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            ' The connection stays locked for the whole report and is released in the outer
            ' Finally, so every return path unlocks it, including both Catch blocks.
            _module.LockConnection()

            '获取报表需要的数据源
            Dim sql As Object
            Dim dataSource As DataTable
            ' Where FUN_GetIsNodeForAssort returns 0, the unit is kept and the effective price
            ' (limitprice, or price when limitprice is 0) goes to price, with totalprice 0. Where
            ' it returns 1, unit is blank and the same value goes to totalprice instead. Example:
            ' a row returning 1 with limitprice 0 and price 120 gives unit '', price 0, totalprice
            ' 120.
            sql = "select code,name,  case(DBO.FUN_GetIsNodeForAssort(treecode) ) when 0 then unit " & _
                    " else '' end unit ,numpercent, " & _
                    "  case(DBO.FUN_GetIsNodeForAssort(treecode) ) when 0 then case limitprice when 0 then price else limitprice end " & _
                    "  else 0 end price, " & _
                    "  case(DBO.FUN_GetIsNodeForAssort(treecode) ) when 1 then case limitprice when 0 then price else limitprice end " & _
                    "  else 0 end totalprice, " & _
                    "  memo  from dbo.PriceAssort order by treecode "
            dataSource = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
            '显示一个进度条
            Dim frmPB As frmReportPB
            frmPB = New frmReportPB
            frmPB.Show()
            frmPB.Close()

            Try
                With cell
                    .ReDraw()
                    .Refresh()
                    Dim RowsBottomTitle As Integer
                    Dim RowsCountBottomTitle As Integer
                    .PrintGetBottomTitle(RowsBottomTitle, RowsCountBottomTitle)

                    '定位数据源开始的位置及“）”的行数
                    Dim iBeginSheetIndex As Short
                    iBeginSheetIndex = beginSheetIndex

                    Dim ColCount As Integer 'cell的列数
                    Dim ColCountBottom As Integer 'cell底部的列数
                    Dim RowsCount As Integer 'cell的行数，同took.tables（0)中常量
                    Dim RowsTitle As Integer ',从cell中读取的行数：表头，表尾所占的行数
                    Dim RowBeginData As Integer '定义数据源所在的位置
                    Dim RowBeginSource As Integer '定义数据源开始的位置
                    Dim RowCountSource As Integer '定义数据源“（” ，“）”的行数
                    Dim aryCellGet() As String '获取cell表格中第一行的模写名字数组
                    Dim PointCell() As Integer '定义小数点位数组

                    ' First pass, with the flag False. The RowsTitle it leaves becomes the first
                    ' sheet row written (RowBeginData), and aryCellGet and PointCell give each
                    ' column's field marker and decimal places.
                    ReportCommon.ReportGetTableProperty(cell, iBeginSheetIndex, ColCountBottom, RowCountSource, ColCount, RowsTitle, aryCellGet, PointCell, False)

                    Dim RowBeginInsert As Integer
                    RowBeginData = RowsTitle '记录所在行的初始值

                    RowBeginInsert = 1

                    ' RowsTitle is reset to 0 before the second pass with True. This pass's values
                    ' drive the head/bottom fill, the clear and the row insertion, while
                    ' RowBeginData keeps the first pass's row.
                    RowsTitle = 0
                    ReportCommon.ReportGetTableProperty(cell, iBeginSheetIndex, ColCountBottom, RowCountSource, ColCount, RowsTitle, aryCellGet, PointCell, True)

                    ReportCommon.ReportFillHeadBotton(_module, cell, iBeginSheetIndex, Nothing, 1, RowsTitle, RowsTitle + RowCountSource, ColCountBottom)

                    ' Empties the template's data block before writing, so cells that get no value
                    ' below stay blank.
                    .ClearArea(1, RowsTitle, ColCount, RowsTitle + RowCountSource, 0, 1)

                    ' Rows are inserted only when the data outgrows the template's RowCountSource
                    ' rows. With RowCountSource 10: 25 rows give m 5, n 2, t 20, for 30 rows in
                    ' all; 30 rows give m 0, t 20, for exactly 30; 15 rows give t 10, for 20. The
                    ' sheet ends with the data count rounded up to a multiple of RowCountSource.
                    If dataSource.Rows.Count > RowCountSource Then
                        'cell表格中插入行
                        Dim m As Integer = dataSource.Rows.Count Mod RowCountSource
                        Dim n As Integer = dataSource.Rows.Count \ RowCountSource
                        Dim t As Integer = 0
                        If m = 0 Then
                            t = dataSource.Rows.Count - RowCountSource
                        Else
                            t = (RowCountSource * n)
                        End If
                        .InsertRow(RowsTitle + 1, t, iBeginSheetIndex)
                    End If

                    Dim rowCur As DataRow
                    Dim j As Integer
                    Dim strFieldName As String
                    Dim strValue As Decimal
                    Dim strCellText As String
                    Dim iRowsBeginSource As Integer ',定义数据源开始时的行数
                    Dim iRowSource As Integer
                    ' Sequence numbers count from here. Column 1 gets RowBeginData -
                    ' iRowsBeginSource + 1 when its marker is "[1]".
                    iRowsBeginSource = RowsTitle
                    '遍历工程信息表填报数据源（从第二列开始填，第一列是序号,
                    For Each rowCur In dataSource.Rows
                        ' A column whose marker has two characters or fewer, such as empty or
                        ' "[]", is skipped.
                        For j = 1 To .GetCols(iBeginSheetIndex) - 1
                            If aryCellGet(1) & "" = "[1]" And j = 1 Then
                                .SetCellString(1, RowBeginData, iBeginSheetIndex, RowBeginData - iRowsBeginSource + 1)
                            ElseIf (aryCellGet(j) & "").Length > 2 Then
                                ' Drops the first and last character of the marker, so "[code]"
                                ' selects the row's code field.
                                strFieldName = aryCellGet(j).Substring(1, aryCellGet(j).Length - 2)
                                '取数值，文字时赋值处理
                                If rowCur.Item(strFieldName) IsNot System.DBNull.Value Then
                                    '单元格值为数字按小数点位数处理，否则按字符处理
                                    If IsNumeric(rowCur.Item(strFieldName)) And PointCell(j) > 0 Then
                                        ' Numbers reach this branch only in columns with decimal
                                        ' places set. NULLs were skipped above, and a value of 0
                                        ' or less leaves the cell blank.
                                        If rowCur.Item(strFieldName) > 0 Then
                                            strValue = rowCur.Item(strFieldName)
                                            Dim strZero As String
                                            strZero = New String("0", PointCell(j))
                                            ' Rounds to PointCell(j) decimals through a
                                            ' "#.00"-style pattern, then converts back to Decimal.
                                            ' For example, 3.456 with 2 places gives "3.46", and
                                            ' 0.5 gives ".50", which still converts to 0.5.
                                            strValue = Format(strValue, "#." & strZero)
                                            .SetCellDouble(j, RowBeginData, iBeginSheetIndex, strValue)
                                        End If
                                    Else
                                        ' Text, and numbers in columns with no decimal places, are
                                        ' written as strings.
                                        strCellText = rowCur.Item(strFieldName)
                                        .SetCellString(j, RowBeginData, iBeginSheetIndex, strCellText)
                                    End If
                                End If
                            End If
                        Next
                        RowBeginData = RowBeginData + 1 '设置需要插入下一条数据的行
                        iRowSource = iRowSource + 1 '设置数据源在cell中所在的行
                    Next
                End With
                Return True
            Catch ex As Exception
                ' Errors while filling the sheet land here and errors from the query land in the
                ' outer Catch; either way the caller gets False.
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        Catch ex As Exception
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            _module.UnLockConnection()
        End Try
    End Function

    ''' <summary>
    ''' Returns False, while ReportAssort, which overrides SetReportFormat, returns True.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

End Class

''' <summary>
''' Builds a matrix of assortments (rows) against distinct detail items (columns), with each row's
''' effective unit price in the column after the detail columns. Which rows appear depends on the
''' saved ShowAll option.
''' </summary>
Public Class ReportAssort
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.03、混凝土及砂浆配合比计算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_混凝土及砂浆配合比计算表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim sql As String
        Dim dt As DataTable
        Dim dt2 As DataTable

        Try
            _module.LockConnection()

            ' When nothing is saved yet, SetReportFormat shows the dialog and stores a choice, and
            ' LoadOption is read again. The object is then cast to option_report.frm_Assort.
            Dim optObj As Object = LoadOption()
            Dim defaultSet As Boolean
            Dim frmPre As option_report.frm_Assort

            If optObj Is Nothing Then
                SetReportFormat()
                optObj = LoadOption()
            End If

            frmPre = optObj
            defaultSet = frmPre.ShowAll

            '填报默认的
            Dim m As Integer
            ' Not on a Boolean yields a Boolean, which becomes -1 for True and 0 for False here,
            ' so m is nonzero exactly when ShowAll is False.
            m = Not (defaultSet)

            '显示一个进度条
            Dim frmPB As frmReportPB
            frmPB = New frmReportPB
            '规则：1、小于8位的为明细列，即不用计算总价的
            '      2、为8位或11位代码的...
            '          a、先取出8位是父节点的,
            '          b、 11位的如果没有去8位的父节点的则取他
            '          c、 8位是父节点的
            '查询基表有两个排序字段，故将需要处理的放在表A中，11放在表B中，一个select时即可排序相应
            sql = " select * from dbo.PriceAssort order by assortcode"
            If m <> 0 Then
                ' With ShowAll False, only rows where FUN_GetIsNodeForAssort returns 0 are kept,
                ' drawn from three sets. The first is codes starting 'CHNTZ' or whose length is
                ' neither 8 nor 11. The second is the other 8-character codes. The third is
                ' 11-character codes whose first 8 characters match none of those. Example: if
                ' 'ABCDEFGH' is listed, 'ABCDEFGH001' is dropped. The ORDER BY sorts the whole
                ' union.
                sql = "select * from dbo.PriceAssort where DBO.FUN_GetIsNodeForAssort(treecode)=0 and " & _
                      " (left(AssortCode,5) = 'CHNTZ' or (len(AssortCode)<>8 and len(AssortCode)<>11)) " & _
                      "union select  *  from   dbo.PriceAssort where DBO.FUN_GetIsNodeForAssort(treecode)=0 and left(AssortCode,5) <> 'CHNTZ' " & _
                      " and len(AssortCode)=8  " & _
                      "union select  *  from   dbo.PriceAssort where DBO.FUN_GetIsNodeForAssort(treecode)=0 and left(AssortCode,5) <> 'CHNTZ' " & _
                      " and len(AssortCode)=11 " & _
                      " and left(assortcode,8) not in(select  assortcode  from   dbo.PriceAssort where DBO.FUN_GetIsNodeForAssort(treecode)=0 and left(AssortCode,5) <> 'CHNTZ' " & _
                      " and len(AssortCode)=8)" & _
                      " order by assortcode"
            End If

            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)

            ' Each dt2 row becomes one detail column, and its detailcode and unit are the key for
            ' matching per-assortment detail rows below.
            sql = "exec PR_Report_AssortSelectDistinctDetail "
            dt2 = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
            frmPB.Show()

            Dim blnResult As Boolean
            Try
                '定位数据源开始的位置及“）”的行数
                Dim iBeginSheetIndex As Short
                iBeginSheetIndex = beginSheetIndex

                Dim ColCount As Integer 'cell的列数
                Dim ColCountBottom As Integer 'cell底部的列数
                Dim RowsCount As Integer 'cell的行数，同took.tables（0)中常量
                Dim RowsTitle As Integer ',从cell中读取的行数：表头，表尾所占的行数
                Dim aryCellGet() As String '获取cell表格中第一行的模写名字数组
                Dim PointCell() As Integer '定义小数点位数组
                Dim RowBeginInsert As Integer
                Dim RowBeginSource As Integer = 1 '定义数据源开始的位置
                Dim RowCountSource As Integer '定义数据源“（” ，“）”的行数
                With cell
                    ' Fills RowCountSource and ColCountBottom here, before ReportGetTableProperty
                    ' receives them.
                    .PrintGetBottomTitle(RowCountSource, ColCountBottom)
                    '添加详细组别的列，故修改模板
                    .InsertCol(4, dt2.Rows.Count - 2, 0)
                    ReportCommon.ReportGetTableProperty(cell, iBeginSheetIndex, ColCountBottom, RowCountSource, ColCount, RowsTitle, aryCellGet, PointCell, True)
                    '报表填充显示头尾信息
                    ReportCommon.ReportFillHeadBotton(_module, cell, iBeginSheetIndex, Nothing, RowsCount * ColCountBottom + 1, RowsCount * ColCountBottom + RowsTitle, RowsCount * ColCountBottom + RowsTitle + RowCountSource, (RowsCount + 1) * ColCountBottom)

                    '添加组别名称
                    .MergeCells(3, RowsTitle - 2, 3 + dt2.Rows.Count - 1, RowsTitle - 2)
                    Dim i As Integer
                    With dt2
                        For i = 0 To .Rows.Count - 1
                            cell.SetCellString(3 + i, RowsTitle - 1, 0, dt2.Rows(i).Item("name") & "(" & dt2.Rows(i).Item("unit") & ")")
                        Next
                    End With
                    .ClearArea(1, RowsTitle, ColCount, RowsTitle + RowCountSource, 0, 1)

                    ' Uses the same sizing as ReportAssortDepart: the sheet ends with all dt rows,
                    ' rounded up to a multiple of RowCountSource.
                    If dt.Rows.Count > RowCountSource Then
                        'cell表格中插入行
                        Dim m2 As Integer = dt.Rows.Count Mod RowCountSource
                        Dim n As Integer = dt.Rows.Count \ RowCountSource
                        Dim t As Integer = 0
                        If m2 = 0 Then

                            t = dt.Rows.Count - RowCountSource
                        Else
                            t = (RowCountSource * n)
                        End If
                        .InsertRow(RowsTitle + 1, t, iBeginSheetIndex)
                    End If

                    ' The progress maximum is the assortment count. When PBAdd returns True the
                    ' loop stops, leaving later rows empty while the method still returns True.
                    frmPB.setPB(dt.Rows.Count, 0)

                    Dim rowCur As DataRow
                    Dim j As Integer
                    Dim strFieldName As String
                    Dim strValue As String
                    Dim strCellText As String
                    Dim iRowSource As Integer
                    iRowSource = RowsTitle
                    '遍历工程信息表填报数据源（从第二列开始填，第一列是序号,
                    Dim newDT2 As DataTable
                    Dim strMDetailCode As String
                    Dim strCmpUnit As String
                    Dim dblOrgPrice As Double
                    Dim dblNewAccount As Double
                    Dim dblTmp As Double
                    Dim strSQL As String
                    For Each rowCur In dt.Rows
                        If frmPB.PBAdd(1) Then
                            Exit For
                        End If
                        strMDetailCode = rowCur("AssortCode")
                        ' One stored-procedure call per assortment; single quotes are doubled so
                        ' the code stays a single SQL literal.
                        strSQL = "exec PR_Report_AssortDetail_SelectALL '" & Replace(strMDetailCode, "'", "''") & "'"
                        newDT2 = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSQL).Tables(0)
                        ' iRowSource starts at RowsTitle, so the first sequence number is 1.
                        cell.SetCellDouble(1, iRowSource, 0, iRowSource - RowsTitle + 1) '序号
                        cell.SetCellString(2, iRowSource, 0, rowCur("name")) '名称

                        ' Effective price is limitprice, or price when limitprice is 0; e.g.
                        ' limitprice 0 and price 85.5 writes 85.5.
                        dblOrgPrice = rowCur("limitprice")
                        If dblOrgPrice = 0 Then dblOrgPrice = rowCur("price")
                        cell.SetCellDouble(dt2.Rows.Count + 2 + 1, iRowSource, 0, dblOrgPrice)

                        For j = 0 To dt2.Rows.Count - 1
                            '子部门为空的不赋值
                            strMDetailCode = dt2.Rows(j)("detailcode")
                            strCmpUnit = dt2.Rows(j)("unit")
                            ' Filters on both detailcode and unit, with quotes doubled for
                            ' DataView expression syntax. Only a single match is written, so zero
                            ' or several matches leave the cell blank.
                            newDT2.DefaultView.RowFilter = "detailCode = '" & Replace(strMDetailCode, "'", "''") & "' and unit='" & Replace(strCmpUnit, "'", "''") & "'"
                            If newDT2.DefaultView.Count = 1 Then
                                dblTmp = newDT2.DefaultView.Item(0)("limittotal")
                                If dblTmp = 0 Then dblTmp = newDT2.DefaultView.Item(0)("total")
                                dblNewAccount = newDT2.DefaultView.Item(0)("newamount")
                                ' Only a positive newamount is written, rounded to three decimals
                                ' by "0.000"; for example, 1.23456 becomes 1.235.
                                If dblNewAccount > 0 Then cell.SetCellDouble(3 + j, iRowSource, 0, Format(dblNewAccount, "0.000"))
                            End If
                        Next
                        iRowSource = iRowSource + 1 '设置数据源在cell中所在的行
                    Next
                End With
                blnResult = True
            Catch ex As Exception
                frmPB.Close()
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                blnResult = False
            End Try

            frmPB.Close()
            frmPB = Nothing
            Return blnResult

        Catch ex As Exception
            ' This path has no Return, so the function ends with its Boolean default, False.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _module.UnLockConnection()
        End Try
    End Function

    ''' <summary>
    ''' Returns True; this is the only class here that overrides SetReportFormat to offer the
    ''' ShowAll choice.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Opens frmAssort preset with the saved ShowAll, or unticked when none is saved, then wraps
    ''' PrintAllAssort in a new frm_Assort. The choice is kept however the dialog was closed.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim optObj As Object = LoadOption()
        Dim frmLJ As New frmAssort
        Dim newOption As Object
        With frmLJ
            If optObj Is Nothing Then
                .PrintAllAssort = False
            Else
                Dim frmPre As option_report.frm_Assort
                frmPre = optObj
                .loadSet(frmPre.ShowAll)
            End If
            .ShowDialog()
            Dim frmPre2 As New option_report.frm_Assort
            frmPre2.ShowAll = frmLJ.PrintAllAssort
            newOption = frmPre2
        End With
        frmLJ.Dispose()
        ' Saves and returns True when nothing was stored or Equals reports a difference; otherwise
        ' the function ends with its default, False.
        If optObj Is Nothing OrElse Not optObj.Equals(newOption) Then
            SaveOption(newOption)
            Return True
        End If
    End Function
End Class

''' <summary>
''' Lists labour prices from dbo.PriceManual, every code except 'A0010', splitting each price into a
''' base part and an add-on computed from dbo.pricemanulpara.
''' </summary>
Public Class ReportManul01
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.01_1、人工预算单价表(格式2)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_人工预算单价表(2007).cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            _module.LockConnection()

            '获取中间变量
            Dim sql As String
            Dim dtParam As DataTable
            ' Rows(0) and Rows(1) are read below, so this table must return at least two rows.
            sql = "select orderid ,moneyaddone,moneyaddtwo,moneyaddthree,moneyaddfour ,memo from dbo.pricemanulpara order by orderid "
            dtParam = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)


            ' Each of the four columns multiplies row 0 by row 1, and the sum is divided by 100.
            ' Example: moneyaddone 10 × 50 = 500, with the others 0, gives 5.
            Dim Fmoneyaddone As Double = dtParam.Rows(0).Item("moneyaddone") * dtParam.Rows(1).Item("moneyaddone")
            Dim Fmoneyaddtwo As Double = dtParam.Rows(0).Item("moneyaddtwo") * dtParam.Rows(1).Item("moneyaddtwo")
            Dim Fmoneyaddthree As Double = dtParam.Rows(0).Item("moneyaddthree") * dtParam.Rows(1).Item("moneyaddthree")
            Dim Fmoneyaddfour As Double = dtParam.Rows(0).Item("moneyaddfour") * dtParam.Rows(1).Item("moneyaddfour")
            Dim price As Double = (Fmoneyaddone + Fmoneyaddtwo + Fmoneyaddthree + Fmoneyaddfour) / 100

            ' Math.Round with no mode rounds midpoints to even.
            price = Math.Round(price, 2)

            '获取报表需要的数据源
            Dim sql2 As String
            Dim dt As DataTable
            ' InvariantCulture keeps a dot as the decimal separator in the SQL literal under any
            ' locale. priceFirst is price minus the add-on and Append is the add-on; e.g. price
            ' 12.5 with add-on 5 gives 7.5 and 5.
            sql2 = "select gljcode,name,price-" & price.ToString(System.Globalization.CultureInfo.InvariantCulture) & " as priceFirst, " & _
                     price.ToString(System.Globalization.CultureInfo.InvariantCulture) & " as Append, price from dbo.PriceManual where gljcode<>'A0010'"
            dt = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql2).Tables(0)
            '显示一个进度条
            Dim frmPB As frmReportPB
            frmPB = New frmReportPB
            frmPB.Show()
            frmPB.Close()

            Try
                With cell
                    .ReDraw()
                    .Refresh()
                    Dim RowsBottomTitle As Integer
                    Dim RowsCountBottomTitle As Integer
                    .PrintGetBottomTitle(RowsBottomTitle, RowsCountBottomTitle)

                    '定位数据源开始的位置及“）”的行数
                    Dim iBeginSheetIndex As Short
                    iBeginSheetIndex = beginSheetIndex

                    Dim ColCount As Integer 'cell的列数
                    Dim ColCountBottom As Integer 'cell底部的列数
                    Dim RowsCount As Integer 'cell的行数，同took.tables（0)中常量
                    Dim RowsTitle As Integer ',从cell中读取的行数：表头，表尾所占的行数
                    Dim RowBeginData As Integer '定义数据源所在的位置
                    Dim RowBeginSource As Integer '定义数据源开始的位置
                    Dim RowCountSource As Integer '定义数据源“（” ，“）”的行数
                    Dim aryCellGet() As String '获取cell表格中第一行的模写名字数组
                    Dim PointCell() As Integer '定义小数点位数组

                    '获取cell的ColCount, PointCell,aryCellGet,RowsTitle(提供表头所占的行数)=0时
                    ReportCommon.ReportGetTableProperty(cell, iBeginSheetIndex, ColCountBottom, RowCountSource, ColCount, RowsTitle, aryCellGet, PointCell, False)

                    Dim RowBeginInsert As Integer
                    RowBeginData = RowsTitle '记录所在行的初始值

                    RowBeginInsert = 1

                    '获取cell的ColCount, PointCell,aryCellGet,RowsTitle(提供表头和表尾所占的行数)：=0时，供插行时用
                    RowsTitle = 0
                    ReportCommon.ReportGetTableProperty(cell, iBeginSheetIndex, ColCountBottom, RowCountSource, ColCount, RowsTitle, aryCellGet, PointCell, True)

                    '报表填充显示头尾信息
                    ReportCommon.ReportFillHeadBotton(_module, cell, iBeginSheetIndex, dtParam.Rows(1), 1, RowsTitle, RowsTitle + RowCountSource, ColCountBottom)

                    ' Same row sizing as the other two reports.
                    If dt.Rows.Count > RowCountSource Then
                        'cell表格中插入行
                        Dim m As Integer = dt.Rows.Count Mod RowCountSource
                        Dim n As Integer = dt.Rows.Count \ RowCountSource
                        Dim t As Integer = 0
                        If m = 0 Then
                            t = dt.Rows.Count - RowCountSource
                        Else
                            t = (RowCountSource * n)
                        End If
                        .InsertRow(RowsTitle + 1, t, iBeginSheetIndex)
                    End If

                    Dim rowCur As DataRow
                    Dim j As Integer
                    Dim strFieldName As String
                    Dim strValue As Decimal
                    Dim strCellText As String
                    Dim iRowsBeginSource As Integer ',定义数据源开始时的行数
                    Dim iRowSource As Integer
                    iRowsBeginSource = RowsTitle
                    '遍历工程信息表填报数据源（从第二列开始填，第一列是序号,
                    For Each rowCur In dt.Rows
                        ' Columns are matched by the template's bracketed markers, so only markers
                        ' naming this query's columns (gljcode, name, priceFirst, Append, price)
                        ' can be filled.
                        For j = 1 To .GetCols(iBeginSheetIndex) - 1
                            If aryCellGet(1) & "" = "[1]" And j = 1 Then
                                .SetCellString(1, RowBeginData, iBeginSheetIndex, RowBeginData - iRowsBeginSource + 1)
                            ElseIf (aryCellGet(j) & "").Length > 2 Then
                                strFieldName = aryCellGet(j).Substring(1, aryCellGet(j).Length - 2)
                                '取数值，文字时赋值处理
                                If rowCur.Item(strFieldName) IsNot System.DBNull.Value Then
                                    '单元格值为数字按小数点位数处理，否则按字符处理
                                    If IsNumeric(rowCur.Item(strFieldName)) And PointCell(j) > 0 Then
                                        ' Values of 0 or less leave the cell blank, including a
                                        ' priceFirst that goes negative when price is below the
                                        ' add-on.
                                        If rowCur.Item(strFieldName) > 0 Then
                                            strValue = rowCur.Item(strFieldName)
                                            Dim strZero As String
                                            strZero = New String("0", PointCell(j))
                                            strValue = Format(strValue, "#." & strZero)
                                            .SetCellDouble(j, RowBeginData, iBeginSheetIndex, strValue)
                                        End If
                                    Else
                                        strCellText = rowCur.Item(strFieldName)
                                        .SetCellString(j, RowBeginData, iBeginSheetIndex, strCellText)
                                    End If
                                End If
                            End If
                        Next
                        RowBeginData = RowBeginData + 1 '设置需要插入下一条数据的行
                        iRowSource = iRowSource + 1 '设置数据源在cell中所在的行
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
        Finally
            _module.UnLockConnection()
        End Try
    End Function

    ''' <summary>
    ''' Returns False, like ReportAssortDepart.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property


End Class

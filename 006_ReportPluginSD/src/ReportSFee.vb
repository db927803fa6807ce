' Builds the construction-water price workbook. It makes one sheet for each sort-2 item in
' PriceMaterialDFS with a second-level tree code, and each sheet holds one eight-row block for
' each third-level child of that item. WriteWorkSheet reads the item list and grows the template
' by copying sheet 0. For each sheet it then duplicates the template block and fills the header
' cells. For each child it loads the parameters and machine list, builds a price formula as text
' and replaces the block's placeholders. The module connection stays locked for the whole run, and
' any exception shows a message box and yields False.
Imports ZalbeRex.DataAccess.PrjReport.ReportClass


Public Class ReportSFee
    Inherits ReportBase

    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.06、施工用水价格计算书"

        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_施工用水价格计算书.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try

            ' The lock is held until the outer Finally, so every query below runs on the same
            ' locked connection, including those inside the sheet loop.
            Me._module.LockConnection()

            '查询动力费
            Dim tablePower, tablePowerMain As DataTable
            Dim strSQL, strSQLInfo, strSQLMain As String

            ' Tree levels are four characters each, so LEN/4 = 2 selects the eight-character codes
            ' that the children query matches with LEFT(TreeCode, 8). Row i of this result becomes
            ' sheet i.
            Dim strSql2 As String = "SELECT * FROM PriceMaterialDFS WHERE (Sort = 2) AND (LEN(TreeCode) / 4 = 2)"
            tablePower = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSql2).Tables(0)

            strSQLInfo = "select cast(name as char(20))+'比例：' +cast(sjpercent as char(20))+'单价：'+ cast(baseandprice as varchar(20))  as SPrice  ,0 as sort,treecode  from dbo.PriceMaterialDFS where sort=2 and len(treecode)=8  union select cast(name as char(46)) +'单价：'+ cast(baseandprice as varchar(20)) as SPrice  ,1 as sort,treecode from dbo.PriceMaterialDFS where sort=2 and len(treecode)=4 order by sort,treecode "

            tablePowerMain = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSQLInfo).Tables(0)
            Dim frm As New frmReportPB
            frm.Show()
            frm.Close()
            Try
                With cell
                    .ReDraw()
                    cell.Refresh()
                    '已经有了一个（施工用水价格计算）
                    If tablePower.Rows.Count > 1 Then
                        ' The template carries one sheet. Inserting Rows.Count - 1 sheets after
                        ' beginSheetIndex gives one sheet per item, and with a single item nothing
                        ' is inserted.
                        .InsertSheet(beginSheetIndex + 1, tablePower.Rows.Count - 1)
                    End If

                    ' The memo of item C110030 becomes the caption of the first sheet. If no such
                    ' row exists, Rows(0) throws, the inner Catch shows the message and the report
                    ' returns False.
                    strSQL = "select  memo from PriceMaterialDFS where sort=2 and gljcode='C110030'"
                    Dim tableInfo As DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSQL).Tables(0)

                    .SetCellString(1, 2, beginSheetIndex, Convert.ToString(tableInfo.Rows(0).Item(0)))
                    .SetCellAlign(1, 2, beginSheetIndex, 33)

                    ' Template rows 4 to 11 form the eight-row block for one child. Block i is
                    ' later addressed as rows 4 + i*8 to 11 + i*8.
                    Dim nDataBeginRowSub As Integer = 4
                    Dim nDataEndRowSub As Integer = 11
                    Dim i, j, k As Integer
                    Dim iRowCount As System.Int16


                    Dim Sheets As Integer
                    Dim nBottomBeginRow As Short
                    Dim nBottomBeginCol As Short
                    '设置CELL的顶格式行数
                    .PrintGetBottomTitle(nBottomBeginCol, nBottomBeginRow)


                    '复制工作表
                    Sheets = 1

                    '在这里，主要是动态增加工作表的数量。
                    '依次根据sheets循环的次数，直接写工作表的标题，先不换行
                    For k = 1 To tablePower.Rows.Count - 1
                        ' Sheets 1 onward are copies of sheet 0, captioned as continuations and
                        ' labelled with their index. They are made before any placeholder is
                        ' replaced, so every copy still holds the raw template text.
                        .CopySheet(k, 0)
                        .SetCellString(1, 2, k, "续上表")
                        .SetSheetLabel(k, "施工用水价格" + k.ToString())
                    Next

                    '以下循环是循环处理工作单元

                    Dim tableInsert, tableGetInfo, tableNext As DataTable
                    Dim strQuerys As String
                    Dim nowG As String
                    Dim strPowerDetail As String
                    Dim str, strSubMainInfo, strDetail, strQuery As String
                    Dim treecode As String
                    Dim basefee, baseAndfee, baseMachinefee As Double
                    ' The sheet index equals the item's row index in tablePower, so sheet 0
                    ' carries item 0, sheet 1 carries item 1, and so on.
                    For Sheets = 0 To tablePower.Rows.Count - 1
                        strSQLMain = ""
                        .SetCurSheet(Sheets)

                        'C110030这个比较特殊
                        treecode = tablePower.Rows(Sheets).Item("treecode")
                        ' This selects the third-level children whose code starts with this
                        ' sheet's eight-character code. Doubling apostrophes keeps a code that
                        ' contains one inside the SQL literal.
                        strSql2 = "Select * from PriceMaterialDFS WHERE (Sort = 2) AND (LEN(TreeCode) / 4 = 3 ) AND LEFT(TreeCode, 8) ='" & Replace(treecode, "'", "''") & "'"
                        tableNext = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSql2).Tables(0)
                        '子基价、总基价

                        For i = 1 To tableNext.Rows.Count - 1
                            For k = nDataBeginRowSub To nDataEndRowSub
                                .InsertRow(nDataEndRowSub + k - nDataBeginRowSub + 1, 1, Sheets)
                                For j = 1 To .GetCols(Sheets) - 1
                                    '将主基价一行的数据复制到需要新增加的行上去，相当于把一级基价 或者二级基价复制一份在其他的位置
                                    .CopyRange(j, k, j, k)
                                    .Paste(j, nDataEndRowSub + k - nDataBeginRowSub + 1, 0, 1, 0)
                                Next

                            Next


                        Next


                        ' Cell (1,3) keeps a {gljcode} placeholder from the template, and
                        ' replacing it in place keeps the surrounding text. Cell (3,3) then gets
                        ' the item name, and the bottom-right cell gets the item's total price
                        ' rounded to three decimals.
                        strSQL = .GetCellString(1, 3, Sheets)
                        strSQL = strSQL.Replace("{gljcode}", tablePower.Rows(Sheets).Item("gljcode")) & ""
                        .SetCellString(1, 3, Sheets, strSQL)
                        .SetCellString(3, 3, Sheets, tablePower.Rows(Sheets).Item("name") & "")
                        .SetCellString(.GetCols(Sheets) - 1, .GetRows(Sheets) - 1, Sheets, Math.Round(CType(tablePower.Rows(Sheets).Item("baseAndprice"), Double), 3))
                        For i = 0 To tableNext.Rows.Count - 1
                            nowG = tableNext.Rows(i).Item("gljcode")
                            ' Parameter rows for this child, in FldEle_ID order, feed both the
                            ' formula slots and the cells that name a parameter.
                            strPowerDetail = "Select *  FROM PriceMaterialDFSParMain  WHERE sort = 2 and gljcode='" & Replace(nowG, "'", "''") & "' ORDER BY FldEle_ID "

                            tableGetInfo = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strPowerDetail).Tables(0)

                            tableInsert = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, String.Format("Execute GS_DFS_selectMachine {0},'{1}'", ZalbeRex.[Static].DFSMachine.SB, Replace(nowG, "'", "''"))).Tables(0)
                            strQuery = ""
                            '显示台班
                            basefee = tableNext.Rows(i).Item("baseprice")
                            baseAndfee = tableNext.Rows(i).Item("baseAndprice")
                            baseMachinefee = tableNext.Rows(i).Item("price")

                            If tableInsert.Rows.Count > 0 Then
                                For j = 0 To tableInsert.Rows.Count - 1
                                    ' Each returned machine adds its name, its count and 台, with
                                    ' six spaces between entries. Removing ".000" trims a
                                    ' whole-number count, so "2.000" becomes "2".
                                    strQuery = strQuery & CStr(tableInsert.Rows(j).Item("name")) & " " & CStr(tableInsert.Rows(j).Item("number")).Replace(".000", "") & "台" & "      "

                                Next

                            End If
                            Dim bengfee, Num, kFactor As String '基价中的变量
                            Dim maintenancefee As String
                            Dim repairfee As String '台班的修理费
                            Dim waterfee As String '台班的水费
                            Dim unitnum As Double '台班的单位 1 和8小时
                            Dim strValueSql As String '取得单位的SQL
                            Dim baseandprice As String
                            Dim table As DataTable
                            ' These are reset for each child, so a parameter missing from this
                            ' child's rows leaves an empty slot in the formula rather than the
                            ' previous child's value.
                            bengfee = ""
                            Num = ""
                            kFactor = ""
                            maintenancefee = ""
                            repairfee = ""
                            baseandprice = ""
                            waterfee = ""

                            ' Each parameter row goes to a formula slot by its trimmed
                            ' FldEle_Spell, with FldEle_Num first rounded to three decimals.
                            ' Unknown spells are ignored, and a repeated spell keeps the last
                            ' value. The _WaterLostNum value fills maintenancefee, which the
                            ' formula uses as the loss percentage.
                            For k = 0 To tableGetInfo.Rows.Count - 1

                                strSubMainInfo = tableGetInfo.Rows(k).Item("FldEle_Spell")

                                strDetail = Math.Round(CType(tableGetInfo.Rows(k).Item("FldEle_Num"), Double), 3)
                                If strSubMainInfo.Trim().Equals("_BengMachineFee") Then
                                    bengfee = strDetail
                                ElseIf strSubMainInfo.Trim().Equals("_BengNum") Then
                                    Num = strDetail
                                ElseIf strSubMainInfo.Trim().Equals("_K") Then
                                    kFactor = strDetail
                                ElseIf strSubMainInfo.Trim().Equals("_WaterLostNum") Then
                                    maintenancefee = strDetail
                                ElseIf strSubMainInfo.Trim().Equals("_MachineRepareFee") Then
                                    repairfee = strDetail
                                ElseIf strSubMainInfo.Trim().Equals("_WaterFee") Then
                                    waterfee = strDetail
                                End If
                            Next
                            '如果是C110030项目节能单位为8，其计算过程 与DFS计算过程也相同
                            strValueSql = "select top 1 case unit when '台班' then 8 else 1 end as unitnum  from dbo.PriceMaterialDFSMachine where sort=1 and gljcode like 'C110030%' "
                            unitnum = CommonCSharp.[Function].ToDouble(VbLibrary.DataLayer.SqlHelper.ExecuteScalar(Me._module.Connection, CommandType.Text, strValueSql), 1, False)
                            If unitnum = 8 Then '代表为台班，计算方法另外算
                                ' The formula is display text and is never evaluated. Example:
                                ' bengfee 120, Num 2, kFactor 0.8, maintenancefee 10 and repairfee
                                ' 0.5 with unitnum 8 give "(120÷(2×8×0.8))÷(1-10%)+0.5". With
                                ' unitnum 1 the ×8 factor is left out.
                                baseandprice = "(" & bengfee & "÷(" & Num & "×" & unitnum.ToString & "×" & kFactor & "))÷(1-" & maintenancefee & "%)+" & repairfee
                            Else
                                '计算最后的总价
                                baseandprice = "(" & bengfee & "÷(" & Num & "×" & kFactor & "))÷(1-" & maintenancefee & "%)+" & repairfee
                            End If

                            ' A zero base price adds no term. Otherwise it is appended rounded to
                            ' three decimals, for example "+0.35".
                            If basefee <> 0 Then
                                baseandprice = baseandprice & "+" & Math.Round(basefee, 3)
                            End If


                            ' This collects the weighted-sum text for the sheet's bottom row.
                            ' Example: children with totals 1.234 at 60% and 2.5 at 40% give
                            ' "1.234×60% +2.5×40% +", and the last "+" is removed after the loop.
                            strSQLMain = strSQLMain & Math.Round(baseAndfee, 3) & "×" & tableNext.Rows(i).Item("sjpercent") & "% +"

                            '注：要多加几行。具体行数为tableNext的行数
                            ' 到这一步完后，其他的行数仍在 也不会改变的,准备开始往单元格中填写数据。
                            '这一步流程主要是将数据填写到单元格上，创建的时候，在程序中有的直接写入，有的要以根据相应的数值进行计算获取得到。

                            '对有明细的工作表进行重新写，主要是写单元值
                            For iRow As Integer = nDataBeginRowSub + i * (nDataEndRowSub - nDataBeginRowSub + 1) To nDataEndRowSub + i * (nDataEndRowSub - nDataBeginRowSub + 1)
                                For iCol As Integer = 1 To .GetCols(Sheets) - 1
                                    ' Each cell is read before this pass writes to it, so
                                    ' placeholders are matched against template text. The first
                                    ' matching case wins, and a {Machine} tag may sit inside
                                    ' longer text.
                                    str = .GetCellString(iCol, iRow, Sheets)
                                    If str.Trim() = "{subSystem}" Then
                                        '总基价
                                        .SetCellString(iCol, iRow, Sheets, " " & tableNext.Rows(i).Item("name") & ":" & tableNext.Rows(i).Item("sjpercent") & "%")
                                    ElseIf str.Trim() = "{BasePrice}" Then
                                        '1级基价
                                        .SetCellString(iCol, iRow, Sheets, Math.Round(basefee, 3))
                                    ElseIf str.Trim() = "{BaseAndPrice}" Then
                                        '2级基价
                                        .SetCellString(iCol, iRow, Sheets, Math.Round(baseAndfee, 3))
                                    ElseIf str.Trim().Equals("{F_BaseAndPrice}") Then
                                        '2级基价组成{F_BaseAndPrice}
                                        .SetCellString(iCol, iRow, Sheets, baseandprice)
                                    ElseIf (str.IndexOf("{Machine}") >= 0) Then
                                        '台班 描述group by
                                        .SetCellString(iCol, iRow, Sheets, str.Replace("{Machine}", strQuery))
                                    End If

                                    ' Any cell whose text, with braces removed, equals a
                                    ' parameter's FldEle_Spell gets that parameter's FldEle_Num
                                    ' with two decimals. The first matching parameter row is used.
                                    Dim tempPosi As Integer
                                    tempPosi = -1
                                    For m As Integer = 0 To tableGetInfo.Rows.Count - 1
                                        strSubMainInfo = tableGetInfo.Rows(m).Item("FldEle_Spell")
                                        If strSubMainInfo.Trim() = str.Replace("{", "").Replace("}", "").Trim() Then
                                            tempPosi = m
                                            Exit For
                                        End If
                                    Next
                                    If tempPosi <> -1 Then
                                        '给明细数值进行赋值
                                        .SetCellString(iCol, iRow, Sheets, Format(tableGetInfo.Rows(tempPosi).Item("FldEle_Num"), "0.00"))

                                    End If
                                Next
                            Next
                            ' No Return runs on success, so the function result is this variable.
                            ' It becomes True once any child block is written and stays False, the
                            ' default, when no sheet has children.
                            WriteWorkSheet = True

                        Next

                        ' Drops the trailing "+" left by the last term. With no sub-systems the
                        ' string is empty and stays so.
                        If strSQLMain.Length > 0 Then strSQLMain = strSQLMain.Remove(strSQLMain.Length - 1, 1)
                        ' The weighted-sum text goes to column 2 of the sheet's last row, in the
                        ' same row as the total written earlier in the last column.
                        .SetCellString(2, .GetRows(Sheets) - 1, Sheets, strSQLMain)

                    Next

                End With

            Catch ex As Exception
                ' This catches failures while writing sheets; the outer Finally still unlocks the
                ' connection.
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        Catch ex As Exception
            ' This catches failures in the queries made before the sheet work starts.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            Me._module.UnLockConnection()
        End Try
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

End Class

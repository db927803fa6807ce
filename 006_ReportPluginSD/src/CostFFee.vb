Imports VbLibrary.DataLayer
Imports CommonCSharp.[Function]
Imports ZalbeRex.Static

''' <summary>
''' Builds a multi-sheet report from the sort-3 rows of PriceMaterialDFS. Each second-level tree
''' code gets its own sheet, and each third-level row under it gets its own copy of an 8-row
''' template block. Placeholders in each block are replaced with the row's share, price, machine
''' list, parameter values and a formula written out as text.
''' </summary>
Public Class ReportFFee
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase


    ''' <summary>
    ''' The module passed to the base is the one whose connection `_module` locks, queries and
    ''' unlocks in WriteWorkSheet.
    ''' </summary>
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    ''' <summary>
    ''' Title string for this report. It carries the same "3、" prefix as the category returned
    ''' below.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.07、施工用风价格计算书"

        End Get
    End Property


    ''' <summary>
    ''' ReportDFee returns the same category string, so both reports share one group name.
    ''' </summary>
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    ''' <summary>
    ''' Name of the cell-control template. Its cells hold the placeholders that WriteWorkSheet looks
    ''' for, such as {gljcode}, {subSystem}, {Price}, {F_Price} and {Machine}.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_施工用风价格计算书.cll"

        End Get
    End Property

    ''' <summary>
    ''' Writes every sheet in one pass over a single locked connection. First it inserts one sheet
    ''' per second-level row and copies sheet 0 into each. Then, for each sheet, it grows the 8-row
    ''' block once per third-level row and fills the blocks in index order. The result is the final
    ''' value of CreateReportFormulaTable.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        ' Starts as False (the default Boolean). It becomes True only inside the sub-row loop, and
        ' either catch block sets it back to False.
        Dim CreateReportFormulaTable As Boolean
        Try
            ' Every query below passes `_module.Connection`, so they all run while this lock is
            ' held.
            _module.LockConnection()
            ' Tree codes use 4 characters per level, so level 2 is selected by length.
            Dim strSQLs As String = "SELECT * FROM PriceMaterialDFS WHERE (Sort = 3) AND (LEN(TreeCode) / 4 = 2)"
            ' Row m of this table drives sheet m. Its treecode selects the sub-rows, and its
            ' gljcode, name and price fill the sheet header and the bottom-right cell.
            Dim table As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSQLs).Tables(0)

            Dim sql1 As String = "select cast(name as char(20))+'比例：' +cast(sjpercent as char(20))+'单价：'+ cast(Price as varchar(20))  as SPrice  ,0 as sort,treecode  from dbo.PriceMaterialDFS where sort=3 and len(treecode)=8  union select cast(name as char(46)) +'单价：'+ cast(price as varchar(20)) as SPrice  ,1 as sort,treecode from dbo.PriceMaterialDFS where sort=3 and len(treecode)=4 order by sort,treecode "
            Dim firstlevel As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql1).Tables(0)
            Dim frmPB As New frmReportPB()
            frmPB.Show()
            frmPB.Close()

            Try
                ' All the cell-control calls below act on `cell`. Most of them take an explicit
                ' sheet index.
                With cell
                    '插入表页
                    If table.Rows.Count > 1 Then
                        ' One sheet per second-level row. Nothing is inserted for zero or one row.
                        .InsertSheet(beginSheetIndex + 1, table.Rows.Count - 1)
                    End If

                    Dim sql3 As String = "select  memo from PriceMaterialDFS where sort=3 and gljcode='C110020'"
                    Dim tt As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql3).Tables(0)
                    .SetCellString(1, 2, beginSheetIndex, Convert.ToString(tt.Rows(0)(0)))
                    .SetCellAlign(1, 2, beginSheetIndex, 33)

                    ' rowBegin and rowCount are the first and last template rows of one block, not
                    ' a start and a length. A block is rowCount - rowBegin + 1 = 11 - 4 + 1 = 8
                    ' rows.
                    Dim rowBegin As Integer = 4
                    Dim rowCount As Integer = 11
                    Dim mod1 As Integer = 1

                    Dim bottomTitleBegin As Short
                    Dim bottomTitleEnd As Short
                    ''定义当前表，下表变量
                    Dim m As Integer
                    .PrintGetBottomTitle(bottomTitleBegin, bottomTitleEnd)

                    Dim i As Integer


                    ' Starts at 1 because sheet 0 is the template itself. With 3 second-level
                    ' rows, sheets 1 and 2 are copied from sheet 0 and labelled with suffixes 1
                    ' and 2.
                    For i = 1 To table.Rows.Count - 1
                        ' Copies template sheet 0 after its memo is set, so each copy keeps the
                        ' placeholders and the 8-row block but then gets "续上表" in place of the
                        ' memo.
                        .CopySheet(i, 0)
                        .SetCellString(1, 2, i, "续上表")
                        .SetSheetLabel(i, "施工用风价格" + i.ToString())
                    Next

                    Dim breakstr As String

                    ' Sheet m uses table row m, so the sheet order follows the row order the first
                    ' query returns.
                    For m = 0 To table.Rows.Count - 1
                        breakstr = ""
                        ' Makes sheet m current. CopyRange and Paste below take no sheet argument,
                        ' so they work on whichever sheet this call selects.
                        .SetCurSheet(m)
                        ' A second-level code is 8 characters long. The sub-row query compares it
                        ' with the first 8 characters of each third-level code.
                        Dim firstlevelCode As String = CStr(table.Rows(m)("treecode"))
                        ' Third-level rows under this sheet's code, matched on their first 8
                        ' characters. Quotes are doubled to keep the literal intact.
                        Dim strSQL As String = "Select * from PriceMaterialDFS WHERE (Sort = 3) AND (LEN(TreeCode) / 4 = 3 ) AND LEFT(TreeCode, 8) ='" + firstlevelCode.Replace("'", "''") + "'"
                        Dim tableAll As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSQL).Tables(0)
                        Dim i2 As Integer
                        ' Starts at 1 because the template already has one block for the first
                        ' sub-row. With 3 sub-rows, 2 extra blocks are inserted. With 0 or 1
                        ' sub-rows, the sheet keeps its single template block.
                        For i2 = 1 To tableAll.Rows.Count - 1
                            Dim k1, k2 As Integer
                            ' Row k1 of the template block maps to row rowCount + k1 - rowBegin +
                            ' 1. For example, k1 = 4 goes to row 12 and k1 = 11 goes to row 19,
                            ' directly under the first block.
                            For k1 = rowBegin To rowCount
                                ' Each extra sub-row gets a fresh copy of template rows 4..11,
                                ' inserted at rows 12..19 below the first block. Later copies push
                                ' earlier copies down, so block d spans rows 4+8d to 11+8d.
                                .InsertRow(rowCount + k1 - rowBegin + 1, 1, m)
                                ' Copies columns 1 through the last column one cell at a time.
                                ' Column 0 of the inserted rows is not copied.
                                For k2 = 1 To .GetCols(m) - 1
                                    .CopyRange(k2, k1, k2, k1)
                                    .Paste(k2, rowCount + k1 - rowBegin + 1, 0, 1, 0)
                                Next
                            Next
                        Next
                        ' The header template in cell (1,3) carries a {gljcode} placeholder.
                        Dim sJE As String = .GetCellString(1, 3, m)
                        ' The & "" makes sJE a string even if the gljcode cast yields an empty
                        ' value. Cell (3,3) then gets the second-level name the same way.
                        sJE = sJE.Replace("{gljcode}", CStr(table.Rows(m)("gljcode"))) & ""
                        .SetCellString(1, 3, m, sJE)
                        .SetCellString(3, 3, m, (table.Rows(m)("name") & ""))
                        ' The first-level price, rounded to 3 places, goes into the bottom-right
                        ' cell.
                        .SetCellString(.GetCols(m) - 1, .GetRows(m) - 1, m, Math.Round(CDbl(table.Rows(m)("price")), 3))


                        Dim dbindex1 As Integer
                        ' dbindex1 counts up from 0, so sub-row 0 fills the original template
                        ' block and sub-row n fills the n-th inserted block. This matches the row
                        ' ranges computed further down.
                        For dbindex1 = 0 To tableAll.Rows.Count - 1
                            Dim _gljcode As String = CStr(tableAll.Rows(dbindex1)("gljcode"))
                            ' These are the per-sub-row parameters, keyed by gljcode. The switch
                            ' below keeps the last row for a repeated spell, but the cell lookup
                            ' further down stops at the first match, so FldEle_ID order decides
                            ' which value each path uses.
                            Dim sql4 As String = "Select *  FROM PriceMaterialDFSParMain  WHERE sort = 3 and gljcode='" + _gljcode.Replace("'", "''") + "' ORDER BY FldEle_ID "
                            Dim FldEleTable As DataTable
                            FldEleTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql4).Tables(0)

                            ' The same stored procedure is called twice: with DFSMachine.SB for
                            ' the first table and DFSMachine.KYJ for the second. Each result must
                            ' have name and number columns.
                            Dim tableboilerMachine As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, String.Format("Execute GS_DFS_selectMachine {0},'{1}'", DFSMachine.SB, _gljcode.Replace("'", "''"))).Tables(0)
                            Dim TableMachine As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, String.Format("Execute GS_DFS_selectMachine {0},'{1}'", DFSMachine.KYJ, _gljcode.Replace("'", "''"))).Tables(0)
                            Dim MachineName As String = ""

                            Dim k1 As Integer

                            ' When both machine tables are empty, MachineName stays "" and any
                            ' {Machine} placeholder is replaced with nothing.
                            If TableMachine.Rows.Count > 0 Then
                                For k1 = 0 To TableMachine.Rows.Count - 1
                                    ' Strips ".000" so "2.000" shows as "2", while "2.500" stays
                                    ' as is. KYJ machines are listed before SB machines.
                                    MachineName = MachineName & CStr(TableMachine.Rows(k1)("name")) & " " & CStr(TableMachine.Rows(k1)("number")).Replace(".000", "") & "台     "
                                Next
                            End If

                            If tableboilerMachine.Rows.Count > 0 Then
                                For k1 = 0 To tableboilerMachine.Rows.Count - 1
                                    ' Each SB entry is built the same way as a KYJ entry, but with
                                    ' a different run of trailing spaces after 台.
                                    MachineName = MachineName & CStr(tableboilerMachine.Rows(k1)("name")) & " " & CStr(tableboilerMachine.Rows(k1)("number")).Replace(".000", "") & "台      "
                                Next
                            End If

                            ' All of these start empty. A parameter that is missing from
                            ' FldEleTable therefore leaves an empty operand in FormulaFPrice, for
                            ' example "((+20)÷...)".
                            Dim ySpell As String = ""
                            Dim MachineNum As String = ""
                            Dim K As String = ""
                            Dim XSpell As String = ""
                            Dim machinePriceKw As String = ""
                            Dim WindForCoolfee As String = ""
                            Dim WindmachineRepare As String = ""
                            Dim FormulaFPrice As String = ""
                            Dim Price As Object = ""
                            Dim FldEle_Spell As String
                            For k1 = 0 To FldEleTable.Rows.Count - 1
                                ' FldEle_Num is rounded before the switch, so every captured value
                                ' is text with at most 3 decimals. For example, 0.12345 becomes
                                ' "0.123".
                                FldEle_Spell = FldEleTable.Rows(k1)("FldEle_Spell")
                                ' Values are rounded to 3 places and kept as text. Spells not
                                ' listed below are ignored, and a repeated spell keeps its last
                                ' value.
                                Dim FldEle_Num As String = Math.Round(CDbl(FldEleTable.Rows(k1)("FldEle_Num")), 3)
                                If FldEle_Spell.Trim.Equals("_WindMachinefee") Then
                                    ySpell = FldEle_Num
                                ElseIf FldEle_Spell.Trim.Equals("_WindWaterMachineFee") Then
                                    machinePriceKw = FldEle_Num
                                ElseIf FldEle_Spell.Trim.Equals("_WindMachineNum") Then
                                    MachineNum = FldEle_Num
                                ElseIf FldEle_Spell.Trim.Equals("_K") Then
                                    K = FldEle_Num
                                ElseIf FldEle_Spell.Trim.Equals("_WindLost") Then
                                    XSpell = FldEle_Num
                                ElseIf FldEle_Spell.Trim.Equals("_WindForCoolfee") Then
                                    WindForCoolfee = FldEle_Num
                                ElseIf FldEle_Spell.Trim.Equals("_WindmachineRepare") Then
                                    WindmachineRepare = FldEle_Num
                                ElseIf FldEle_Spell.Trim.Equals("_WindFee") Then
                                    Price = FldEle_Num
                                End If
                            Next
                            ' Yields 8 when the first sort-2 machine row's unit is 台班, else 1.
                            Dim DanweiSql As String = "select top 1 case unit when '台班' then 8 else 1 end as unitnum  from dbo.PriceMaterialDFSMachine where sort=2 "
                            Dim DanweiNum As Double = ToDouble(SqlHelper.ExecuteScalar(_module.Connection, CommandType.Text, DanweiSql), 1, False)
                            ' With a 台班 unit the divisor gains ×8. Inputs 100, 20, 2, 0.7, 10,
                            ' 0.01, 0.02 give "((100+20)÷(2×60×8×0.7))÷(1-10%)+0.01+0.02".
                            If DanweiNum = 8 Then
                                FormulaFPrice = "((" & ySpell & "+" & machinePriceKw & ")÷(" & _
                                MachineNum & "×60×8×" & K & "))÷(1-" & XSpell & "%)+" & WindForCoolfee & "+" & WindmachineRepare
                            Else
                                ' Without the 台班 unit, the ×8 factor is left out. The same inputs
                                ' give "((100+20)÷(2×60×0.7))÷(1-10%)+0.01+0.02".
                                FormulaFPrice = "((" & ySpell & "+" & machinePriceKw & ")÷(" & _
                                MachineNum & "×60×" & K & "))÷(1-" & XSpell & "%)+" & WindForCoolfee & "+" & WindmachineRepare

                            End If

                            ' Price is this sub-row's _WindFee, weighted by its share sjpercent.
                            ' The joined terms go into column 2 of the sheet's last row.
                            breakstr = breakstr & (Price & "×" & tableAll.Rows(dbindex1)("sjpercent") & "% +")
                            Dim j1, k2 As Integer
                            ' Row range of sub-row dbindex1's block. With rowBegin 4 and rowCount
                            ' 11, index 2 covers rows 20..27.
                            For j1 = rowBegin + dbindex1 * (rowCount - rowBegin + 1) To rowCount + dbindex1 * (rowCount - rowBegin + 1)
                                ' Scans columns 1 to the last column of each block row. Column 0
                                ' is neither copied nor filled.
                                For k2 = 1 To .GetCols(m) - 1
                                    Dim sLine As String = .GetCellString(k2, j1, m)
                                    ' Placeholders are compared after trimming, so a cell holding
                                    ' " {subSystem} " still matches. The share is written as "
                                    ' name:percent%".
                                    If sLine.Trim = "{subSystem}" Then
                                        .SetCellString(k2, j1, m, " " & tableAll.Rows(dbindex1)("name") & ":" & tableAll.Rows(dbindex1)("sjpercent") & "%")
                                    ElseIf sLine.Trim = "{Price}" Then
                                        ' This is the sub-row's own Price column rounded to 3
                                        ' places. It is separate from the _WindFee value that
                                        ' feeds breakstr.
                                        .SetCellString(k2, j1, m, Math.Round(CDbl(tableAll.Rows(dbindex1)("Price")), 3))
                                    ElseIf sLine.Trim.Equals("{F_Price}") Then
                                        .SetCellString(k2, j1, m, FormulaFPrice)
                                    Else
                                        ' Only {Machine} is replaced inside surrounding text. The
                                        ' other placeholders must fill the whole cell.
                                        If sLine.IndexOf("{Machine}") >= 0 Then
                                            .SetCellString(k2, j1, m, sLine.Replace("{Machine}", MachineName))
                                        End If
                                    End If
                                    ' jj stays -1 when no parameter spell matches the cell.
                                    ' Because the loop stops at the first match, an earlier
                                    ' FldEle_ID wins over a later one.
                                    Dim jj As Integer = -1
                                    Dim jaa As Integer
                                    For jaa = 0 To FldEleTable.Rows.Count - 1
                                        Dim FldEle_SpellJ As String = FldEleTable.Rows(jaa)("FldEle_Spell")
                                        ' sLine is the text read before the placeholder branches
                                        ' above. A cell whose text, without braces, equals a
                                        ' parameter spell is overwritten with that value at two
                                        ' decimals.
                                        If FldEle_SpellJ.Trim = sLine.Replace("{", "").Replace("}", "").Trim Then
                                            jj = jaa
                                            Exit For
                                        End If
                                    Next
                                    If jj <> -1 Then
                                        ' The value is formatted to two decimals, while the switch
                                        ' above rounds to three. If a cell matches both a
                                        ' placeholder branch and a spell, the parameter value
                                        ' written here is the one that remains.
                                        .SetCellString(k2, j1, m, Format(FldEleTable.Rows(jj)("FldEle_Num"), "0.00"))

                                    End If
                                Next
                            Next
                            ' Set only after a sub-row has been written, so a run with no
                            ' third-level rows returns False.
                            CreateReportFormulaTable = True
                        Next
                        ' Drops the trailing '+' left by the last term, e.g. "0.15×60% +0.18×40%
                        ' +" becomes "0.15×60% +0.18×40% ".
                        If breakstr.Length > 0 Then breakstr = breakstr.Remove(breakstr.Length - 1, 1)
                        ' Column 2 of the last row is the same row whose last column holds the
                        ' first-level price. When a sheet has no sub-rows, this cell is set to "".
                        .SetCellString(2, .GetRows(m) - 1, m, breakstr)

                    Next
                End With
            Catch ex As Exception
                ' Any error, including a missing memo row at tt.Rows(0), is shown and ends the
                ' report with False.
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Reached for failures after the first queries, while filling the sheets. The
                ' result is False no matter how far the sheets got.
                CreateReportFormulaTable = False
            End Try
        Catch ex As Exception
            ' Catches failures in the first two queries and in showing the progress form, which
            ' happen before the inner Try.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            CreateReportFormulaTable = False
        Finally
            ' Runs on every exit path, so the lock taken at the start is always released.
            _module.UnLockConnection()
        End Try

        ' Assigning to the function name sets the return value. It is always the flag from the
        ' paths above.
        WriteWorkSheet = CreateReportFormulaTable
    End Function

    ''' <summary>
    ''' Returns False for this report. ReportDFee overrides it the same way.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

End Class

''' <summary>
''' Fills a single-sheet report from the sort-0 parameter rows. It builds three formula strings as
''' text: the grid price, the generator price and their weighted mix. It then replaces the formula
''' placeholders and bare parameter cells across the sheet, and finally writes a memo and up to
''' seven base-price lines.
''' </summary>
Public Class ReportDFee
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase


    ''' <summary>
    ''' Uses the same base constructor as ReportFFee. `_module` supplies the connection used in
    ''' WriteWorkSheet.
    ''' </summary>
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    ''' <summary>
    ''' Title string for this report. It shares the category string below with ReportFFee.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.05、施工用电价格计算书"

        End Get
    End Property


    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    ''' <summary>
    ''' Template file whose cells hold {F_DnetFee}, {F_EngineDfee}, {F_DFeeAll} and parameter-spell
    ''' placeholders.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_施工用电价格计算书.cll"

        End Get
    End Property

    ''' <summary>
    ''' Unlike ReportFFee, no sheets are inserted or copied. All parameters are read once, the
    ''' formulas are assembled before the sheet is touched, and then the sheet at beginSheetIndex is
    ''' scanned cell by cell. Success depends only on reaching the end of the With block without an
    ''' exception.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim CreateReportFormulaTable As Boolean
        Try
            _module.LockConnection()
            ' One parameter set covers the whole report. The same table is used both to fill the
            ' formula operands and to look up bare spell cells during the scan.
            Dim strSQL As String = "SELECT * FROM PriceMaterialDFSParMain  WHERE sort = 0  ORDER BY FldEle_ID "
            Dim table As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, strSQL).Tables(0)
            Dim frmPB As New frmReportPB()
            frmPB.Show()
            frmPB.Close()

            Try
                Dim FJGFeeFormula As String = ""
                Dim FormularDFee As String = ""
                Dim ExternDFee As String = ""
                ' Stays 0 when no _baseDFee row exists. It is read again only in the base-price
                ' listing check.
                Dim Price As Double = 0
                ' Each of _9 to _23 receives one spell's rounded value in the switch below. Any
                ' that find no matching spell stay "" and leave empty operands in the formula
                ' text.
                Dim _9 As String = ""
                Dim _10 As String = ""
                Dim _11 As String = ""
                Dim _12 As String = ""
                Dim _13 As String = ""
                Dim _14 As String = ""
                Dim _15 As String = ""
                Dim _16 As String = ""
                Dim _17 As String = ""
                Dim _18 As String = ""
                Dim _19 As String = ""
                Dim _20 As String = ""
                Dim _21 As String = ""
                Dim _22 As String = ""
                Dim _23 As String = ""


                Dim rowIndex As Integer
                ' When a spell repeats, the later row overwrites the earlier one. The cell lookup
                ' during the scan instead uses the first matching row.
                For rowIndex = 0 To table.Rows.Count - 1
                    Dim FldEle_Spell As String = table.Rows(rowIndex)("FldEle_Spell")
                    ' _9.._23 hold values rounded to 3 places as text. Price keeps the unrounded
                    ' base fee.
                    Dim FldEle_Num As String = Math.Round(CType(table.Rows(rowIndex)("FldEle_Num"), Double), 3)
                    If FldEle_Spell.Trim.Equals("_baseDFee") Then
                        ' The raw field is converted to Double without rounding. _9 keeps the
                        ' rounded text for the formula.
                        Price = table.Rows(rowIndex)("FldEle_Num")
                        _9 = FldEle_Num
                    ElseIf FldEle_Spell.Trim.Equals("_DnetFeeNum") Then
                        _14 = FldEle_Num
                    ElseIf FldEle_Spell.Trim.Equals("_EngineDFeeNum") Then
                        _15 = FldEle_Num
                    ElseIf FldEle_Spell.Trim.Equals("_DnetFee") Then
                        _13 = FldEle_Num
                    ElseIf FldEle_Spell.Trim.Equals("_EngineDfee") Then
                        _10 = FldEle_Num
                    ElseIf FldEle_Spell.Trim.Equals("_HighpressLineLost") Then
                        _12 = FldEle_Num
                    ElseIf FldEle_Spell.Trim.Equals("_Change35KVLost") Then
                        _11 = FldEle_Num
                    ElseIf FldEle_Spell.Trim.Equals("_RepareFeeWithoutChanged") Then
                        _23 = FldEle_Num
                    ElseIf FldEle_Spell.Trim.Equals("_FactoryUsedNum") Then
                        _17 = FldEle_Num
                    ElseIf FldEle_Spell.Trim.Equals("_ChangeLost") Then
                        _19 = FldEle_Num
                    ElseIf FldEle_Spell.Trim.Equals("_RepareFeeWithChanged") Then
                        _21 = FldEle_Num
                    ElseIf FldEle_Spell.Trim.Equals("_K") Then
                        _20 = FldEle_Num

                    ElseIf FldEle_Spell.Trim.Equals("_DfeeforCooling") Then
                        _22 = FldEle_Num

                    ElseIf FldEle_Spell.Trim.Equals("_EngineTotalFee") Then
                        _16 = FldEle_Num

                    ElseIf FldEle_Spell.Trim.Equals("_EngineSelfNumber") Then
                        _18 = FldEle_Num

                    End If

                Next
                ' Same unit test as in ReportFFee, but it reads the sort-0 machine rows.
                Dim DanweiSql As String = "select top 1 case unit when '台班' then 8 else 1 end as unitnum  from dbo.PriceMaterialDFSMachine where sort=0 "
                Dim DanweiNum As Double = ToDouble(SqlHelper.ExecuteScalar(_module.Connection, CommandType.Text, DanweiSql), 1, False)

                ' Grid price grossed up for line and transformer losses plus repair. 0.5, 5, 3,
                ' 0.02 give "0.5÷((1-5%)×(1-3%))+0.02".
                FormularDFee = _9 + "÷((1-" + _12 + "%)×(1-" + _11 + "%))+" + _23
                If DanweiNum = 8 Then
                    ' DanweiNum.ToString writes "8" into the text. Inputs 1000, 2, 0.8, 5, 3, 0.1,
                    ' 0.05 give "1000÷(2×0.8×8×(1-5%)×(1-3%))+0.1+0.05".
                    FJGFeeFormula = _16 + "÷(" + _18 + "×" + _20 + "×" + DanweiNum.ToString + "×(1-" + _17 + "%)×(1-" + _19 + "%))+" + _22 + "+" + _21
                Else
                    ' Without the unit factor, the same inputs give
                    ' "1000÷(2×0.8×(1-5%)×(1-3%))+0.1+0.05".
                    FJGFeeFormula = _16 + "÷(" + _18 + "×" + _20 + "×(1-" + _17 + "%)×(1-" + _19 + "%))+" + _22 + "+" + _21

                End If

                ' Weighted mix of grid and generator prices by their shares, e.g. "0.6×80%
                ' +1.2×20%".
                ExternDFee = _13 + "×" + _14 + "% +" + _10 + "×" + _15 + "%"

                ' A self-generation count that rounds to "0" blanks the generator formula. An
                ' absent count is "" and leaves the formula with an empty operand.
                If _18.Equals("0") Then
                    FJGFeeFormula = ""
                End If


                With cell
                    ' The control is redrawn and refreshed before its sheet size is read.
                    .ReDraw()
                    .Refresh()
                    ' Only this one sheet is scanned and filled. The placeholders must therefore
                    ' sit on the sheet at beginSheetIndex.
                    Dim sheetIndex As Short = beginSheetIndex
                    Dim bottomTitleBegin As Short
                    Dim bottomTitleEnd As Short
                    Dim curRow As Integer
                    Dim nextRow As Integer
                    Dim maxRow As Integer
                    Dim maxCol As Integer

                    .PrintGetBottomTitle(bottomTitleBegin, bottomTitleEnd)
                    ' The size is read once before the scan. Writing cells does not change the
                    ' loop bounds.
                    maxRow = .GetRows(sheetIndex)
                    maxCol = .GetCols(sheetIndex)
                    ' nextRow walks the columns. Row and column 0 are not scanned.
                    For curRow = 1 To maxRow - 1
                        For nextRow = 1 To maxCol - 1
                            ' sVal is read once per cell. The parameter lookup below compares
                            ' against this original text, not against any formula just written
                            ' into the cell.
                            Dim sVal As String = .GetCellString(nextRow, curRow, sheetIndex)
                            ' index stays -1 when no spell matches, and then the cell is left as
                            ' the formula branch made it.
                            Dim index As Integer = -1
                            If sVal.Trim.Equals("{F_DnetFee}") Then
                                .SetCellString(nextRow, curRow, sheetIndex, FormularDFee)
                            ElseIf sVal.Trim.Equals("{F_EngineDfee}") Then
                                .SetCellString(nextRow, curRow, sheetIndex, FJGFeeFormula)
                            ElseIf sVal.Trim.Equals("{F_DFeeAll}") Then
                                .SetCellString(nextRow, curRow, sheetIndex, ExternDFee)
                            End If

                            Dim k As Integer
                            ' Scans in FldEle_ID order and stops at the first spell equal to the
                            ' cell text with its braces removed. For example, a cell holding
                            ' "{_K}" matches the spell "_K".
                            For k = 0 To table.Rows.Count - 1
                                Dim FldEle_Spell As String = table.Rows(k)("FldEle_Spell")
                                ' A cell whose text, without braces, equals a parameter spell is
                                ' replaced by that value at 3 places. This runs after the formula
                                ' placeholders are checked.
                                If FldEle_Spell.Trim = sVal.Replace("{", "").Replace("}", "").Trim Then
                                    index = k
                                    Exit For
                                End If

                            Next

                            If index <> -1 Then
                                ' The value written here is rounded to three places, while
                                ' ReportFFee formats matched cells to two decimals.
                                .SetCellString(nextRow, curRow, sheetIndex, Math.Round(CDbl(table.Rows(index)("FldEle_Num")), 3))

                            End If
                        Next
                    Next

                    ' Failures in the memo and base-price listing are swallowed, so the sheet
                    ' still counts as written.
                    Try
                        ' The memo comes from the row with gljcode C110010 and goes into cell
                        ' (1,2) of the sheet. A missing row throws, but the surrounding Try
                        ' swallows it.
                        Dim sql3 As String = "select  memo from PriceMaterialDFS where sort=0 and gljcode='C110010'"
                        Dim tt As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql3).Tables(0)
                        .SetCellString(1, 2, sheetIndex, Convert.ToString(tt.Rows(0)(0)))
                        ' Only rows for which the database function returns 1 are listed, sorted
                        ' by treecode. Column 1 from row 20 onward receives them.
                        Dim sql As String = "select name ,price , memo from dbo.PriceMaterialDFSBaseD where Dbo.FUN_GetIsNodeForDBase(treecode)=1 order by treecode"
                        Dim t As DataTable = SqlHelper.ExecuteDataset(_module.Connection, CommandType.Text, sql).Tables(0)
                        ' Exit Try ends the listing block early. Any memo already written stays,
                        ' and control continues to the success flag.
                        If t.Rows(0)("price") = Price = 0 Then
                            Exit Try
                        End If

                        Dim i As Integer
                        ' At most 7 base-price lines, written into rows 20..26 of column 1.
                        For i = 0 To Math.Min(t.Rows.Count - 1, 6)
                            ' Each line reads "name：memo = price". CStr on a null field throws,
                            ' and the remaining lines are skipped without an error message.
                            .SetCellString(1, 20 + i, sheetIndex, CStr(t.Rows(i)("name")) & "：" & CStr(t.Rows(i)("memo")) & " = " & CStr(t.Rows(i)("price")))

                        Next
                    Catch ex As Exception
                    End Try


                    CreateReportFormulaTable = True
                End With
            Catch ex As Exception
                ' Formula or scan failures land here. The message box is shown and the report
                ' returns False.
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                CreateReportFormulaTable = False
            End Try
        Catch ex As Exception
            ' Catches failures in the parameter query and the progress form, which run before the
            ' inner Try.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            CreateReportFormulaTable = False
        Finally
            _module.UnLockConnection()
        End Try
        ' True only when the scan reached the end of the With block.
        Return CreateReportFormulaTable
    End Function

    ''' <summary>
    ''' Returns False for this report, the same as ReportFFee.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

End Class

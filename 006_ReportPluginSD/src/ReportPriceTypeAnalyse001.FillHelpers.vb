' Writes values into a Cell control sheet. One shared routine scans the head and bottom rows for a
' {name} placeholder and replaces it with the given price, a value derived from a data row, or
' ration codes read by a database query. Another copies a DataRow's fields into one sheet row
' column by column, formatting numbers to a per-column digit count. GetBigWrite, backed by getbb,
' turns small positive integers into Chinese numerals, and WriteWorkSheet uses them as heading
' codes. Each routine writes directly into the AxCell passed in and keeps no state of its own, and
' the two fill routines swallow any error.
Imports System.Data.SqlClient
Imports VbLibrary
Imports ZalbeRex.DataAccess.PrjReport.ReportClass
Partial Public Class ReportPriceTypeAnalyse001
    ''' <summary>
    ''' 重新计算表头、表底的内容
    ''' </summary>
    '''<param name="conn">数据库Connection</param> 
    ''' <param name="cell">cell控件</param>
    ''' <param name="curSheet">当前sheet</param>
    ''' <param name="dtRow">数据表的一行</param>
    ''' <param name="RowHeadBegin">表头开始行号</param>
    ''' <param name="RowHeadEnd">表头结束行号</param>
    ''' <param name="RowBottonBegin">表底开始行号</param>
    ''' <param name="RowBottonEnd">表底结束行号</param>

    Public Shared Function ReportFillHeadBottonOther(ByVal conn As SqlConnection, _
        ByVal cell As AxCELL50Lib.AxCell, _
        ByVal curSheet As Integer, _
        ByVal dtRow As DataRow, _
        ByVal RowHeadBegin As Integer, _
        ByVal RowHeadEnd As Integer, _
        ByVal RowBottonBegin As Integer, _
        ByVal RowBottonEnd As Integer, _
        ByVal price As Decimal)

        ' Any exception ends the whole pass silently, and cells already rewritten keep their new
        ' text.
        Try
            Dim iProj As Integer, iCol As Integer
            With cell
                ' Walks the head rows and then the bottom rows in one loop: on reaching the row
                ' after the head it jumps to the bottom start. For example, head 1–3 and bottom
                ' 10–12 visit rows 1, 2, 3, 10, 11 and 12. Columns 1 to GetCols − 1 are scanned in
                ' each row.
                For iProj = RowHeadBegin To RowBottonEnd
                    If iProj = RowHeadEnd + 1 Then iProj = RowBottonBegin
                    For iCol = 1 To .GetCols(curSheet) - 1
                        Dim shcp As String
                        Dim szInput As String

                        ' Appending an empty string turns a missing cell value into empty text, so
                        ' the InStr tests below never see Nothing.
                        shcp = .GetCellString(iCol, iProj, curSheet) & ""
                        ' The unchanged text is kept so the cell is rewritten only when a
                        ' placeholder actually altered it.
                        szInput = shcp
                        ' A placeholder runs from the first "{" to the first "}" and needs "{" to
                        ' come first, so a cell such as "}x{" is left alone.
                        If InStr(shcp, "{") > 0 And InStr(shcp, "}") > 0 And InStr(shcp, "{") < InStr(shcp, "}") Then
                            ' Only the first {…} in a cell is replaced. Names are matched
                            ' case-insensitively.
                            Dim szItem As String = shcp.Substring(InStr(shcp, "{") - 1, InStr(shcp, "}") - InStr(shcp, "{") + 1)
                            Dim strDeUnit As String
                            If szItem.ToUpper = "{PRICE}".ToUpper Then
                                shcp = Replace(shcp, szItem, price.ToString())
                            ElseIf szItem.ToUpper = "{PRICE/unitnum}".ToUpper Then
                                ' Val reads the leading number of rationunit, so "100m3" gives 100
                                ' and non-numeric text gives 0, which falls back to the plain
                                ' price.
                                Dim Dunitnum As Decimal = Val(dtRow("rationunit"))
                                If Dunitnum > 0 Then
                                    ' Divides and rounds to three decimals; for example, price 10
                                    ' with rationunit 3 gives 3.333.
                                    Dunitnum = Format(price / Dunitnum, "0.000")
                                Else
                                    Dunitnum = price
                                End If
                                shcp = Replace(shcp, szItem, Dunitnum.ToString())
                            ElseIf szItem.ToUpper = "{debaseunit}".ToUpper Then
                                Dim Dunitnum As Decimal = Val(dtRow("rationunit"))
                                strDeUnit = dtRow("deunit")
                                If Dunitnum > 0 Then
                                    ' Strips the numeric text of rationunit out of deunit, so
                                    ' rationunit 100 and deunit "100m3" give "m3". Without a
                                    ' positive number, deunit is used whole.
                                    strDeUnit = Replace(strDeUnit, Dunitnum.ToString(), "")
                                End If
                                shcp = Replace(shcp, szItem, strDeUnit)
                            ElseIf szItem.ToUpper = "{deunit}".ToUpper Then
                                ' The column read is the placeholder text without its braces.
                                shcp = Replace(shcp, szItem, dtRow(szItem.Substring(1, szItem.Length - 2)))
                            ElseIf szItem.ToUpper = "{DECODE}" Then
                                Dim strSql As String

                                Dim strret As String = ""

                                ' The row's ration code is trimmed. When it is longer than two
                                ' characters, up to two leading non-digit characters are dropped,
                                ' so "AB1234" gives "1234" and "A0123" gives "0123".
                                strSql = Trim(dtRow("rationcode"))
                                If strSql.Length > 2 Then
                                    If Not Left(strSql, 1) = "0" And Not Left(strSql, 1) = "1" And Not Left(strSql, 1) = "2" And Not Left(strSql, 1) = "3" And _
                                        Not Left(strSql, 1) = "4" And Not Left(strSql, 1) = "5" And Not Left(strSql, 1) = "6" And Not Left(strSql, 1) = "7" And _
                                        Not Left(strSql, 1) = "8" And Not Left(strSql, 1) = "9" Then
                                        strSql = Right(strSql, strSql.Length - 1)
                                        If Not Left(strSql, 1) = "0" And Not Left(strSql, 1) = "1" And Not Left(strSql, 1) = "2" And Not Left(strSql, 1) = "3" And _
                                            Not Left(strSql, 1) = "4" And Not Left(strSql, 1) = "5" And Not Left(strSql, 1) = "6" And Not Left(strSql, 1) = "7" And _
                                            Not Left(strSql, 1) = "8" And Not Left(strSql, 1) = "9" Then
                                            strSql = Right(strSql, strSql.Length - 1)
                                        End If
                                    End If
                                End If
                                ' Only one code is added here, and the leading comma is stripped
                                ' again on the next line.
                                strret = strret + "," + strSql

                                If strret.Length > 0 Then strret = Right(strret, strret.Length - 1)
                                shcp = Replace(shcp, szItem, strret)
                            ElseIf szItem.ToUpper = "{DECODEANDNUM}" Then
                                Dim strSql As String
                                Dim strJBGS As String = ""
                                ' Lists every ration linked to this price id through
                                ' ProjPriceAndRation, with its amount. priceId passes through CInt
                                ' before it goes into the SQL.
                                strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dim dtRationDecode As DataTable
                                dtRationDecode = DataLayer.SqlHelper.ExecuteDataset(conn, CommandType.Text, strSql).Tables(0)
                                For Each dr0 As DataRow In dtRationDecode.Rows
                                    Dim strret As String = Trim(dr0.Item(0))
                                    If strret.Length > 2 Then
                                        If Not Left(strret, 1) = "0" And Not Left(strret, 1) = "1" And Not Left(strret, 1) = "2" And Not Left(strret, 1) = "3" And _
                                            Not Left(strret, 1) = "4" And Not Left(strret, 1) = "5" And Not Left(strret, 1) = "6" And Not Left(strret, 1) = "7" And _
                                            Not Left(strret, 1) = "8" And Not Left(strret, 1) = "9" Then
                                            strret = Right(strret, strret.Length - 1)
                                            If Not Left(strret, 1) = "0" And Not Left(strret, 1) = "1" And Not Left(strret, 1) = "2" And Not Left(strret, 1) = "3" And _
                                                Not Left(strret, 1) = "4" And Not Left(strret, 1) = "5" And Not Left(strret, 1) = "6" And Not Left(strret, 1) = "7" And _
                                                Not Left(strret, 1) = "8" And Not Left(strret, 1) = "9" Then
                                                strret = Right(strret, strret.Length - 1)
                                            End If
                                        End If
                                    End If
                                    ' Each entry is written as code*amount and entries are joined
                                    ' by commas, for example "1234*2.5,0567*1". The amount text
                                    ' goes through Val, so a blank amount gives 0.
                                    strJBGS = strJBGS + "," + strret + "*" + Val(Trim("" & dr0.Item(1))).ToString
                                Next
                                If strJBGS.Length > 0 Then strJBGS = Right(strJBGS, strJBGS.Length - 1)
                                shcp = Replace(shcp, szItem, strJBGS)
                            End If
                        End If
                        ' Only cells whose text changed are written back, and all other cells are
                        ' left untouched.
                        If szInput <> shcp Then
                            .SetCellString(iCol, iProj, curSheet, shcp)
                        End If
                    Next
                Next
            End With
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Copies one DataRow into sheet row curRow for columns 1 to ColCount. Each column's field name
    ''' comes from strFiled and its decimal count from intNumDigital. Index 0 of both arrays is
    ''' never read. Any exception ends the copy silently.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, _
                    ByVal curSheet As Integer, _
                    ByVal DtRow As DataRow, _
                    ByVal curRow As Integer, _
                    ByVal ColCount As Integer, _
                    ByVal strFiled() As String, _
                    ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        Dim strFieldName As String

        Try
            Dim strCode As String
            With cell
                Dim j As Integer
                For j = 1 To ColCount
                    If strFiled(j).Length > 2 Then
                        ' Each name carries one wrapper character at each end. Entries of two
                        ' characters or fewer are skipped, and the rest lose one character per
                        ' side before the DataRow lookup.
                        strFieldName = strFiled(j).Substring(1, strFiled(j).Length - 2)
                        If strFieldName = "memo" Then Continue For
                        ' A memo field or a DBNull value leaves its cell as it was.
                        If Not (DtRow(strFieldName) Is DBNull.Value) Then
                            ' A numeric value with a positive digit count goes in as a number, and
                            ' only values above zero are written, so zero or negative amounts
                            ' leave the cell as it was. Anything else, including numbers whose
                            ' digit count is 0, is written as text.
                            If IsNumeric(DtRow(strFieldName)) = True And intNumDigital(j) > 0 Then
                                If DtRow(strFieldName) > 0 Then
                                    '数值型
                                    Dim dblValue As Decimal = DtRow(strFieldName)
                                    Dim strZero As String = New String("0"c, intNumDigital(j))
                                    ' Formatting with "#." plus n zeros rounds to n decimals; with
                                    ' n = 2, 3.14159 becomes "3.14", which is stored back as a
                                    ' Decimal.
                                    dblValue = Format(dblValue, "#." & strZero)
                                    .SetCellDouble(j, curRow, curSheet, Convert.ToDouble(dblValue))
                                End If
                            Else
                                '文本型
                                strCode = DtRow(strFieldName)
                                .SetCellString(j, curRow, curSheet, strCode)
                            End If

                        End If

                    End If
                Next

            End With

        Catch ex As Exception
        End Try
    End Function



    ''' <summary>
    ''' Values 1 to 10 return getbb's single numeral. Above 10 it joins the first and last digits
    ''' around 十, so 23 gives 二十三, 20 gives 二十 and 12 gives 一十二.
    ''' </summary>
    Public Function GetBigWrite(ByVal InputINt As Integer) As String
        If InputINt <= 10 Then

            Return getbb(InputINt)
        ElseIf InputINt > 10 Then

            Dim shi As Integer = CInt(InputINt.ToString.Substring(0, 1))
            Dim ge As Integer = CInt(InputINt.ToString.Substring(InputINt.ToString.Length - 1, 1))
            If ge = 0 Then

                Return getbb(shi) & "十"
            Else
                Return getbb(shi) & "十" & getbb(ge)
            End If

        End If
    End Function

    ''' <summary>
    ''' Maps 1 to 10 to Chinese numerals, and any other value reaches End Function and returns
    ''' Nothing. GetBigWrite therefore skips the call when the last digit is 0.
    ''' </summary>
    Private Function getbb(ByVal InputINt As Integer) As String
        If InputINt = 1 Then
            Return "一"
        ElseIf InputINt = 2 Then
            Return "二"
        ElseIf InputINt = 3 Then
            Return "三"
        ElseIf InputINt = 4 Then
            Return "四"
        ElseIf InputINt = 5 Then
            Return "五"
        ElseIf InputINt = 6 Then
            Return "六"
        ElseIf InputINt = 7 Then
            Return "七"
        ElseIf InputINt = 8 Then
            Return "八"
        ElseIf InputINt = 9 Then
            Return "九"
        ElseIf InputINt = 10 Then
            Return "十"
        End If
    End Function
End Class

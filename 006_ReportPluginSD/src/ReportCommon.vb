Imports System.Data.SqlClient
Imports System.Globalization
Imports AxCELL50Lib
Imports VbLibrary.DataLayer

''' <summary>
''' What every report of this plug-in does on its Cell template (.cll).
''' A template sheet holds one page, from the top:
''' - header rows, which may hold placeholders "{key}" (see ReportFillHeadBotton);
''' - the field row: the first row with a cell reading "[name]". Each column's "[name]" names the
'''   column of the data row written there ("[1]" in column 1 asks for a running number). The
'''   number format of the "[name]" cell gives the decimals of that column; a cell without one gives
'''   -1, a text column;
''' - the body: the field row and the empty rows below it;
''' - footer rows: from the first row below the body with anything in it to the end of the sheet,
'''   with placeholders as in the header.
''' ReportGetTableProperty reads that layout: the page height, the body height, the columns and the
''' field row. Pages are counted from 0, so page k runs from row k * pageRows + 1 to
''' (k + 1) * pageRows.
''' </summary>
Public Module ReportCommon

    ' A number with more decimals than any column shows: written into a "[name]" cell, it comes back
    ' with the decimals of the cell's number format (ten or more: no format, see FormatDigits).
    Private Const DigitsProbe As Double = 0.1111111111111

    ''' <summary>
    ''' Reads the layout of a template sheet. pageRows is the last row of the page, bodyRows the
    ''' rows from the field row to the footer, colCount the last column and fieldRow the field row
    ''' (0 when the sheet has none: then the whole sheet is header). fields(c) holds the text of the
    ''' field row in column c and digits(c) its decimals, -1 for text (index 0 is not used).
    ''' With clearFields the "[name]" cells are emptied (their number format stays), so the first
    ''' data row can be written over the field row; without it the sheet is left as it is.
    ''' </summary>
    Public Sub ReportGetTableProperty(ByVal cell As AxCell, ByVal sheet As Integer, ByRef pageRows As Integer, _
                                      ByRef bodyRows As Integer, ByRef colCount As Integer, ByRef fieldRow As Integer, _
                                      ByRef fields() As String, ByRef digits() As Integer, _
                                      Optional ByVal clearFields As Boolean = False)
        Dim lastRow As Integer = cell.GetRows(sheet) - 1
        Dim lastCol As Integer = cell.GetCols(sheet) - 1
        pageRows = Math.Max(lastRow, 0)
        colCount = Math.Max(lastCol, 0)
        ReDim fields(colCount)
        ReDim digits(colCount)
        For c As Integer = 0 To colCount
            fields(c) = ""
            digits(c) = -1
        Next

        fieldRow = 0
        For r As Integer = 1 To lastRow
            For c As Integer = 1 To lastCol
                If IsFieldTag(cell.GetCellString(c, r, sheet)) Then
                    fieldRow = r
                    Exit For
                End If
            Next
            If fieldRow > 0 Then Exit For
        Next
        If fieldRow = 0 Then
            bodyRows = 0
            Return
        End If

        For c As Integer = 1 To lastCol
            Dim text As String = cell.GetCellString(c, fieldRow, sheet)
            fields(c) = text.Trim()
            If IsFieldTag(text) Then
                digits(c) = FormatDigits(cell, c, fieldRow, sheet)
                cell.SetCellString(c, fieldRow, sheet, If(clearFields, "", text))
            End If
        Next

        Dim r2 As Integer = fieldRow + 1
        While r2 <= lastRow AndAlso RowIsEmpty(cell, sheet, r2, lastCol)
            r2 += 1
        End While
        bodyRows = r2 - fieldRow
    End Sub

    ''' <summary>
    ''' Fills the placeholders "{key}" of the header rows RowHeadBegin to RowHeadEnd and the footer
    ''' rows RowBottonBegin to RowBottonEnd. A key that is a column of dtRow takes that row's value;
    ''' otherwise a project property: ItemName (or PrjName), EditerName, CheckerName, EditerCode,
    ''' CheckerCode, EditUnit, EditTime, BuildUnit, CheckUnit, ConstructUnit, WatchUnit, ItemPlace
    ''' (case does not matter). Other keys are left for the report's own code.
    ''' </summary>
    Public Sub ReportFillHeadBotton(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCell, ByVal sheet As Integer, _
                                    ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, _
                                    ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        FillPlaceholders(item, cell, sheet, dtRow, RowHeadBegin, RowHeadEnd, cell.GetCols(sheet) - 1)
        FillPlaceholders(item, cell, sheet, dtRow, RowBottonBegin, RowBottonEnd, cell.GetCols(sheet) - 1)
    End Sub

    ''' <summary>
    ''' ReportFillHeadBotton for a page that shows several items side by side: only the columns 1 to
    ''' lastCol are filled (the columns of the items already written), so the placeholders of the
    ''' items still to come, further right, stay for them. lastCol 0 or less fills every column.
    ''' </summary>
    Public Sub ReportFillHeadBotton_1(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCell, ByVal sheet As Integer, _
                                      ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, _
                                      ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer, ByVal lastCol As Integer)
        If lastCol <= 0 Then lastCol = cell.GetCols(sheet) - 1
        FillPlaceholders(item, cell, sheet, dtRow, RowHeadBegin, RowHeadEnd, lastCol)
        FillPlaceholders(item, cell, sheet, dtRow, RowBottonBegin, RowBottonEnd, lastCol)
    End Sub

    ''' <summary>
    ''' Writes dtRow into row curRow, columns 1 to colCount, as fields() names them ("[name]").
    ''' A column with decimals gets the value as a number rounded to them, and only when it is above
    ''' zero; any other column gets the value as text. Fields the row does not have, and nulls, leave
    ''' the cell as it is.
    ''' </summary>
    Public Sub FillCellData(ByVal cell As AxCell, ByVal sheet As Integer, ByVal dtRow As DataRow, ByVal curRow As Integer, _
                            ByVal colCount As Integer, ByVal fields() As String, ByVal digits() As Integer)
        For c As Integer = 1 To Math.Min(colCount, fields.Length - 1)
            If fields(c) Is Nothing OrElse fields(c).Length <= 2 Then Continue For
            Dim name As String = fields(c).Substring(1, fields(c).Length - 2)
            If Not dtRow.Table.Columns.Contains(name) Then Continue For
            Dim value As Object = dtRow(name)
            If value Is DBNull.Value Then Continue For
            If IsNumeric(value) AndAlso digits(c) > 0 Then
                Dim number As Decimal = CDec(value)
                If number > 0 Then
                    cell.SetCellDouble(c, curRow, sheet, CDbl(Math.Round(number, digits(c), MidpointRounding.AwayFromZero)))
                End If
            Else
                cell.SetCellString(c, curRow, sheet, CStr(value))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keeps a page-by-page report (one template page per item, as the unit-price analyses) going.
    ''' With newPage a new page is added below the last one as a copy of the template page 0, page is
    ''' advanced to it and curRow set to its field row (the caller fills its header and footer). Without
    ''' it, when curRow has run past the body of the current page, the current page (header and footer
    ''' already filled) is copied below with an empty body and page and curRow move on to it; otherwise
    ''' nothing changes. Page 0 stays the template: the report deletes it when done.
    ''' </summary>
    Public Sub InsertCopy(ByVal cell As AxCell, ByVal sheet As Integer, ByRef page As Integer, ByRef curRow As Integer, _
                          ByVal pageRows As Integer, ByVal bodyRows As Integer, ByVal fieldRow As Integer, _
                          ByVal colCount As Integer, ByVal newPage As Boolean)
        If pageRows <= 0 Then Return
        Dim source As Integer
        If newPage Then
            source = 0
        ElseIf curRow > page * pageRows + fieldRow + bodyRows - 1 Then
            source = page
        Else
            Return
        End If
        page += 1
        CopyPage(cell, sheet, source, page, pageRows, colCount)
        curRow = page * pageRows + fieldRow
        If bodyRows > 0 Then
            cell.ClearArea(1, curRow, colCount, curRow + bodyRows - 1, sheet, 1)
        End If
    End Sub

    ''' <summary>
    ''' Uses the 估算 wording in place of 概算 in the header rows 1 to rowEnd, columns 1 to colCount,
    ''' when the project is an investment estimate (项目属性 投资估算) or the caller asks for it.
    ''' </summary>
    Public Sub ReportSetGysOrGs(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCell, ByVal sheet As Integer, _
                                ByVal colCount As Integer, ByVal rowEnd As Integer, Optional ByVal isGs As Boolean = False)
        Dim estimate As Boolean = isGs
        If Not estimate AndAlso item IsNot Nothing AndAlso item.m_PrjProperty IsNot Nothing Then
            Try
                estimate = item.m_PrjProperty.ckbISGys
            Catch ex As FormatException
                ' The property is not set in this project (an empty value): not an estimate.
            End Try
        End If
        If estimate Then
            ReplaceInHeader(cell, sheet, colCount, rowEnd, "概算", "估算")
        End If
    End Sub

    ''' <summary>
    ''' Titles the cash-flow sheet after the way the money is worked out: 分年度投资汇总表 when it is
    ''' computed by annual investment, 资金流量表 otherwise (header rows 1 to rowEnd).
    ''' </summary>
    Public Sub ReportSetMoneyYearOrFlow(ByVal cell As AxCell, ByVal sheet As Integer, ByVal colCount As Integer, _
                                        ByVal rowEnd As Integer, ByVal isComputeMoneyYear As Boolean)
        If isComputeMoneyYear Then
            ReplaceInHeader(cell, sheet, colCount, rowEnd, "资金流量表", "分年度投资汇总表")
        Else
            ReplaceInHeader(cell, sheet, colCount, rowEnd, "分年度投资汇总表", "资金流量表")
        End If
    End Sub

    ''' <summary>
    ''' Brings the list of 电水风砂石料分解 details (ProjDepartSSLDFSType) up to date with the project:
    ''' every resource of the sand and gravel unit prices and every part the electricity, water and air
    ''' prices are split into (the same sources as the breakdown reports) gets a row, named after the
    ''' labour, machine or material it is. Rows already there keep the category the user gave them.
    ''' </summary>
    Public Sub ReportDePartSSLDSF(ByVal item As ZalbeRex.PrjModule)
        Dim conn As SqlConnection = item.Connection
        Dim codes As New List(Of String)

        Dim prices As DataTable = SqlHelper.ExecuteDataset(conn, CommandType.Text, _
            "select * from dbo.ProjPrice where pricesort=8 and  pricecode in( select  pricecode from dbo.PriceSslTable union select  priceqlcode from dbo.PriceSslTable) ").Tables(0)
        For Each price As DataRow In prices.Rows
            Dim lines As DataTable = SqlHelper.ExecuteDataset(conn, CommandType.Text, _
                String.Format(VbLibrary.Resource.Items("SSLPrice_SUMGLJ"), price("Priceid"))).Tables(0)
            For Each line As DataRow In lines.Rows
                Dim code As String = CStr(line("gljcode"))
                Dim unit As String = CStr(line("unit") & "")
                ' As the sand and gravel breakdown takes them: no CHNT codes, J codes only in 元 or %.
                If code.StartsWith("CHNT") Then Continue For
                If code.StartsWith("J") AndAlso unit <> "元" AndAlso unit <> "%" Then Continue For
                If Not codes.Contains(code) Then codes.Add(code)
            Next
        Next
        For Each key As String In New String() {"CD20160421", "CS20160421", "CF20160421"}
            Dim parts As DataTable = SqlHelper.ExecuteDataset(conn, CommandType.Text, VbLibrary.Resource.Items(key)).Tables(0)
            For Each part As DataRow In parts.Rows
                Dim code As String = CStr(part("detailcode") & "")
                If code <> "" AndAlso Not codes.Contains(code) Then codes.Add(code)
            Next
        Next

        For Each code As String In codes
            Dim name As Object = SqlHelper.ExecuteScalar(conn, CommandType.Text, _
                "select top 1 Name from ( select gljcode,Name from dbo.PriceManual union select GljCode,Name from dbo.PriceMachine  where unit ='元' union select gljcode ,name from dbo.PriceMaterial ) b where gljcode=@gljcode", _
                New SqlParameter("@gljcode", code))
            If name Is Nothing OrElse name Is DBNull.Value Then name = code
            SqlHelper.ExecuteNonQuery(conn, CommandType.Text, _
                "if not exists (select * from ProjDepartSSLDFSType where detailcode=@detailcode) insert into ProjDepartSSLDFSType (detailcode,Name,Type) values (@detailcode,@Name,'')", _
                New SqlParameter("@detailcode", code), New SqlParameter("@Name", CStr(name)))
        Next
    End Sub

#Region "helpers"

    Private Function IsFieldTag(ByVal text As String) As Boolean
        If text Is Nothing Then Return False
        Dim t As String = text.Trim()
        Return t.Length > 2 AndAlso t.StartsWith("[") AndAlso t.EndsWith("]")
    End Function

    Private Function RowIsEmpty(ByVal cell As AxCell, ByVal sheet As Integer, ByVal row As Integer, ByVal lastCol As Integer) As Boolean
        For c As Integer = 1 To lastCol
            If cell.GetCellString(c, row, sheet).Trim() <> "" Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The decimals of a cell's number format, -1 when it has none. Cell shows a number with the
    ''' decimals of its format: the probe is written into the cell, read back as shown and taken out
    ''' again (the caller writes the cell's text back).
    ''' </summary>
    Private Function FormatDigits(ByVal cell As AxCell, ByVal col As Integer, ByVal row As Integer, ByVal sheet As Integer) As Integer
        cell.SetCellDouble(col, row, sheet, DigitsProbe)
        Dim shown As String = cell.GetCellString(col, row, sheet)
        cell.SetCellString(col, row, sheet, "")
        Dim separator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim pos As Integer = shown.IndexOf(separator)
        If pos < 0 Then
            pos = shown.IndexOf(".")
            separator = "."
        End If
        If pos < 0 Then Return 0
        Dim decimals As Integer = shown.Length - pos - separator.Length
        ' No format shows the number as it is (ten decimals and more).
        If decimals >= 10 Then Return -1
        Return decimals
    End Function

    Private Sub FillPlaceholders(ByVal item As ZalbeRex.PrjModule, ByVal cell As AxCell, ByVal sheet As Integer, ByVal dtRow As DataRow, _
                                 ByVal rowBegin As Integer, ByVal rowEnd As Integer, ByVal lastCol As Integer)
        Dim lastRow As Integer = Math.Min(rowEnd, cell.GetRows(sheet) - 1)
        lastCol = Math.Min(lastCol, cell.GetCols(sheet) - 1)
        For r As Integer = Math.Max(rowBegin, 1) To lastRow
            For c As Integer = 1 To lastCol
                Dim text As String = cell.GetCellString(c, r, sheet)
                If text.IndexOf("{"c) < 0 Then Continue For
                Dim filled As String = ReplaceKeys(text, item, dtRow)
                If filled <> text Then cell.SetCellString(c, r, sheet, filled)
            Next
        Next
    End Sub

    Private Function ReplaceKeys(ByVal text As String, ByVal item As ZalbeRex.PrjModule, ByVal dtRow As DataRow) As String
        Dim start As Integer = text.IndexOf("{"c)
        While start >= 0
            Dim finish As Integer = text.IndexOf("}"c, start + 1)
            If finish < 0 Then Exit While
            Dim value As String = KeyValue(text.Substring(start + 1, finish - start - 1), item, dtRow)
            If value Is Nothing Then
                start = text.IndexOf("{"c, finish + 1)
            Else
                text = text.Substring(0, start) & value & text.Substring(finish + 1)
                start = text.IndexOf("{"c, start + value.Length)
            End If
        End While
        Return text
    End Function

    ' The text for a placeholder key, or Nothing when the key is not one of those filled here.
    Private Function KeyValue(ByVal key As String, ByVal item As ZalbeRex.PrjModule, ByVal dtRow As DataRow) As String
        If dtRow IsNot Nothing AndAlso dtRow.Table.Columns.Contains(key) Then
            Dim value As Object = dtRow(key)
            If value Is DBNull.Value Then Return ""
            If TypeOf value Is Decimal OrElse TypeOf value Is Double OrElse TypeOf value Is Single Then
                Return CDec(value).ToString("G29", CultureInfo.CurrentCulture)
            End If
            Return CStr(value)
        End If
        If item Is Nothing OrElse item.m_PrjProperty Is Nothing Then Return Nothing
        Dim p As ZalbeRex.PrjManage.PrjProperty = item.m_PrjProperty
        Select Case key.Trim().ToLowerInvariant()
            Case "itemname", "prjname" : Return p.PrjName & ""
            Case "editername" : Return p.EditerName & ""
            Case "checkername" : Return p.CheckerName & ""
            Case "editercode" : Return p.EditerCode & ""
            Case "checkercode" : Return p.CheckerCode & ""
            Case "editunit" : Return p.EditUnit & ""
            Case "edittime" : Return p.EditTime & ""
            Case "buildunit" : Return p.BuildUnit & ""
            Case "checkunit" : Return p.CheckUnit & ""
            Case "constructunit" : Return p.ConstructUnit & ""
            Case "watchunit" : Return p.WatchUnit & ""
            Case "itemplace" : Return p.ItemPlace & ""
        End Select
        Return Nothing
    End Function

    Private Sub ReplaceInHeader(ByVal cell As AxCell, ByVal sheet As Integer, ByVal colCount As Integer, ByVal rowEnd As Integer, _
                                ByVal oldText As String, ByVal newText As String)
        Dim lastCol As Integer = cell.GetCols(sheet) - 1
        If colCount > 0 AndAlso colCount < lastCol Then lastCol = colCount
        Dim lastRow As Integer = Math.Min(rowEnd, cell.GetRows(sheet) - 1)
        For r As Integer = 1 To lastRow
            For c As Integer = 1 To lastCol
                Dim text As String = cell.GetCellString(c, r, sheet)
                If text.Contains(oldText) Then cell.SetCellString(c, r, sheet, text.Replace(oldText, newText))
            Next
        Next
    End Sub

    ' Copies page source (rows source * pageRows + 1 to (source + 1) * pageRows) to page target,
    ' adding rows at the end of the sheet as needed.
    Private Sub CopyPage(ByVal cell As AxCell, ByVal sheet As Integer, ByVal source As Integer, ByVal target As Integer, _
                         ByVal pageRows As Integer, ByVal colCount As Integer)
        Dim needed As Integer = (target + 1) * pageRows - (cell.GetRows(sheet) - 1)
        If needed > 0 Then cell.InsertRow(cell.GetRows(sheet), needed, sheet)
        Dim current As Integer = cell.GetCurSheet()
        If current <> sheet Then cell.SetCurSheet(sheet)
        cell.CopyRange(1, source * pageRows + 1, colCount, (source + 1) * pageRows)
        cell.Paste(1, target * pageRows + 1, 0, 0, 0)
        If current <> sheet Then cell.SetCurSheet(current)
    End Sub

#End Region

End Module

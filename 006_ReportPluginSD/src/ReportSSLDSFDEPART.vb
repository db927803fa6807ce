''' <summary>
''' Splits the cost of each material flagged MasterGive=1 into the cost codes behind it and writes
''' the result into a template sheet. WriteWorkSheet works through temporary tables on the module
''' connection, which stays locked throughout. #T holds per-price cost amounts, #D is a working copy
''' of one material's PriceSslTable rows, and #E holds each material's total per cost code. #T123
''' holds those rows after codes listed in three resource queries are replaced by their detail
''' codes. A final grouped query names the rows and adds a share per row, and the sheet is then
''' filled column by column from the template's field settings.
''' </summary>
Public Class ReportSSLDSFDEPART
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

    Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

#Region "Property"
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.21、砂石料明细拆解表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_砂石料明细拆解表.cll"
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL literal built with
    ''' String.Format, so a'b becomes a''b.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim HeadBottonMargin As Integer
        Dim BottonBottonMargin As Integer

        Dim columSum As Integer
        Dim sheetTotalPageIndex As Integer
        Dim rowIndex As Integer
        Dim sumRowIndex As Integer
        Dim strSetting() As String
        Dim colFormat() As Integer
        Dim colFormat1() As Integer
        Dim curRowIndex As Integer
        Dim totalRow As Integer
        Dim TotalCol As Integer

        Try

            ' The lock lasts until the Finally block at the end. Every # temporary table below
            ' exists only in this connection's session, so all the statements must run on it.
            Me._module.LockConnection()

            Dim i As Integer
            Dim j As Integer
            Dim n As Integer
            Dim p As Integer
            Dim s As String
            Dim stemp As String
            Dim ssgz As Integer

            Dim k As Integer
            Dim p2 As Integer
            Dim strSQLCopy As String
            Dim strfile As String
            Dim DataNum As Integer
            Dim RowsNow As Integer
            Dim sj As System.Data.DataTable
            Dim sj1 As System.Data.DataTable
            Dim sj2 As System.Data.DataTable
            Dim sj3 As System.Data.DataTable
            Dim sj4 As System.Data.DataTable
            Dim View As System.Data.DataTable
            Dim j1 As Integer
            Dim jsgz As Integer
            Dim dr1 As System.Data.DataRow
            Dim dr2 As System.Data.DataRow
            Dim dr3 As System.Data.DataRow
            Dim dr As System.Data.DataRow
            Dim Isox As Boolean
            Dim j3 As Integer
            Dim amount1 As Double


            Dim j2 As Integer
            Dim sd3 As String
            Dim gljcodea As String
            Dim strsql As String
            Dim s3 As String
            Dim s5 As String

            Dim view1 As System.Data.DataTable
            Dim pricesorttable, PriceMaterialTable As System.Data.DataTable
            Dim strsqlPricesort As String
            Dim strsqlPriceMaterial As String

            ' Only materials with MasterGive=1 are broken down, and each one's GljCode drives the
            ' outer loop further down.
            strsqlPriceMaterial = "select GljCode,Name,Unit,Price from dbo.PriceMaterial where MasterGive=1 "
            PriceMaterialTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strsqlPriceMaterial).Tables(0)

            ' Selects price rows of sort 8 whose code appears in PriceSslTable as either a
            ' pricecode or a priceqlcode. Each of these rows is expanded into its cost lines to
            ' fill #T.
            strsqlPricesort = "select * from dbo.ProjPrice where pricesort=8 and  pricecode in( select  pricecode from dbo.PriceSslTable union select  priceqlcode from dbo.PriceSslTable) "
            pricesorttable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strsqlPricesort).Tables(0)

            Dim strsqlT As String = ""
            Dim DelT As String = "delete from  #T"
            Dim ClearT As String = "drop table  #T"

            Dim strsqlE As String = ""
            Dim DelE As String = "delete from  #E"
            Dim ClearE As String = "drop table  #E"
            ' Dropping fails when the table does not exist, and that error is ignored. This
            ' removes a table left by an earlier run on the same connection before it is
            ' recreated.
            Try
                VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, "drop table #T")
            Catch ex As Exception

            End Try
            Try
                VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, "drop table #E")
            Catch ex As Exception

            End Try

            ' SELECT ... INTO creates #E with the column types from the casts and one blank row.
            ' The delete right after removes that row, leaving an empty table of varchar(100),
            ' varchar(100) and decimal(18,4) columns.
            strsqlE = "select   cast(''as varchar(100)) as SSLcode ,   cast(''as varchar(100)) as gljcode , cast(0 as decimal(18,4)) as total   into #E"
            VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strsqlE)

            VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, DelE)
            Dim strinsert As String = "INsert into #E (SSLcode,gljcode,total) values('{0}','{1}',{2})"

            strsqlT = "select   cast(''as varchar(100)) as Pricecode ,   cast(''as varchar(100)) as gljcode , cast(0 as decimal(18,4)) as total   into #T"

            VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strsqlT)

            VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, DelT)
            Dim strInsertT As String = "INsert into #T (Pricecode,gljcode,total) values('{0}','{1}',{2})"

            Dim strsqlTemp As String
            ' For each price row, the resource query is formatted with its Priceid and returns
            ' cost lines. Each line's value is Amount × Price (2.5 × 40 = 100), stored in #T under
            ' that Pricecode and gljcode.
            For i = 0 To pricesorttable.Rows.Count - 1
                strsqlTemp = String.Format(Resource.Items("SSLPrice_SUMGLJ"), pricesorttable.Rows(i)("Priceid"))
                Dim RowsMatNow As System.Data.DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strsqlTemp).Tables(0)
                For n = 0 To RowsMatNow.Rows.Count - 1
                    Dim strInsertRow As String = strInsertT
                    Dim gljcode As String = RowsMatNow.Rows(n)("gljcode")
                    Dim unit As String = RowsMatNow.Rows(n)("unit")

                    Dim amount As Decimal = RowsMatNow.Rows(n)("Amount") * RowsMatNow.Rows(n)("Price")
                    Dim IsInsert As Boolean = False
                    ' Codes starting with CHNT are never kept, and codes starting with J are kept
                    ' only when the unit is "元" or "%". All other codes are kept.
                    If Not gljcode.StartsWith("CHNT") Then
                        If gljcode.StartsWith("J") Then
                            If unit = "元" Or unit = "%" Then
                                IsInsert = True
                            End If

                        Else
                            IsInsert = True

                        End If
                    End If
                    If IsInsert Then
                        VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, String.Format(strInsertRow, SqlText(pricesorttable.Rows(i)("Pricecode")), SqlText(gljcode), amount))

                    End If
                Next

            Next
            ' These are the distinct cost codes across all of #T, and each one yields one #E row
            ' per material below.
            Dim gljtable As System.Data.DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, "select distinct gljcode from #T").Tables(0)
            Dim pricecode As String
            For j1 = 0 To PriceMaterialTable.Rows.Count - 1

                pricecode = PriceMaterialTable.Rows(j1)("GljCode") & ""

                Try
                    VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, "drop table #D")
                Catch ex As Exception

                End Try
                ' #D is rebuilt for each material from its PriceSslTable rows, after the drop
                ' above clears the copy left by the previous material.
                Dim strsql232 As String = String.Format("select * into #D from   dbo.PriceSslTable where gljcode ='{0}'", SqlText(pricecode))
                Dim viewr As System.Data.DataTable
                VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strsql232)

                Dim strPriceUpdate As String

                For j2 = 0 To gljtable.Rows.Count - 1

                    ' The price, limit price and total columns are reset on every pass. This way
                    ' #D carries only the current code's amounts when the resource query computes
                    ' the material total.
                    strPriceUpdate = "Update  #D set  Price=0, PriceQl=0, LimitPrice=0, LimitPriceQl=0,total=0,limittotal=0"
                    VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strPriceUpdate)
                    Dim sumGlj As String = gljtable.Rows(j2)("gljcode")
                    Dim UpDatepricence As String = "select A.*,B.*  from #D A ,#T B where B.gljcode ='{0}' and A.Pricecode=B.Pricecode "
                    ' Price and LimitPrice take the #T total where the row's Pricecode matches,
                    ' and the next update does the same for PriceQl and LimitPriceQl through
                    ' Priceqlcode. Rows with no match stay at 0.
                    Dim UpDateprice As String = "Update A  set  A.Price=B.total,A.LimitPrice=B.total from #D A ,#T B where B.gljcode ='{0}' and A.Pricecode=B.Pricecode "
                    VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, String.Format(UpDateprice, SqlText(sumGlj)))
                    Dim UpDatePriceQL As String = "Update A  set  A.Priceql=B.total,A.LimitPriceql=B.total from #D A ,#T B where B.gljcode ='{0}' and A.Priceqlcode=B.Pricecode"
                    VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, String.Format(UpDatePriceQL, SqlText(sumGlj)))

                    Dim strsql1 As String = String.Format(Resource.Items("SSL_ComputPrice"), pricecode)
                    VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strsql1)
                    ' The first cell of the first row is taken as the material's total for this
                    ' code. An empty result throws, and the outer handler then ends the run with
                    ' False.
                    Dim CurTotal As Decimal = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strsql1).Tables(0).Rows(0)(0)

                    Dim strnewinsert As String = strinsert
                    ' Records the material code, the cost code and CurTotal in #E, with CurTotal
                    ' written into the SQL text through String.Format.
                    strnewinsert = String.Format(strnewinsert, SqlText(pricecode), SqlText(sumGlj), CurTotal)
                    VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strnewinsert)

                Next
            Next

            ' These three resource queries supply, per GljCode, the detail codes and per ratios
            ' used to split #E rows further.
            sj = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, Resource.Items("CD20160421")).Tables(0)
            sj3 = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, Resource.Items("CS20160421")).Tables(0)
            sj4 = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, Resource.Items("CF20160421")).Tables(0)


            s = "select SSLcode, gljcode ,total  from #E  order by  SSLcode "
            View = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, s).Tables(0)
            ' sj2 starts as a copy of #E ordered by SSLcode, and rows for detail codes are
            ' appended to it below.
            sj2 = View.Copy()

            For j3 = View.Rows.Count - 1 To 0 Step -1
                Dim gljcode1 As String = View.Rows(j3)("gljcode") + ""
                amount1 = View.Rows(j3)("total")

                ' Each match adds a row filled by position with the same SSLcode, the detailcode
                ' as gljcode, and per × total (per 0.3 on a total of 1000 gives 300). The loops
                ' for sj4 and sj3 do the same.
                For j4 = 0 To sj.Rows.Count - 1
                    If sj.Rows(j4)("GljCode") + "" = gljcode1 Then
                        dr1 = sj2.NewRow
                        dr1(0) = View.Rows(j3)("SSLcode")
                        dr1(1) = sj.Rows(j4)("detailcode")
                        dr1(2) = sj.Rows(j4)("per") * amount1
                        sj2.Rows.Add(dr1)
                    End If
                Next
                For j5 = 0 To sj4.Rows.Count - 1
                    If sj4.Rows(j5)("GljCode") + "" = gljcode1 Then
                        dr1 = sj2.NewRow
                        dr1(0) = View.Rows(j3)("SSLcode")
                        dr1(1) = sj4.Rows(j5)("detailcode")
                        dr1(2) = sj4.Rows(j5)("per") * amount1
                        sj2.Rows.Add(dr1)
                    End If
                Next

                For j6 = 0 To sj3.Rows.Count - 1
                    If sj3.Rows(j6)("GljCode") + "" = gljcode1 Then
                        dr1 = sj2.NewRow
                        dr1(0) = View.Rows(j3)("SSLcode")
                        dr1(1) = sj3.Rows(j6)("detailcode")

                        dr1(2) = sj3.Rows(j6)("per") * amount1

                        sj2.Rows.Add(dr1)
                    End If
                Next

            Next

            ' Walking backwards keeps the lower indexes valid while rows are removed. A row whose
            ' gljcode is listed in sj, sj4 or sj3 is dropped, so split codes are replaced by the
            ' detail rows added above.
            For j7 = sj2.Rows.Count - 1 To 0 Step -1

                Dim gljcode8 As String = sj2.Rows(j7)("gljcode") + ""
                Dim isinclude As Boolean = False
                For j8 = 0 To sj.Rows.Count - 1
                    If sj.Rows(j8)("GljCode") + "" = gljcode8 Then
                        sj2.Rows.RemoveAt(j7)
                        Exit For
                    End If
                Next

                For j9 = 0 To sj4.Rows.Count - 1
                    If sj4.Rows(j9)("GljCode") + "" = gljcode8 Then
                        sj2.Rows.RemoveAt(j7)
                        Exit For
                    End If
                Next

                For j10 = 0 To sj3.Rows.Count - 1
                    If sj3.Rows(j10)("GljCode") + "" = gljcode8 Then
                        sj2.Rows.RemoveAt(j7)
                        Exit For
                    End If
                Next
            Next


            Dim strSqlT123 As String = ""
            Dim DelT123 As String = "delete from  #T123"
            Dim ClearT123 As String = "drop table  #T123"
            Try
                VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, "drop table #T123")
            Catch ex As Exception

            End Try
            ' Created with the same pattern as #E, but total keeps six decimals (decimal(18,6)).
            strSqlT123 = "select   cast(''as varchar(100)) as SSLcode ,   cast(''as varchar(100)) as gljcode , cast(0 as decimal(18,6)) as total   into #T123"
            VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, strSqlT123)

            VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, DelT123)
            Dim strInsertT123 As String = "INsert into #T123 (SSLcode,gljcode,total) values('{0}','{1}',{2})"

            HeadBottonMargin = 0
            BottonBottonMargin = 0
            columSum = 0


            ' Copies the final sj2 rows into #T123 with one INSERT per row, so the grouped query
            ' below can join them with the name tables.
            For j11 = 0 To sj2.Rows.Count - 1
                Dim strInsert123 As String = strInsertT123
                Dim sslCodeT As String = sj2.Rows(j11)("SSLCODE")
                Dim gljCodeT As String = sj2.Rows(j11)("gljcode")
                Dim totalT As Decimal = sj2.Rows(j11)("total")
                VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(Me._module.Connection, CommandType.Text, String.Format(strInsert123, SqlText(sslCodeT), SqlText(gljCodeT), totalT))
            Next

            ' Joins #T123 to a name list and to the MasterGive=1 material matching SSLcode. The
            ' name list holds manual rows, machine rows with unit "元", material rows and three
            ' literal codes. per is total / limitPrice, or total / price when limitPrice is 0, or
            ' 0 when both are 0; for example, total 50 with limitPrice 0 and price 200 gives 0.25.
            ' Codes missing from the name list drop out, and rows are summed per material and
            ' code.
            s5 = "select X.SSLcode,X.MainName,X.gljcode,X.Name,sum(X.total) as total  ,sum(X.per) as Per from " + _
            "( select A.SSLcode,C.Name as MainName, A.gljcode,B.Name, a.total,case C.limitPrice when 0 then  case C.price when 0 then 0 else a.total/C.price end else  a.total/ C.limitPrice  end as per     " + _
            " from #T123 A ,( select gljcode,Name from dbo.PriceManual union select GljCode,Name from dbo.PriceMachine  where unit ='元' union select gljcode ,name from dbo.PriceMaterial " + _
            "union select '电摊销费' ,'电摊销费'  union select '电网电价' ,'电网电价'   union select '摊销费' ,'摊销费' ) b ,(select gljcode ,Name ,price,limitprice from pricematerial where masterGive=1)C  " + _
            " where A.gljcode =B.gljcode and C.gljcode=A.SSlCode )X " + _
            " group by X.SSLcode,X.MainName,X.gljcode,X.Name   " + _
            "order by  SSLcode "
            sd3 = "select A.SSLcode, A.gljcode,B.Name,A.gljcode as ccc ,a.total  from #E A ,( select gljcode,Name from dbo.PriceManual union select GljCode,Name from dbo.PriceMachine  where unit ='元' union select gljcode ,name from dbo.PriceMaterial) b where A.gljcode =B.gljcode order by A.SSLcode "
            view1 = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, s5).Tables(0)
            Dim frm As New frmReportPB
            frm.Show()
            frm.Close()
            Try
                With cell
                    .ReDraw()
                    cell.Refresh()


                    .PrintGetBottomTitle(HeadBottonMargin, BottonBottonMargin)
                    Dim MainTableIndex As Int16 = beginSheetIndex
                    ' The curRowIndex from this first call becomes the first sheet row written.
                    ' The reset to 0 comes before the second call, whose values drive the header
                    ' fill and the area cleared below.
                    ReportCommon.ReportGetTableProperty(cell, MainTableIndex, totalRow, TotalCol, columSum, curRowIndex, strSetting, colFormat, False)
                    Dim ApportionRowCurrentNo As Integer
                    Dim RowCurrentNo As Integer

                    ApportionRowCurrentNo = curRowIndex
                    RowCurrentNo = 1
                    curRowIndex = 0
                    ReportCommon.ReportGetTableProperty(cell, MainTableIndex, totalRow, TotalCol, columSum, curRowIndex, strSetting, colFormat, True)
                    ReportCommon.ReportFillHeadBotton(Me._module, cell, MainTableIndex, Nothing, 1, curRowIndex, curRowIndex + TotalCol, totalRow)


                    .ClearArea(1, curRowIndex, columSum, curRowIndex + TotalCol, 0, 1)

                    ' The insert count comes from DivRem. With 25 rows and TotalCol 10, DivRem
                    ' gives 2 remainder 5, so SheetRowNum is 10 × 2 = 20. With 20 rows the
                    ' remainder is 0, so it is 20 - 10 = 10.
                    If view1.Rows.Count > TotalCol Then
                        Dim temp As Integer = 0
                        Dim TotalSheet As Integer = 0
                        Dim SheetRowNum As Integer = 0
                        TotalSheet = Math.DivRem(view1.Rows.Count, TotalCol, temp)
                        If temp = 0 Then
                            SheetRowNum = view1.Rows.Count - TotalCol
                        Else
                            SheetRowNum = TotalCol * TotalSheet
                        End If
                        .InsertRow(curRowIndex + 1, SheetRowNum, MainTableIndex)
                    End If
                    RowsNow = 0
                    For Each dr In view1.Rows

                        ' Column settings are bracketed field names such as "[total]", and the
                        ' brackets are stripped to read dr. Numeric values of zero or below are
                        ' skipped, and a "[1]" in column 1 writes the running number
                        ' ApportionRowCurrentNo - curRowIndex + 1.
                        For rowIndex = 1 To .GetCols(MainTableIndex) - 1
                            If strSetting(1) & "" = "[1]" And rowIndex = 1 Then
                                .SetCellString(1, ApportionRowCurrentNo, MainTableIndex, ApportionRowCurrentNo - curRowIndex + 1)
                            ElseIf (strSetting(rowIndex) & "").Length > 2 Then
                                Dim tempFieldName As String = strSetting(rowIndex).Substring(1, strSetting(rowIndex).Length - 2)
                                If dr(tempFieldName) IsNot DBNull.Value Then
                                    If IsNumeric(dr(tempFieldName)) And colFormat(rowIndex) > 0 Then
                                        If dr(tempFieldName) > 0 Then
                                            Dim sval As Decimal = dr(tempFieldName)
                                            Dim strtemp As String = New String("0"c, colFormat(rowIndex))
                                            ' Rounds to colFormat decimals before writing: with 3
                                            ' decimals the pattern is "#.000", so 0.123456 becomes
                                            ' 0.123.
                                            sval = Format$(sval, "#." & strtemp)
                                            .SetCellDouble(rowIndex, ApportionRowCurrentNo, MainTableIndex, CType(sval, Double))
                                        End If
                                    Else
                                        Dim strV As String = dr(tempFieldName)
                                        .SetCellString(rowIndex, ApportionRowCurrentNo, MainTableIndex, strV)
                                    End If
                                End If
                            End If
                        Next
                        ApportionRowCurrentNo += 1
                        RowsNow = RowsNow + 1
                    Next

                    WriteWorkSheet = True
                End With
            Catch ex As Exception
                ' Any failure while filling the sheet is shown and reports False instead of
                ' throwing.
                MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                WriteWorkSheet = False
            End Try

        Catch ex As Exception
            ' Query and temporary-table failures land here, and the Finally block still unlocks
            ' the connection.
            MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteWorkSheet = False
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

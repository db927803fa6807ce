' Builds the independent-cost estimate sheet and supplies two shared helpers for writing row data.
' WriteWorkSheet loads the saved print options, running the SetReportFormat dialog first when none
' exist. It then reads the sort row with sortid 5 and the rows of PR_Report_ProjTableFixture, and
' writes each sort's rows through a filtered view. The IsPrintPercentChangne option swaps price
' and amount on "%" rows; otherwise the amount and price columns are resized afterwards.
' FillCellData writes one row from bracketed field markers, expanding the decode markers through
' getDeCodeNum, which lists the ration codes linked to a row's priceId.
Imports ReportPluginSD.ReportCommon
Imports System.Data.SqlClient
Imports ZalbeRex.DataAccess
Imports VbLibrary.DataLayer
Imports option_report

Public Class ReportProjDepend
	Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

	Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
		MyBase.New(theModule)
	End Sub

	Protected Overrides ReadOnly Property ReportName() As String
		Get
			ReportName = "1.10、独立费用概算表"
		End Get
	End Property

	Public Overrides ReadOnly Property ReportSortName() As String
		Get
			ReportSortName = "1、概算表"
		End Get
	End Property

	Protected Overrides ReadOnly Property TempletFileName() As String
		Get
			TempletFileName = "概算表_独立费用概算表.cll"
		End Get
	End Property

	''' <summary>
	''' The connection stays locked for the whole fill and is unlocked in the outer Finally on
	''' every path. Any exception outside the inner Try is shown in a message, and the function
	''' then returns False.
	''' </summary>
	Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
		Try
			Me._Module.LockConnection()

			Dim intHzRowCount As Integer
			Dim intHzColCount As Integer
			Dim Table_Pars As frm_Table_Pars

			Dim intNumDigital() As Integer
			Dim itemSetup As String()
			Dim strField As String

			Dim SqlStr As String
			Dim dsSortName, ds As DataTable
			Dim objOption As Object

			Dim blnIsPercentChangeToAMount As Boolean

			Dim TmpSheet As Short
			Dim intMinMainRowCount As Integer
			Dim intMinCol As Integer
			Dim intMaxCol As Integer
			Dim intMinMainRow As Integer
			Dim intBeginInsertRow As Integer
			Dim intCurrentFillMainRow As Integer
			Dim ReportInputData As Boolean

			' When nothing is stored, SetReportFormat shows the dialog and, since the old option
			' is Nothing, saves the choice before it is loaded again; the result is then cast to
			' frm_Table_Pars.
			objOption = LoadOption()
			If objOption Is Nothing Then
				SetReportFormat()
				objOption = LoadOption()
			End If
			Table_Pars = objOption
			blnIsPercentChangeToAMount = Table_Pars.IsPrintPercentChangne
			Dim forlevel As Integer
			forlevel = Table_Pars.Level
			' Only the sort with sortid 5 is read, so the outer loop runs once per matching row;
			' the procedure's rows are narrowed to each sort through DefaultView below.
			SqlStr = "SELECT sortID, sortcode,sortname ,SortTotal,SortFixtureTotal  FROM ProjTableSort where sortid=5 "
			dsSortName = SqlHelper.ExecuteDataset(Me._Module.Connection, CommandType.Text, SqlStr).Tables(0)
			ds = SqlHelper.ExecuteDataset(Me._Module.Connection, CommandType.Text, "exec PR_Report_ProjTableFixture 5,1").Tables(0)

			Dim pb As New ReportPluginSD.frmReportPB
			pb.Show()

			Try
				With cell
					Dim amountCol As Object
					Dim priceCol As Object

					'取封底行列数
					.ReDraw()
					.Refresh()
					.PrintGetBottomTitle(intHzColCount, intHzRowCount)

					'读取表体格式
					TmpSheet = beginSheetIndex
					Call ReportGetTableProperty(cell, CType(TmpSheet, Short), intMinCol, intMinMainRowCount, intMaxCol, intMinMainRow, itemSetup, intNumDigital, False)
					intCurrentFillMainRow = intMinMainRow
					intBeginInsertRow = 1
					intMinMainRow = 0
					Call ReportGetTableProperty(cell, CType(TmpSheet, Short), intMinCol, intMinMainRowCount, intMaxCol, intMinMainRow, itemSetup, intNumDigital, True)
					ReportCommon.ReportSetGysOrGs(_Module, cell, CType(TmpSheet, Short), intMaxCol, intMinMainRow, False)
					' The bar's range is the number of sort rows; each pass adds one, and the loop
					' stops early when PBAdd returns True.
					pb.setPB(dsSortName.Rows.Count, 0)

					amountCol = 0
					priceCol = 0
					'逐行逐列生成表格 除表体外
					For Each DtRow As DataRow In dsSortName.Rows
						If pb.PBAdd(1) Then
							Exit For
						End If
						Dim sortID As Integer
						sortID = DtRow("Sortid")
						'写分类名称
						Call ReportFillHeadBotton(Me._Module, cell, CType(TmpSheet, Short), Nothing, 1, intMinMainRow, intMinMainRow + intMinMainRowCount, intMinCol)
						'需要插入行
						If ds.Rows.Count > intMinMainRowCount Then
							Try
								Dim remain As Integer = 0
								Dim divResult As Integer = 0
								Dim rowCount As Integer = 0
								divResult = Math.DivRem(ds.Rows.Count, intMinMainRowCount, remain)
								If remain = 0 Then
									rowCount = ds.Rows.Count - intMinMainRowCount
								Else
									rowCount = intMinMainRowCount * divResult
								End If
								cell.InsertRow(intMinMainRow + 1, rowCount, TmpSheet)
							Catch ex As Exception
								MessageBox.Show(ex.StackTrace)
							End Try
						End If

						cell.ClearArea(1, intMinMainRow, intMaxCol, intMinCol, TmpSheet, 1)

						' The filter limits the inner loop to rows of this sortID and stays set on
						' the table's default view after the loop.
						ds.DefaultView.RowFilter = "sortID =" & sortID
						For i As Integer = 0 To ds.DefaultView.Count - 1
							'逐行读取数据
							Dim dr As DataRow = ds.DefaultView(i).Row
							'百分比转化为金额
							If blnIsPercentChangeToAMount AndAlso CType(dr("unit"), String).Trim = "%" Then
								Dim tmpV As Decimal
								tmpV = dr("price")
								dr("price") = dr("amount")
								dr("amount") = tmpV
							End If
							For j As Integer = 1 To cell.GetCols(TmpSheet) - 1
								If (itemSetup(1) & "" = "[1]") And j = 1 Then
									'如果是序号则按顺序号填
									cell.SetCellString(1, intCurrentFillMainRow, TmpSheet, CStr(intCurrentFillMainRow - intMinMainRow + 1))
								ElseIf (itemSetup(j) & "").Length > 2 Then
									strField = itemSetup(j)
									strField = strField.Substring(1, strField.Length - 2)
									' The indexes of the columns showing amount and price are
									' remembered for the width adjustment after the loop; they
									' stay 0 when no marker names them.
									If strField.ToLower.Equals("amount") Then
										amountCol = j
									End If
									If strField.ToLower.Equals("price") Then
										priceCol = j
									End If
									If dr.Item(strField) Is DBNull.Value Then
										'空数据
									Else
										' Only positive numbers are written, after rounding to the
										' column's digits; zero and negatives leave the cell
										' empty, and numbers in a zero-digit column are written as
										' text.
										If IsNumeric(dr(strField)) And intNumDigital(j) > 0 Then
											'数字
											If dr(strField) > 0 Then
												Dim DataTmp As Decimal
												Dim DigStr As String
												DataTmp = dr(strField)
												DigStr = New String("0", intNumDigital(j))
												DataTmp = Format(DataTmp, "#." & DigStr)
												cell.SetCellDouble(j, intCurrentFillMainRow, TmpSheet, Convert.ToDouble(DataTmp))
											End If
										Else
											'文字
											Dim Data As String
											Data = dr(strField)
											cell.SetCellString(j, intCurrentFillMainRow, TmpSheet, Data)
										End If
									End If
								End If
							Next
							intCurrentFillMainRow = intCurrentFillMainRow + 1
						Next
					Next
					' Best-fit widths are applied only when no swap was requested, using the
					' column indexes found during the fill.
					If Not blnIsPercentChangeToAMount Then

						cell.SetColWidth(1, cell.GetColBestWidth(amountCol), amountCol, TmpSheet)

						cell.SetColWidth(1, cell.GetColBestWidth(priceCol), priceCol, TmpSheet)
					End If

				End With
				ReportInputData = True
			Catch ee As Exception
				' The progress form is closed here and again after the Try, so it is closed on
				' both the success and the failure path.
				ReportInputData = False
				pb.Close()
				MessageBox.Show(ee.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Finally
			End Try
			pb.Close()
			pb = Nothing
			Return ReportInputData
		Catch ex As Exception
			MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			Me._Module.UnLockConnection()
		End Try
	End Function
	''' <summary>
	''' Writes one DataRow into curRow across columns 1 to ColCount, following the markers in
	''' strFiled. "[DECODE]" and "[DECODEANDNUM]" cells get the text built by getDeCodeNum; other
	''' markers are stripped to a column name and written with the same positive-only rounding rule.
	''' Any exception ends the row silently through the empty Catch, leaving later columns
	''' unwritten.
	''' </summary>
	Public Shared Function FillCellData(ByVal item As ZalbeRex.PrjModule, _
	  ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, _
	  ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)
		Try
			Dim strField As String
			Dim intCol As Integer

			Dim Data As String
			Dim stemp As String
			Dim DataTmp As Decimal
			Dim DigStr As String
			With cell
				For intCol = 1 To ColCount
					If strFiled(intCol).Length > 2 Then
						If strFiled(intCol) = "[DECODEANDNUM]" Or strFiled(intCol) = "[DECODE]" Then
							stemp = getDeCodeNum(item, DtRow, strFiled(intCol))
							.SetCellString(intCol, curRow, curSheet, stemp)
						Else
							strField = strFiled(intCol)
							strField = strField.Substring(1, strField.Length - 2)
							If DtRow(strField) Is DBNull.Value Then
								'空数据
							Else
								If IsNumeric(DtRow(strField)) And intNumDigital(intCol) > 0 Then
									'数字
									If DtRow(strField) > 0 Then
										DataTmp = DtRow(strField)
										DigStr = New String("0", intNumDigital(intCol))
										DataTmp = Format(DataTmp, "#." & DigStr)
										.SetCellDouble(intCol, curRow, curSheet, Convert.ToDouble(DataTmp))
									End If
								Else
									'文字
									Data = DtRow(strField)
									.SetCellString(intCol, curRow, curSheet, Data)
								End If
							End If
						End If
					End If
				Next
			End With
		Catch ex As Exception
		End Try
	End Function
	''' <summary>
	''' Lists the ration codes linked to the row's priceId, joined by commas. Codes longer than two
	''' characters lose up to two leading non-digit characters: "AB123" becomes "123" and "ABC12"
	''' becomes "C12", while "X1" is kept. With "[DECODEANDNUM]" each code is followed by "*" and
	''' its amount, so code "A12" with amount 2.5 gives "12*2.5". A key matching neither marker
	''' returns Nothing.
	''' </summary>
	Public Shared Function getDeCodeNum(ByVal item As ZalbeRex.PrjModule, ByVal dtRow As DataRow, ByVal strKey As String) As String
		Try
			Dim strDeCoderation As String
			If strKey.ToUpper = "[DECODE]" Then
				Dim dsRation As DataTable
				Dim SqlStr As String
				Dim strTmp As String
				SqlStr = "select A.rationcode , B.amount " & _
				" from ProjRation A, ProjPriceAndRation B " & _
				" where   a.rationid=B.rationid and  B.priceid=@priceId"
				dsRation = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, SqlStr, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
				For Each dr As DataRow In dsRation.Rows
					strTmp = Trim(dr.Item(0))
					If strTmp.Length > 2 Then
						If Left(strTmp, 1) <> "0" And Left(strTmp, 1) <> "1" _
						  And Left(strTmp, 1) <> "2" And Left(strTmp, 1) <> "3" _
						  And Left(strTmp, 1) <> "4" And Left(strTmp, 1) <> "5" _
						  And Left(strTmp, 1) <> "6" And Left(strTmp, 1) <> "7" _
						  And Left(strTmp, 1) <> "8" And Left(strTmp, 1) <> "9" Then
							strTmp = Right(strTmp, strTmp.Length - 1)
							If Left(strTmp, 1) <> "0" And Left(strTmp, 1) <> "1" _
							  And Left(strTmp, 1) <> "2" And Left(strTmp, 1) <> "3" _
							  And Left(strTmp, 1) <> "4" And Left(strTmp, 1) <> "5" _
							  And Left(strTmp, 1) <> "6" And Left(strTmp, 1) <> "7" _
							  And Left(strTmp, 1) <> "8" And Left(strTmp, 1) <> "9" Then
								strTmp = Right(strTmp, strTmp.Length - 1)
							End If
						End If
					End If
					' Each code is added after a comma, and the leading comma is dropped below, so
					' codes "X12" and "34" give "12,34".
					strDeCoderation = strDeCoderation & "," & strTmp
				Next
				' With no ration rows, strDeCoderation is still Nothing, so reading Length throws
				' and the Catch returns an empty string.
				If strDeCoderation.Length > 0 Then
					strDeCoderation = Right(strDeCoderation, strDeCoderation.Length - 1)
				End If
			ElseIf strKey.ToUpper = "[DECODEANDNUM]" Then
				Dim dsRation As DataTable
				Dim SqlStr As String
				Dim strTmp As String
				SqlStr = "select A.rationcode , B.amount " & _
				" from ProjRation A, ProjPriceAndRation B " & _
				" where   a.rationid=B.rationid and  B.priceid=@priceId"
				dsRation = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, SqlStr, New SqlParameter("@priceId", dtRow("priceId"))).Tables(0)
				For Each dr As DataRow In dsRation.Rows
					strTmp = Trim(dr.Item(0))
					If strTmp.Length > 2 Then
						If Left(strTmp, 1) <> "0" And Left(strTmp, 1) <> "1" _
						  And Left(strTmp, 1) <> "2" And Left(strTmp, 1) <> "3" _
						  And Left(strTmp, 1) <> "4" And Left(strTmp, 1) <> "5" _
						  And Left(strTmp, 1) <> "6" And Left(strTmp, 1) <> "7" _
						  And Left(strTmp, 1) <> "8" And Left(strTmp, 1) <> "9" Then
							strTmp = Right(strTmp, strTmp.Length - 1)
							If Left(strTmp, 1) <> "0" And Left(strTmp, 1) <> "1" _
							  And Left(strTmp, 1) <> "2" And Left(strTmp, 1) <> "3" _
							  And Left(strTmp, 1) <> "4" And Left(strTmp, 1) <> "5" _
							  And Left(strTmp, 1) <> "6" And Left(strTmp, 1) <> "7" _
							  And Left(strTmp, 1) <> "8" And Left(strTmp, 1) <> "9" Then
								strTmp = Right(strTmp, strTmp.Length - 1)
							End If
						End If
					End If
					' Val turns an empty or non-numeric amount into 0, giving entries such as
					' "12*0".
					strDeCoderation = strDeCoderation & "," & strTmp & "*" & Val(Trim(dr.Item(1) & ""))
				Next
				If strDeCoderation.Length > 0 Then
					strDeCoderation = Right(strDeCoderation, strDeCoderation.Length - 1)
				End If
			End If
			Return strDeCoderation
		Catch ex As Exception
			Return ""
		End Try
	End Function

	Public Overrides ReadOnly Property NeedSetFormat() As Boolean
		Get
			Return True
		End Get
	End Property

	''' <summary>
	''' Prefills the dialog from the saved options or from defaults and reads the choices after it
	''' closes. It saves them when nothing was stored or Equals reports a difference, and returns
	''' True only when it saved; otherwise it returns False.
	''' </summary>
	Public Overrides Function SetReportFormat() As Boolean
		Dim objOption As Object

		objOption = LoadOption()

		Dim f As New frmDependForPercent

		With f
			If objOption Is Nothing Then
				.blnPrintSon = False
				.Level = 0
			Else
				Dim OldOptions As frm_Table_Pars
				OldOptions = CType(objOption, frm_Table_Pars)
				.loadSet(OldOptions.IsPrintPercentChangne, OldOptions.Level)
			End If
		End With
		f.ShowDialog()
		Dim NewOptions As frm_Table_Pars
		NewOptions = New frm_Table_Pars
		' The dialog's blnPrintSon value becomes the IsPrintPercentChangne flag that
		' WriteWorkSheet uses to swap price and amount; both values are read before Dispose.
		NewOptions.IsPrintPercentChangne = f.blnPrintSon
		NewOptions.Level = f.Level
		f.Dispose()
		Dim Pars As Object
		Pars = NewOptions

		If (objOption Is Nothing) OrElse (Not objOption.Equals(Pars)) Then
			SaveOption(Pars)
			SetReportFormat = True
		End If
	End Function
End Class

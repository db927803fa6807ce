' Fills the first sheet of a cell-control workbook with project total estimate rows returned by a
' stored procedure. WriteWorkSheet picks the procedure from the ITEMSETUP setting and reads the
' template body layout through ReportGetTableProperty. It then fills the header and footer and
' grows the body with inserted rows when the data outnumber the template rows. Last, it writes
' each data row cell by cell, steered by the itemSetup markers: "[1]" in column 1 numbers rows,
' and a bracketed name picks a column of the result table.
Imports ReportPluginSD.ReportCommon
Imports ZalbeRex.DataAccess
Imports VbLibrary.DataLayer

Public Class ReportAllGys
	Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase

	Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
		MyBase.New(theModule)
	End Sub

	Protected Overrides ReadOnly Property ReportName() As String
		Get
			ReportName = "1.01、工程总概算表"
		End Get
	End Property

	Public Overrides ReadOnly Property ReportSortName() As String
		Get
			ReportSortName = "1、概算表"
		End Get
	End Property

	Protected Overrides ReadOnly Property TempletFileName() As String
		Get
			TempletFileName = "概算表_总概算表.cll"
		End Get
	End Property

	Public Overrides ReadOnly Property NeedSetFormat() As Boolean
		Get
			NeedSetFormat = False
		End Get
	End Property

	''' <summary>
	''' Having no body, it returns False, and NeedSetFormat above reports that this report needs no
	''' format step.
	''' </summary>
	Public Overrides Function SetReportFormat() As Boolean

	End Function

	Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
		Try
			Me._Module.LockConnection()

			Dim intHzRowCount As Integer
			Dim intHzColCount As Integer
			Dim ds As DataTable
			Dim sp As String
			Dim ral As Integer

			Dim TmpSheet As Short
			Dim intMinMainRowCount As Integer
			Dim intMinCol As Integer
			Dim intMaxCol As Integer
			Dim intMinMainRow As Integer
			Dim intBeginInsertRow As Integer
			Dim intCurrentFillMainRow As Integer
			Dim itemSetup As String()
			Dim intNumDigital() As Integer
			Dim ReportInputData As Boolean

			sp = "PR_Report_totalGys"
			' Reads the first ITEMSETUP row; an empty table throws, and the outer Catch
			' shows it and returns False. A RATIONSORT of 100 or 200 selects the _2007
			' procedure.
			ral = CType(SqlHelper.ExecuteDataset(Me._Module.Connection, CommandType.Text, "SELECT RATIONSORT FROM ITEMSETUP").Tables(0).Rows(0)("rationsort"), Integer)
			If ral = 100 Or ral = 200 Then
				sp = "PR_Report_totalGys_2007"
			End If
			ds = SqlHelper.ExecuteDataset(Me._Module.Connection, CommandType.StoredProcedure, sp).Tables(0)
			' The progress form is shown and closed at once, so nothing reports progress while the
			' rows are written.
			Dim pb As New frmReportPB
			pb.Show()
			pb.Close()

			Try
				With cell
					'取封底行列数
					.ReDraw()
					.Refresh()
					.PrintGetBottomTitle(intHzColCount, intHzRowCount)

					'读取表体格式
					Dim intSum As Integer
					TmpSheet = beginSheetIndex
					' There are two layout reads: the first one's body row is kept in
					' intCurrentFillMainRow as the first row to write, and intMinMainRow is zeroed
					' before the second read with the True flag.
					Call ReportGetTableProperty(cell, CType(TmpSheet, Short), intMinCol, intMinMainRowCount, intMaxCol, intMinMainRow, itemSetup, intNumDigital, False)
					intCurrentFillMainRow = intMinMainRow
					intBeginInsertRow = 1
					intMinMainRow = 0
					Call ReportGetTableProperty(cell, CType(TmpSheet, Short), intMinCol, intMinMainRowCount, intMaxCol, intMinMainRow, itemSetup, intNumDigital, True)
					Call ReportFillHeadBotton(Me._Module, cell, CType(TmpSheet, Short), Nothing, 1, intMinMainRow, intMinMainRow + intMinMainRowCount, intMinCol)
					Call ReportCommon.ReportSetGysOrGs(_Module, cell, CType(TmpSheet, Short), intMaxCol, intMinMainRow, False)
					' Insertion tops the body up in whole template blocks. Example: 10 template
					' rows and 25 data rows give DivRem 2 remainder 5, so 20 rows are inserted for
					' 30 in all, and 30 data rows give 3 remainder 0, so 20 are inserted for
					' exactly 30. A zero template row count makes DivRem throw; the inner Catch
					' only shows the stack trace and the fill goes on.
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
					Dim strField As String
					For Each DtRow As DataRow In ds.Rows
						For j As Integer = 1 To cell.GetCols(TmpSheet) - 1
							' Appending an empty string turns a Nothing marker into text, so the
							' test does not throw; the serial number is the row's offset from
							' intMinMainRow plus one.
							If (itemSetup(1) & "" = "[1]") And j = 1 Then
								'如果是序号则按顺序号填
								cell.SetCellString(1, intCurrentFillMainRow, TmpSheet, CStr(intCurrentFillMainRow - intMinMainRow + 1))
							ElseIf (itemSetup(j) & "").Length > 2 Then
								' The marker's first and last characters are stripped to give the
								' result column name; markers of two characters or fewer leave the
								' cell untouched.
								strField = itemSetup(j)
								strField = strField.Substring(1, strField.Length - 2)

								If DtRow.Item(strField) Is DBNull.Value Then
									'空数据
								Else
									' Numeric values are rounded to intNumDigital(j) places, and
									' only positive ones are written, so zero and negative cells
									' stay empty; a column with zero digits falls through to the
									' text branch. Example: 1234.567 with 2 digits formats as
									' "1234.57" and is written as 1234.57.
									If IsNumeric(DtRow(strField)) And intNumDigital(j) > 0 Then
										'数字
										If DtRow(strField) > 0 Then
											Dim DataTmp As Decimal
											Dim DigStr As String
											DataTmp = DtRow(strField)
											DigStr = New String("0", intNumDigital(j))
											DataTmp = Format(DataTmp, "#." & DigStr)
											cell.SetCellDouble(j, intCurrentFillMainRow, TmpSheet, Convert.ToDouble(DataTmp))
										End If
									Else
										'文字
										Dim Data As String
										Data = DtRow(strField)
										cell.SetCellString(j, intCurrentFillMainRow, TmpSheet, Data)
									End If
								End If
							End If
						Next
						intCurrentFillMainRow = intCurrentFillMainRow + 1
						intSum = intSum + 1
					Next
				End With
				ReportInputData = True
			Catch ee As Exception
				' The message is shown, and ReportInputData is set to False and returned.
				MessageBox.Show("总概算表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
				ReportInputData = False
			Finally
			End Try
			' This is reached only after the inner Try completes; if the outer Catch runs instead,
			' the function returns the default False.
			Return ReportInputData
		Catch ex As Exception
			MessageBox.Show(ex.Message, "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			Me._Module.UnLockConnection()
		End Try
	End Function
End Class

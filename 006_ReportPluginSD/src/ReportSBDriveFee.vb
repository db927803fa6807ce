''' <summary>
''' Builds the main-equipment freight rate sheet from every row of PriceFeeForSBDrive, in the order
''' the query returns them. WriteWorkSheet reads the template layout twice. The first data row comes
''' from the first read, while the header fill and row mapping use the second. When there are more
''' records than the template's loop rows, rows are inserted below the header, and each record is
''' then written to one sheet row by matching the bracketed field names in the template to data
''' columns. A "[1]" field in column 1 receives a running serial number, and SBFrom values 1 and 2
''' are shown as 国产 and 进口.
''' </summary>
Public Class ReportSBDriveFee
    Inherits ZalbeRex.DataAccess.PrjReport.ReportClass.ReportBase
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        MyBase.New(theModule)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "3.04、主要设备运杂费率计算表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "3、概算附件附表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "概算附件附表_主要设备运杂费率计算表.cll"
        End Get
    End Property

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean

    End Function

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Try
            Me._module.LockConnection()
            Dim AbsoluteRow As Integer '绝对行
            Dim strSql As String = "SELECT * FROM DBO.PriceFeeForSBDrive "
            Dim dt As System.Data.DataTable = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(Me._module.Connection, CommandType.Text, strSql).Tables(0)
            Dim frmPB As New frmReportPB
            Call frmPB.Show()
            frmPB.Close()
            Try

                With cell
                    .ReDraw()
                    .Refresh()
                    Dim nHead As Integer
                    Dim nTable As Integer
                    .PrintGetBottomTitle(nHead, nTable)
                    Dim TmpSheet As Int16 = beginSheetIndex
                    Dim nBodyStart As Integer
                    Dim nAmplifier As Integer
                    Dim nCols As Integer
                    Dim nFh As Integer
                    Dim strFiledCol() As String
                    Dim intDigital() As Integer
                    '获得表头起始行和高度
                    Call ReportCommon.ReportGetTableProperty(cell, TmpSheet, nBodyStart, nAmplifier, nCols, nFh, strFiledCol, intDigital, False)
                    ' The first data row is taken from the header height of this first call. The
                    ' second call, with True as its last argument, supplies the values used from
                    ' here on.
                    AbsoluteRow = nFh
                    Dim abs_Row As Integer = 1
                    nFh = 0
                    Call ReportCommon.ReportGetTableProperty(cell, TmpSheet, nBodyStart, nAmplifier, nCols, nFh, strFiledCol, intDigital, True)
                    Call ReportCommon.ReportFillHeadBotton(Me._module, cell, TmpSheet, Nothing, 1, nFh, nFh + nAmplifier, nBodyStart)
                    Dim Row_Temp As Integer
                    '插入行
                    If dt.Rows.Count > nAmplifier Then
                        Dim j As Integer = 0
                        Dim i As Integer = 0
                        Row_Temp = 0
                        i = Math.DivRem(dt.Rows.Count, nAmplifier, j)
                        If j = 0 Then
                            Row_Temp = dt.Rows.Count - nAmplifier
                        Else
                            Row_Temp = nAmplifier * i
                        End If
                        .InsertRow(nFh + 1, Row_Temp, TmpSheet)
                    End If
                    Dim k As Integer
                    Dim strFiled As String
                    For Each dr As DataRow In dt.Rows
                        Dim l As Integer
                        For k = 1 To (.GetCols(TmpSheet) - 1)
                            '序号列的处理
                            If strFiledCol(1) & "" = "[1]" And k = 1 Then
                                ' The serial is AbsoluteRow − nFh + 1. If AbsoluteRow starts equal
                                ' to nFh, the first record is numbered 1.
                                .SetCellString(1, AbsoluteRow, TmpSheet, AbsoluteRow - nFh + 1)
                            ElseIf Len(strFiledCol(k)) > 2 Then
                                strFiled = strFiledCol(k).Substring(1, strFiledCol(k).Length - 2)

                                ' A template field with no matching data column throws here and
                                ' ends the fill with the error message.
                                If dr.Item(strFiled) IsNot DBNull.Value Then
                                    If IsNumeric(dr(strFiled)) And intDigital(k) > 0 Then
                                        If (dr(strFiled)) > 0 Then
                                            Dim decTmp As Decimal = CDec(dr.Item(strFiled))
                                            Dim strTmp As String = New String("0"c, intDigital(k))
                                            decTmp = Format(decTmp, "#." & strTmp)
                                            .SetCellDouble(k, AbsoluteRow, TmpSheet, decTmp)
                                        End If
                                    Else
                                        Dim strvalue As String
                                        ' This branch is reached only for non-numeric values or
                                        ' fields with digit count 0. SBFrom values other than 1 or
                                        ' 2 leave strvalue unset.
                                        If strFiled = "SBFrom" Then
                                            If dr.Item(strFiled) = 1 Then
                                                strvalue = "国产"
                                            End If
                                            If dr.Item(strFiled) = 2 Then
                                                strvalue = "进口"
                                            End If
                                        Else
                                            strvalue = dr.Item(strFiled)
                                        End If


                                        .SetCellString(k, AbsoluteRow, TmpSheet, strvalue)
                                    End If

                                End If

                            End If
                        Next
                        AbsoluteRow += 1
                        l += 1
                    Next
                End With
                Return True
            Catch ex As Exception
                MessageBox.Show("主要设备运杂费率计算表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        Catch ex As Exception
            MessageBox.Show("主要设备运杂费率计算表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            ' The connection is released whether the fill returned True, False, or failed.
            Me._module.UnLockConnection()
        End Try

    End Function

End Class

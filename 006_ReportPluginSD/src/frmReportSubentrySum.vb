' Builds a reorderable checked list of fee names for a report and turns the user's choices into
' the comma-separated string strSetup. The caller sets sql, strSetup, intLx and intLx001, then
' calls loadData, which queries distinct fee names and checks those named in strSetup. The up and
' down buttons swap neighbouring items along with their check marks. btnConfig_Click writes the
' checked names, in list order, back into strSetup, so strSetup is both the input and the output
' of the form.
Imports VbLibrary.DataLayer

Public Class frmReportSubentrySum
    ''' <summary>
    ''' Connection used by loadData's query; it must be assigned before loadData runs.
    ''' </summary>
    Public sql As System.Data.SqlClient.SqlConnection
    ''' <summary>
    ''' Holds a leading comma, the checked names in order, and then the flags "_True"/"_False" for
    ''' ckbRepeat and "_UsedTrue"/"_UsedFalse" for CkbShowUsed.
    ''' </summary>
    Public strSetup As String
    Public strPriceDiffFee As String
    Public intLx As Short
    Public intLx001 As Short

    '=====================================================
    '加载数据
    Public Function loadData()
        Dim dt As DataTable
        '默认固定费用
        Dim sqlText As String = "select A.treecode,case A.name when '合计' then '单价'else A.name end as name ,A.calBase,case A.name when '合计' then 0 else 1 end as orderId from ( select distinct treecode, name,calbase from ItemFetchFee    where isShow=1 and feesortid in(select distinct feesortid from projprice ) )A  order by orderId, A.treecode "
        If intLx = 100 Then
            ' With intLx 100 there is no rename and no orderId, so rows are ordered by treecode
            ' only.
            sqlText = "select A.treecode, A.name ,A.calBase from ( select distinct treecode, name,calbase from ItemFetchFee    where isShow=1 and feesortid in(select distinct feesortid from projprice ) )A  order by  A.treecode "
        End If
        ' A missing setup gets only the two flags, so the next check treats it as having no names.
        If strSetup Is Nothing Then strSetup = "_False,_UsedFalse"
        ' A setup that begins with a flag carries no names, so a default name list is put in
        ' front. For example, "_False,_UsedFalse" becomes ",单价,人工费,…,税金,_False,_UsedFalse", and
        ' intLx 1 also adds 小计.
        If strSetup.TrimStart(","c).StartsWith("_") Then
            If intLx = 1 Then
                strSetup = ",单价,人工费,材料费,机械使用费,其他直接费,现场经费,间接费,企业利润,利润,税金,小计," & strSetup.TrimStart(","c)
            Else
                strSetup = ",单价,人工费,材料费,机械使用费,其他直接费,现场经费,间接费,企业利润,利润,税金," & strSetup.TrimStart(","c)
            End If
        End If
        ' These branches replace the setup completely and hide both checkboxes; the intLx001
        ' branch runs last, so its list wins when both values are 100.
        If intLx = 100 Then
            strSetup = ",其他直接费,现场经费,间接费,企业利润,利润,税金,合计"
            ckbRepeat.Visible = False
            CkbShowUsed.Visible = False
        End If
        If intLx001 = 100 Then
            strSetup = ",其他直接费,现场经费,间接费,企业利润,利润,税金"
            ckbRepeat.Visible = False
            CkbShowUsed.Visible = False
        End If

        dt = SqlHelper.ExecuteDataset(sql, CommandType.Text, sqlText).Tables(0)
        Dim i, j As Int32
        Dim k As Short
        Dim bln As Boolean
        Dim Row As DataRow
        Dim arrFields() As String

        '加载已设置好的顺序
        arrFields = strSetup.Split(CChar(","))
        ' Only the "_False" and "_UsedFalse" flags are checked for, so a setup with no flags
        ' leaves both boxes checked.
        If Array.IndexOf(arrFields, "_False") >= 0 Then
            ckbRepeat.Checked = False
        Else
            ckbRepeat.Checked = True
        End If
        If Array.IndexOf(arrFields, "_UsedFalse") >= 0 Then
            CkbShowUsed.Checked = False
        Else
            CkbShowUsed.Checked = True
        End If
        ' Items are added in query-row order, not in strSetup's order; a name already in the list
        ' (compared after trimming) is skipped, so calling loadData again adds no duplicates.
        With chkLst
            For Each Row In dt.Rows
                bln = False
                For k = 0 To .Items.Count - 1
                    If Trim(Row("name")) = Trim(.Items(k)) Then
                        bln = True
                        Exit For
                    End If
                Next k
                If bln = False Then
                    .Items.Add(Row("Name")) '添加条目
                    For i = 0 To arrFields.Length - 1
                        '确定选中标志
                        If Row("Name") = arrFields(i) Then
                            .SetItemChecked(.Items.Count - 1, True)
                        End If
                    Next i
                    ' Only a row whose calbase is exactly "{机械使用费}" adds the extra entries 一类费 and
                    ' 二类费 after it, each checked if strSetup names it.
                    If Row("calbase") = "{机械使用费}" Then
                        .Items.Add("一类费")
                        For i = 0 To arrFields.Length - 1
                            '确定选中标志
                            If "一类费" = arrFields(i) Then
                                .SetItemChecked(.Items.Count - 1, True)
                            End If
                        Next i
                        .Items.Add("二类费")
                        For j = 0 To arrFields.Length - 1
                            '确定选中标志
                            If "二类费" = arrFields(j) Then
                                .SetItemChecked(.Items.Count - 1, True)
                            End If
                        Next j
                    End If
                End If
            Next Row
        End With
    End Function

    '===================================================
    '保存
    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        Dim i As Int32

        With chkLst
            ' The string is rebuilt in the current list order, so moves made with the up and down
            ' buttons become the saved order.
            strSetup = ""
            For i = 0 To .Items.Count - 1
                If .GetItemChecked(i) Then
                    strSetup &= "," & .Items(i)
                End If
            Next i
        End With
        If intLx = 100 Then
        Else
            ' For example, checked items A and B with both boxes ticked give
            ' ",A,B,_True,_UsedTrue"; with intLx 100 no flags are appended.
            strSetup = strSetup & ",_" & ckbRepeat.Checked.ToString & ",_Used" & CkbShowUsed.Checked.ToString
        End If

        Me.Close()
    End Sub

    '退出
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel keeps whatever strSetup loadData left, which may already hold the default names
        ' added there.
        Me.Close()
    End Sub

    Private Sub frmReportSubentrySum_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    '上下移按钮启用/禁用
    Private Sub chkLst_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLst.SelectedIndexChanged
        With chkLst
            ' With no selection (-1) the Else branch enables both buttons; the move handlers'
            ' index guards turn a move that cannot happen into a no-op.
            If .SelectedIndex = 0 Then
                ButtonDown.Enabled = True
                ButtonUp.Enabled = False
            ElseIf .SelectedIndex = .Items.Count - 1 Then
                ButtonDown.Enabled = False
                ButtonUp.Enabled = True
            Else
                ButtonDown.Enabled = True
                ButtonUp.Enabled = True
            End If
        End With
    End Sub

    '上移
    Private Sub ButtonUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUp.Click
        Dim strTemp1, strTemp2 As Object

        '需首先满足选择位置不等于第一位置[0]的条件
        With chkLst
            If .SelectedIndex > 0 Then
                ' Check states are read before the swap and then re-applied crosswise, so each
                ' mark travels with its name.
                Dim blnChk1 As Boolean = .GetItemChecked(.SelectedIndex)
                Dim blnChk2 As Boolean = .GetItemChecked(.SelectedIndex - 1)
                strTemp1 = .Items(.SelectedIndex)
                strTemp2 = .Items(.SelectedIndex - 1)
                .Items(.SelectedIndex) = strTemp2
                .Items(.SelectedIndex - 1) = strTemp1
                .SetItemChecked(.SelectedIndex, blnChk2)
                .SetItemChecked(.SelectedIndex - 1, blnChk1)
                ' Moving the selection raises SelectedIndexChanged, which refreshes the button
                ' states for the new position.
                .SelectedIndex = .SelectedIndex - 1
            End If
        End With


    End Sub

    '下移
    Private Sub ButtonDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDown.Click
        Dim strTemp1, strTemp2 As Object

        '需首先满足选择位置不等于最后一个项目的条件
        With chkLst
            ' Also rejects -1 (no selection), so the last item can't move past the end.
            If .SelectedIndex >= 0 AndAlso .SelectedIndex < .Items.Count - 1 Then
                Dim blnChk1 As Boolean = .GetItemChecked(.SelectedIndex)
                Dim blnChk2 As Boolean = .GetItemChecked(.SelectedIndex + 1)
                strTemp1 = .Items(.SelectedIndex)
                strTemp2 = .Items(.SelectedIndex + 1)
                .Items(.SelectedIndex) = strTemp2
                .Items(.SelectedIndex + 1) = strTemp1
                .SetItemChecked(.SelectedIndex, blnChk2)
                .SetItemChecked(.SelectedIndex + 1, blnChk1)
                .SelectedIndex = .SelectedIndex + 1
            End If
        End With
    End Sub

End Class

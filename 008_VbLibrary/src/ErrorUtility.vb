' Turns error results into user messages: numeric return codes in ParseDllError, and DataRow error
' strings in ParseError and GetErrorTip. The message text comes from Resource.Items keys chosen by
' the RowError value. Both row methods finish by clearing the row's errors and rejecting its
' changes, so the row goes back to its last accepted values.
Imports System
Imports System.Data
Public Class ErrorUtility
    ''' <summary>
    ''' Returns True for 0, for -1 after showing an error, and for -2 only when the retry loop
    ''' succeeds. For -3 it shows a timeout error, calls Application.Exit and then returns False, as
    ''' it does for every other code.
    ''' </summary>
    Public Shared Function ParseDllError(ByVal errorCode As Integer) As Boolean
        ' A Static local in a Shared function, so there is one counter for the whole process. It
        ' counts successful recoveries from -2; after two of them, a third -2 makes the method
        ' return False at once without prompting.
        Static Error_NEWrOCK As Integer = 0
        Select Case errorCode
            Case -1
                Resource.ShowError("RUNDLL_ERROR")
                Return True
            Case -2
                '加密锁遗失,重新运行
                If Error_NEWrOCK > 1 Then
                    Return False
                End If

                Dim Bret As Boolean
                ' Loops while the user presses OK, calling ADLL.M(Nothing) each time; a result of
                ' 0 ends the loop with success. Pressing Cancel leaves Bret False, and the
                ' application exits.
                While Resource.ShowOkCancel("ERR_NOROCKEY")
                    If ADLL.M(Nothing) = 0 Then
                        Bret = True
                        Error_NEWrOCK += 1
                        System.Diagnostics.Trace.WriteLine(Error_NEWrOCK.ToString())
                        Exit While
                    End If
                End While

                If Bret = False Then
                    Application.Exit()
                End If
                Return Bret
            Case -3
                Resource.ShowError("ERR_TIMEOUT")
                Application.Exit()
            Case 0
                Return True
        End Select
        Return False

    End Function

    Public Shared Sub ParseError(ByVal row As DataRow, ByVal table As DataLayer.TableBase, ByVal action As DataRowAction, ByVal IgnorKeyRepeat As Boolean)
        If Not row.HasErrors() Then
            Return
        End If

        Dim errorMsg As String

        Dim needReSync As Boolean = False
        ' With IgnorKeyRepeat set, a duplicate-key row is reverted silently, with no message.
        If IgnorKeyRepeat = True AndAlso row.RowError Is "KeyRepeated" Then
            row.ClearErrors()
            row.RejectChanges()
            Return
        End If
        ' Only Add, Change and Delete set a prefix, and the type-specific text is appended after
        ' it. Example: a Change with RowError "USED" shows the ERR_UPDATE text followed by the
        ' ERR_INUSED text.
        Select Case action
            Case DataRowAction.Add
                errorMsg = Resource.Items("ERR_ADD")
                Exit Select
            Case DataRowAction.Change
                errorMsg = Resource.Items("ERR_UPDATE")
                Exit Select
            Case DataRowAction.Delete
                errorMsg = Resource.Items("ERR_DELETE")
                Exit Select
        End Select

        Dim errorType As String = row.RowError

        If errorType = "KeyRepeated" Then '键重复
            Dim key As String = table.GetPrimaryKey(row)
            ' An empty primary-key string falls back to the synchronisation message.
            If key.Length = 0 Then
                errorMsg = errorMsg + Resource.Items("EER_SYNCHRONIZATION")
                needReSync = True
            Else
                errorMsg = errorMsg + key + Resource.Items("ERR_PRIMARYKEY")
            End If
        ElseIf errorType = "SynchronWrite" Then   '多人写冲突
            errorMsg = errorMsg + Resource.Items("EER_SYNCHRONIZATION")
            needReSync = True
        ElseIf errorType = "RelationBreak" Then   '对象消失
            errorMsg = errorMsg + Resource.Items("EER_SYNCHRONIZATION")
            needReSync = True
        ElseIf errorType = "LocalNetworkBreak" Then    '本地网络中断
            errorMsg = errorMsg + Resource.Items("ERR_LOCALNET")
        ElseIf errorType = "RemoteNetworkBreak" Then    '远程网络中断
            errorMsg = errorMsg + Resource.Items("ERR_REMOTENET")
        ElseIf errorType = "SqlServerShutDown" Then    'sql server 停止服务
            errorMsg = errorMsg + Resource.Items("ERR_SQLSHUTDOWN")
        ElseIf errorType = "USED" Then    '冲突
            errorMsg = errorMsg + Resource.Items("ERR_INUSED")
        Else
            errorMsg = errorMsg + Resource.Items("ERR_DONKNOW")
        End If
        MessageBox.Show(errorMsg, "错误", MessageBoxButtons.OK, MessageBoxIcon.Error)
        row.ClearErrors()
        row.RejectChanges()
    End Sub

    ''' <summary>
    ''' Uses the same mapping as ParseError but without the action prefix, and it does not check
    ''' HasErrors. "USED" has no branch here, and an empty RowError also yields the ERR_DONKNOW
    ''' text. Although it only returns a string, it also clears the row's errors and rejects its
    ''' changes.
    ''' </summary>
    Public Shared Function GetErrorTip(ByVal row As DataRow, ByVal table As DataLayer.TableBase) As String
        Dim errorMsg As String = ""

        Dim errorType As String = row.RowError

        If errorType = "KeyRepeated" Then '键重复
            Dim key As String = table.GetPrimaryKey(row)
            If key.Length = 0 Then
                errorMsg = Resource.Items("EER_SYNCHRONIZATION")
            Else
                errorMsg = key + Resource.Items("ERR_PRIMARYKEY")
            End If
        ElseIf errorType = "SynchronWrite" Then   '多人写冲突
            errorMsg = Resource.Items("EER_SYNCHRONIZATION")
        ElseIf errorType = "RelationBreak" Then   '对象消失
            errorMsg = Resource.Items("EER_SYNCHRONIZATION")
        ElseIf errorType = "LocalNetworkBreak" Then    '本地网络中断
            errorMsg = Resource.Items("ERR_LOCALNET")
        ElseIf errorType = "RemoteNetworkBreak" Then    '远程网络中断
            errorMsg = Resource.Items("ERR_REMOTENET")
        ElseIf errorType = "SqlServerShutDown" Then    'sql server 停止服务
            errorMsg = Resource.Items("ERR_SQLSHUTDOWN")
        Else
            errorMsg = Resource.Items("ERR_DONKNOW")
        End If
        row.ClearErrors()
        row.RejectChanges()
        GetErrorTip = errorMsg
    End Function
End Class

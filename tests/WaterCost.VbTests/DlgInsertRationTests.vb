Imports System.Data.SqlClient
Imports System.Threading
Imports VbLibrary.EFunctionReport

' The library module as DlgInsertRation reaches it (late-bound): the selected ration book and the
' command runner; it keeps each command's parameters instead of sending them to a server.
Public Class RecordingFoundationModule
    Public WorldSelectRationsort As Integer = 7
    Public ReadOnly Commands As New List(Of Dictionary(Of String, Object))

    Public Function ExecuteNonQuery(ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters As SqlParameter()) As Integer
        Dim values As New Dictionary(Of String, Object) From {{"text", commandText}}
        For Each p As SqlParameter In commandParameters
            values(p.ParameterName) = p.Value
        Next
        Commands.Add(values)
        Return 1
    End Function
End Class

' 插入定额 (FPrjFoundationRation.GetGridRowFromAddForm): with 继续插入 the dialog writes each
' entry into the chapter itself, and the caller then adds nothing, so the entry confirmed last must
' be written too.
<Collection("WinForms")>
Public Class DlgInsertRationTests

    Private Shared Sub Fill(ByVal dlg As DlgInsertRation, ByVal code As String, ByVal name As String, ByVal number As String)
        dlg.Controls("TextBoxCode").Text = code
        dlg.Controls("TextBoxName").Text = name
        dlg.Controls("TextBoxGGNumric").Text = number
    End Sub

    <Fact>
    Public Sub InsertContinueWritesEveryEntryIntoTheChapterIncludingTheLast()
        Dim module1 As New RecordingFoundationModule()
        Dim failure As Exception = Nothing
        Dim continued, canAdd As Boolean
        Dim lastCode As String = Nothing
        Dim codeAfterContinue As String = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    Dim dlg As New DlgInsertRation(module1, 12)
                                    dlg.Show()
                                    dlg.cmbUnit.Text = "100m³"
                                    dlg.cbxGG.Text = "运距"
                                    Fill(dlg, "10001", "人工挖土", "5")
                                    CType(dlg.Controls("ButtonContinue"), Button).PerformClick()
                                    codeAfterContinue = dlg.Controls("TextBoxCode").Text
                                    Fill(dlg, "10002", "人工挖土", "")
                                    CType(dlg.Controls("ButtonOk"), Button).PerformClick()
                                    continued = dlg.isInsertContinue
                                    canAdd = dlg.isCanAdd
                                    lastCode = dlg._gljcode
                                Catch ex As Exception
                                    failure = ex
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Assert.True(t.Join(60000))
        Assert.Null(failure)

        Assert.Equal("", codeAfterContinue)
        Assert.True(continued)
        Assert.True(canAdd)
        Assert.Equal("10002", lastCode)
        Assert.Equal(2, module1.Commands.Count)
        Dim first As Dictionary(Of String, Object) = module1.Commands(0)
        Assert.Equal("NEW_PR_FoundationRation_Insert", first("text"))
        Assert.Equal(7, first("@RationSort"))
        Assert.Equal(12, first("@TreeID"))
        Assert.Equal("10001", first("@RationCode"))
        Assert.Equal("100m³", first("@Unit"))
        Assert.Equal("运距", first("@NumberSort"))
        Assert.Equal(5.0, first("@Number"))
        ' A blank spec value counts as 0; unit and spec name stay for the next entry.
        Assert.Equal("10002", module1.Commands(1)("@RationCode"))
        Assert.Equal("100m³", module1.Commands(1)("@Unit"))
        Assert.Equal(0.0, module1.Commands(1)("@Number"))
    End Sub

End Class

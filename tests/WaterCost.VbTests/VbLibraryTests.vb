Imports System.IO
Imports System.Threading
Imports C1.Win.C1FlexGrid
Imports VbLibrary

' Settings kept by ConfigManager in these tests; XmlSerializer needs a public type.
Public Class SampleSettings
    Public ServerName As String
    Public UserName As String
    Public RecentServers As New List(Of String)
End Class

' What 008_VbLibrary does without SQL Server: settings, the ration-standard table, the input
' dialog, the About box without a key, grid and editing helpers.
' The dialogs are found through Application.OpenForms, which every thread shares, so these tests
' share the updater tests' collection and never run beside them.
<Collection("WinForms")>
Public Class VbLibraryTests

    ' Runs body on an STA thread of its own; every tick of a timer on that thread hands the open
    ' modal forms to answer (the forms shown with ShowDialog and MessageBox).
    Friend Shared Sub RunUi(ByVal body As Action, ByVal answer As Action(Of Form))
        Dim failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                Dim timer As New Windows.Forms.Timer With {.Interval = 100}
                                AddHandler timer.Tick, Sub()
                                                           For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                               If Not open.InvokeRequired AndAlso open.Visible AndAlso open.Modal Then answer(open)
                                                           Next
                                                       End Sub
                                timer.Start()
                                Try
                                    body()
                                Catch ex As Exception
                                    failure = ex
                                Finally
                                    timer.Dispose()
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Assert.True(t.Join(60000), "the dialog did not close")
        If failure IsNot Nothing Then Throw New Exception("UI thread failed", failure)
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    ' A settings object goes into a named config file and comes back, plain and encrypted,
    ' and both sections live side by side in the one file.
    <Fact>
    Public Sub ConfigManagerWritesAndReadsPlainAndEncryptedSections()
        Dim file As String = Path.Combine(Path.GetTempPath(), "vbcfg" & Guid.NewGuid().ToString("N") & ".xml")
        Try
            Dim plain As New SampleSettings With {.ServerName = "(local)", .UserName = "admin"}
            plain.RecentServers.Add("SERVER1")
            Dim secret As New SampleSettings With {.ServerName = "DBHOST\SQLEXPRESS", .UserName = "审核员"}

            ConfigManager.Write(file, "LoginConfig", plain, False)
            ConfigManager.Write(file, "SecretConfig", secret, True)

            Dim back As SampleSettings = CType(ConfigManager.Read(file, "LoginConfig"), SampleSettings)
            Assert.Equal("(local)", back.ServerName)
            Assert.Equal(New String() {"SERVER1"}, back.RecentServers.ToArray())
            Dim backSecret As SampleSettings = CType(ConfigManager.Read(file, "SecretConfig"), SampleSettings)
            Assert.Equal("DBHOST\SQLEXPRESS", backSecret.ServerName)
            Assert.Equal("审核员", backSecret.UserName)

            Assert.Contains("<encryptedData>", IO.File.ReadAllText(file))
            Assert.Null(ConfigManager.Read(file, "Missing"))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    ' Writing a section again replaces its value, also when it switches to encrypted.
    <Fact>
    Public Sub ConfigManagerRewriteReplacesTheSection()
        Dim file As String = Path.Combine(Path.GetTempPath(), "vbcfg" & Guid.NewGuid().ToString("N") & ".xml")
        Try
            ConfigManager.Write(file, "ItemBackUpDir", "D:\old", False)
            ConfigManager.Write(file, "ItemBackUpDir", "D:\new", True)
            Assert.Equal("D:\new", ConfigManager.Read(file, "ItemBackUpDir"))
            Assert.DoesNotContain("D:\old", IO.File.ReadAllText(file))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    ' 46 ration standards, each with its own bit (1, 2, 4 … 2^45) and a name for every code.
    <Fact>
    Public Sub RationStandardTableGivesEachStandardItsOwnBitAndName()
        Dim bits As Hashtable = ADLL.GetHSRationsort()
        Dim names As Hashtable = ADLL.GetHSRationsort(True)

        Assert.Equal(46, bits.Count)
        Assert.Equal(46, names.Count)
        Dim all As Long = 0
        For Each code As Object In bits.Keys
            Dim bit As Long = CLng(bits(code))
            Assert.True(bit > 0 AndAlso (bit And (bit - 1)) = 0, "not a single bit: " & bit)
            Assert.Equal(0L, all And bit)
            all = all Or bit
            Assert.True(names.ContainsKey(code), "no name for " & code.ToString())
        Next
        Assert.Equal((1L << 46) - 1, all)
        ' The code 200 sits out of numeric order but keeps the flag of its place in the chain.
        Assert.Equal(1L, CLng(bits(5)))
        Assert.Equal(1L << 40, CLng(bits(200)))
        Assert.Equal(1L << 45, CLng(bits(90023)))
        Assert.StartsWith("(2013年编制办法)", CStr(names(200)))
    End Sub

    ' GetInputString shows the caption, prompt and default and returns the trimmed text.
    <Fact>
    Public Sub InputDialogReturnsTheTrimmedText()
        Dim result As String = Nothing
        Dim shownCaption As String = Nothing, shownDefault As String = Nothing
        RunUi(Sub() result = GetInput.GetInputString("输入", "请输入项目名称：", "默认"),
              Sub(f)
                  shownCaption = f.Text
                  shownDefault = Find(Of TextBox)(f, "TextBoxInput").Text
                  Find(Of TextBox)(f, "TextBoxInput").Text = "  新项目  "
                  Find(Of Button)(f, "ButtonOk").PerformClick()
              End Sub)
        Assert.Equal("输入", shownCaption)
        Assert.Equal("默认", shownDefault)
        Assert.Equal("新项目", result)
    End Sub

    ' GetInputDouble shows 2.5 as "2.5"; text that is no number gets an error message and the
    ' dialog again, empty; Cancel then gives NaN.
    <Fact>
    Public Sub InputDialogRejectsTextThatIsNoNumber()
        Dim result As Double = 0
        Dim seen As New List(Of String)
        RunUi(Sub() result = GetInput.GetInputDouble("输入", "单价", 2.5),
              Sub(f)
                  If TypeOf f Is InputDialog Then
                      Dim box As TextBox = Find(Of TextBox)(f, "TextBoxInput")
                      seen.Add("input:" & box.Text)
                      If seen.Count = 1 Then
                          box.Text = "abc"
                          Find(Of Button)(f, "ButtonOk").PerformClick()
                      Else
                          Find(Of Button)(f, "ButtonCancel").PerformClick()
                      End If
                  Else
                      ' the message box
                      seen.Add("message:" & f.Text)
                      f.DialogResult = DialogResult.OK
                  End If
              End Sub)
        Assert.True(Double.IsNaN(result))
        Assert.Equal(3, seen.Count)
        Assert.Equal("input:2.5", seen(0))
        Assert.Equal("message:" & Resource.Items("KEY_CAPTION_ERROR"), seen(1))
        Assert.Equal("input:", seen(2))
    End Sub

    ' GetInputDouble shows a default of 0 as "0".
    <Fact>
    Public Sub InputDialogShowsAZeroDefault()
        Dim shown As String = Nothing
        RunUi(Sub() GetInput.GetInputDouble("输入", "系数", 0),
              Sub(f)
                  shown = Find(Of TextBox)(f, "TextBoxInput").Text
                  Find(Of Button)(f, "ButtonCancel").PerformClick()
              End Sub)
        Assert.Equal("0", shown)
    End Sub

    ' The About box reads the user id from the dongle; without a key the user id stays blank
    ' while the product name and project version are shown.
    <Fact>
    Public Sub AboutBoxShowsNoUserIdWithoutAKey()
        Dim userId As String = Nothing, product As String = Nothing, version As String = Nothing, caption As String = Nothing
        RunUi(Sub()
                  Using dlg As New AboutDlg()
                      dlg.ShowDialog()
                  End Using
              End Sub,
              Sub(f)
                  userId = Find(Of Label)(f, "LabelUserId").Text
                  product = Find(Of Label)(f, "Labeltype").Text
                  version = Find(Of Label)(f, "lblItemVerInfo").Text
                  caption = f.Text
                  f.Close()
              End Sub)
        Assert.Equal("", userId)
        Assert.StartsWith(Define.SoftTypetext.Self & " ", product)
        Assert.Equal("201606", version)
        Assert.Equal(Define.SoftTypetext.Selfabout, caption)
    End Sub

    ' The Excel link of the project window's toolbar: CreateObject("Excel.Application") makes
    ' the Excel host of the program, which shows its window with a new workbook.
    <Fact>
    Public Sub OpenExcelShowsExcelWithANewWorkbook()
        Dim captions As New List(Of String)
        RunUi(Sub()
                  WordExcel.OpenOffice.OpenExcel()
                  For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
                      captions.Add(open.Text)
                      open.Close()
                  Next
              End Sub,
              Sub(f)
              End Sub)
        Assert.Equal(New String() {"工作簿1 - Excel"}, captions.ToArray())
    End Sub

    ' RoundEx rounds half away from zero, unlike Math.Round's default.
    <Fact>
    Public Sub RoundExRoundsHalfAwayFromZero()
        Assert.Equal(2.35D, WinUtility.RoundEx(2.345D, 2))
        Assert.Equal(-2.35D, WinUtility.RoundEx(-2.345D, 2))
        Assert.Equal(3D, WinUtility.RoundEx(2.5D, 0))
    End Sub

    ' The drop-down list of a grid cell preselects the row of the current key, hides the
    ' columns whose caption starts with a letter, and reports Nothing once when closed unpicked,
    ' also when accepted over the header row.
    <Fact>
    Public Sub DropGridListPreselectsTheKeyAndReportsNothingWhenClosed()
        Dim table As New DataTable()
        table.Columns.Add("编号", GetType(Integer))
        table.Columns.Add("名称", GetType(String))
        table.Columns.Add("ID", GetType(Integer))
        table.Rows.Add(1, "人工", 11)
        table.Rows.Add(2, "材料", 12)
        table.Rows.Add(3, "机械", 13)

        Dim reports As New List(Of DataRow)
        Dim selectedRow As Integer = -1
        Dim hidden As Boolean = False, shown As Boolean = False
        RunUi(Sub()
                  Using host As New Form()
                      Dim grid As New C1FlexGrid()
                      host.Controls.Add(grid)
                      host.Show()
                      Dim dlg As New DropGridDlg(Sub(r) reports.Add(r), grid, New Drawing.Rectangle(0, 0, 60, 18), table, 0, 2)
                      Dim flex As C1FlexGrid = dlg.Controls.OfType(Of C1FlexGrid)().Single()
                      selectedRow = flex.Row
                      hidden = Not flex.Cols(2).Visible
                      shown = flex.Cols(0).Visible AndAlso flex.Cols(1).Visible
                      dlg.Show(host)
                      Application.DoEvents()
                      dlg.Close()
                      Application.DoEvents()
                      dlg.Dispose()
                      ' Accepting over the header row picks nothing, so it reports Nothing too.
                      dlg = New DropGridDlg(Sub(r) reports.Add(r), grid, New Drawing.Rectangle(0, 0, 60, 18), table, 0, 2)
                      dlg.Show(host)
                      Application.DoEvents()
                      Cursor.Position = dlg.PointToScreen(New Drawing.Point(5, 5))
                      GetType(DropGridDlg).GetMethod("Accept", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(dlg, Nothing)
                      Application.DoEvents()
                      dlg.Dispose()
                  End Using
              End Sub,
              Sub(f)
              End Sub)
        Assert.Equal(2, selectedRow)
        Assert.True(hidden)
        Assert.True(shown)
        Assert.Equal(2, reports.Count)
        Assert.Null(reports(0))
        Assert.Null(reports(1))
    End Sub

    ' A typed row editor checks its text and writes the value into the row.
    <Fact>
    Public Sub EditBoxWritesTypedValuesAndRejectsBadIntegers()
        Dim table As New DataTable()
        table.Columns.Add("Amount", GetType(Object))
        Dim row As DataRow = table.NewRow()
        Using box As New VEditBox()
            box.XDataType = VEditBox.DataTypeEnum.int
            box.XKey = "数量"
            box.XRowIndex = 0
            Dim tip As String = ""
            box.Text = " 12a "
            Assert.False(box.ValidateGetData(row, tip))
            Assert.Equal("""数量""的值必须为有效的整数!", tip)
            box.Text = "42"
            Assert.True(box.ValidateGetData(row, tip))
            Assert.Equal(42, row(0))
            box.Text = ""
            Assert.False(box.ValidateGetData(row, tip))
            Assert.Equal("""数量""的值不能为空!", tip)
        End Using
    End Sub

End Class

' Shows the rows of ProjDepartSSLDFSType in a grid, lets the user set each row's category, and
' saves every change to the database as soon as it is made. loadSet runs when the form loads and
' again on BtnAddModel; each time it first calls ReportCommon.ReportDePartSSLDSF and then rebinds
' the grid. Because edits are saved one at a time, btnOK and Button2 both just close the form.
Imports C1.Win.C1FlexGrid
Public Class FrmQZFX
    Private _M As ZalbeRex.PrjModule
    Public Sub New(ByVal theModule As ZalbeRex.PrjModule)
        InitializeComponent()
        _M = theModule
    End Sub

    Private Sub BtnAddModel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAddModel.Click
        loadSet()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()

    End Sub
    ''' <summary>
    ''' The wait cursor covers only the ReportCommon call, not the query that follows it.
    ''' </summary>
    Private Sub loadSet()
        Cursor.Current = Cursors.WaitCursor
        ReportCommon.ReportDePartSSLDSF(_M)
        Cursor.Current = Cursors.Default

        Dim strsql As String = " select detailcode ,Name,TYpe from ProjDepartSSLDFSType order by detailcode"

        c1Detail.DataSource = VbLibrary.DataLayer.SqlHelper.ExecuteDataset(_M.Connection, CommandType.Text, strsql).Tables(0)
        With Me.c1Detail
            ' Grid columns sit one past the query fields: column 1 is detailcode, 2 is Name and 3
            ' is TYpe.
            .Cols(0).Width = 60
            .Cols(1).Width = 100
            .Cols(2).Width = 200
            .Cols(3).Width = 100

            .Cols(1).Caption = "代号"
            .Cols(2).Caption = "名称"
            .Cols(3).Caption = "类别"
            .Cols(3).ComboList = "|||人工|电网供电|炸药|水泥|钢筋|木材|油料|粉煤灰|其他材料|折旧费、修理费"
        End With
    End Sub

    Private Sub FrmQZFX_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        loadSet()

    End Sub

    ''' <summary>
    ''' Saves every edit immediately, keyed by the code in column 1; any exception is caught and
    ''' shown to the user.
    ''' </summary>
    Private Sub c1Detail_AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles c1Detail.AfterEdit
        Try
            Dim strsql As String = "update ProjDepartSSLDFSType set type=@type where detailcode =@detailcode"
            VbLibrary.DataLayer.SqlHelper.ExecuteNonQuery(_M.Connection, CommandType.Text, strsql, _
                New System.Data.SqlClient.SqlParameter("@type", Convert.ToString(c1Detail.Rows(e.Row)(e.Col))), _
                New System.Data.SqlClient.SqlParameter("@detailcode", Convert.ToString(c1Detail.Rows(e.Row)(1))))

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub c1Detail_BeforeEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles c1Detail.BeforeEdit
        Try
            ' Cancels edits to the code and name columns, so column 1 stays a fixed key for the
            ' update in AfterEdit.
            If e.Col = 1 Or e.Col = 2 Then
                e.Cancel = True
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class

''' <summary>
''' Lets a caller edit report output options held in public fields: set them, call loadSet to fill
''' the controls, then read them back after btnConfig copies the controls into them. The
''' price-difference string is exposed by _strPriceDiffFee and is edited through a frmPriceDiffSet
''' dialog that is given the connection.
''' </summary>
Public Class frmReportProjPrice

    Public blnReport As Boolean 'True为按报表格式输出,False为按原有方式输出
    Public blnDEunit As Boolean '是否附带定额分析的单位.
    Public dblPriceNum As Integer = 3 '单价个数
    Public sql As System.Data.SqlClient.SqlConnection
    Private strPriceDiffFee As String
    Public IsendTotal As Boolean

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    Private Sub frmReportProjPrice_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Public Sub loadSet()
        '载入设置
        Me.CheckBox1.Checked = Me.blnReport
        Me.CheckBox2.Checked = Me.blnDEunit
        ' NumericUpDown throws if dblPriceNum lies outside the control's Minimum and Maximum
        ' range.
        Me.nupDbl.Value = Me.dblPriceNum
        Me.ckbEndTotal.Checked = Me.IsendTotal
    End Sub

    Private Sub btnConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfig.Click
        Me.blnReport = Me.CheckBox1.Checked
        Me.blnDEunit = Me.CheckBox2.Checked
        Me.dblPriceNum = Me.nupDbl.Value
        Me.IsendTotal = ckbEndTotal.Checked
    End Sub

    Private Sub btnPriceDiffSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPriceDiffSet.Click
        Dim _frmPriceDiffSet As New frmPriceDiffSet
        _frmPriceDiffSet.loadSet(Me.sql, Me.strPriceDiffFee)
        Me.strPriceDiffFee = _frmPriceDiffSet.strSetup
        _frmPriceDiffSet.ShowDialog()
        ' Read again after the modal dialog closes so that its edited setup replaces the stored
        ' string.
        Me.strPriceDiffFee = _frmPriceDiffSet.strSetup
        _frmPriceDiffSet.Dispose()
    End Sub
    Public Property _strPriceDiffFee() As String
        Get
            Return Me.strPriceDiffFee
        End Get
        Set(ByVal Value As String)
            Me.strPriceDiffFee = Value
        End Set
    End Property
End Class

''' <summary>
''' Levels of the annual investment and cash-flow tables of a water-conservancy project: as the
''' hydropower plug-in's form, with a fourth level (FixeLevel) for the equipment parts.
''' </summary>
Partial Public Class frmMoneyYear

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
    End Sub

    Public foundationLevel As Integer = 2
    Public PeopleLevel As Integer = 2
    Public DependLevel As Integer = 2
    Public FixeLevel As Integer = 2
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The up-down controls allow whole numbers from 1 to 8, so each level stays in that range.
        DependLevel = Convert.ToInt32(nupdepend.Value)
        PeopleLevel = Convert.ToInt32(nupPeople.Value)
        foundationLevel = Convert.ToInt32(nupFoundation.Value)
        FixeLevel = Convert.ToInt32(nupFix.Value)

        '选择后关闭窗体
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancel keeps the four levels as they were, 2 on a new form.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class

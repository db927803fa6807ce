<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSumGljSetup
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnDown As System.Windows.Forms.Button
    Friend WithEvents btnUp As System.Windows.Forms.Button
    Friend WithEvents c1Sort As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents combUnit As System.Windows.Forms.ComboBox
    Friend WithEvents btnDel As System.Windows.Forms.Button
    Friend WithEvents c1Sel As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtKey As System.Windows.Forms.TextBox
    Friend WithEvents c1Detail As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents btnC1Sel As System.Windows.Forms.Button
    Friend WithEvents btnC1Del As System.Windows.Forms.Button
    Friend WithEvents chkDj As System.Windows.Forms.CheckBox
    Friend WithEvents lblGlj As System.Windows.Forms.Label
    Friend WithEvents lblDetail As System.Windows.Forms.Label
    Friend WithEvents ckbShowPrint As System.Windows.Forms.CheckBox
    Friend WithEvents BtnAddModel As System.Windows.Forms.Button

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnDown = New System.Windows.Forms.Button
        Me.btnUp = New System.Windows.Forms.Button
        Me.c1Sort = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.btnNew = New System.Windows.Forms.Button
        Me.combUnit = New System.Windows.Forms.ComboBox
        Me.btnDel = New System.Windows.Forms.Button
        Me.c1Sel = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.lblGlj = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label4 = New System.Windows.Forms.Label
        Me.c1Detail = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.btnC1Sel = New System.Windows.Forms.Button
        Me.lblDetail = New System.Windows.Forms.Label
        Me.btnC1Del = New System.Windows.Forms.Button
        Me.txtKey = New System.Windows.Forms.TextBox
        Me.chkDj = New System.Windows.Forms.CheckBox
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.ckbShowPrint = New System.Windows.Forms.CheckBox
        Me.BtnAddModel = New System.Windows.Forms.Button
        CType(Me.c1Sort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.c1Sel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.c1Detail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(124, 21)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "汇总分类:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(810, 497)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(56, 23)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "取消(&C)"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(750, 497)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(56, 23)
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "确定(&O)"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.Location = New System.Drawing.Point(4, 444)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "汇总单位:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label3.Visible = False
        '
        'btnDown
        '
        Me.btnDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDown.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDown.Location = New System.Drawing.Point(72, 466)
        Me.btnDown.Name = "btnDown"
        Me.btnDown.Size = New System.Drawing.Size(56, 23)
        Me.btnDown.TabIndex = 7
        Me.btnDown.Text = "下移(&T)"
        '
        'btnUp
        '
        Me.btnUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnUp.Location = New System.Drawing.Point(4, 466)
        Me.btnUp.Name = "btnUp"
        Me.btnUp.Size = New System.Drawing.Size(64, 23)
        Me.btnUp.TabIndex = 6
        Me.btnUp.Text = "上移(&U)"
        '
        'c1Sort
        '
        Me.c1Sort.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.c1Sort.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.c1Sort.AutoResize = False
        Me.c1Sort.ColumnInfo = "3,0,0,0,0,75,Columns:0{Width:65;AllowResizing:False;TextAlignFixed:CenterBottom;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Visible:False;TextAlignFixed:CenterBottom;}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Visibl" & _
            "e:False;TextAlignFixed:CenterBottom;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.c1Sort.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.c1Sort.ExtendLastCol = True
        Me.c1Sort.Location = New System.Drawing.Point(4, 36)
        Me.c1Sort.Name = "c1Sort"
        Me.c1Sort.Rows.Count = 0
        Me.c1Sort.Rows.DefaultSize = 18
        Me.c1Sort.Rows.Fixed = 0
        Me.c1Sort.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.c1Sort.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.c1Sort.ShowCursor = True
        Me.c1Sort.Size = New System.Drawing.Size(200, 424)
        Me.c1Sort.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Alternate{BackColor:Azure;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fixed{BackColor:Control;ForeColor:ControlText;TextAl" & _
            "ign:CenterBottom;Border:Flat,1,ControlDark,Both;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Focus{}" & _
            Global.Microsoft.VisualBasic.ChrW(9) & "Editor{}" & Global.Microsoft.VisualBasic.ChrW(9) & "Search{BackColor:Highlight;ForeColor:HighlightText;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Fro" & _
            "zen{BackColor:Beige;}" & Global.Microsoft.VisualBasic.ChrW(9) & "NewRow{}" & Global.Microsoft.VisualBasic.ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,B" & _
            "oth;}" & Global.Microsoft.VisualBasic.ChrW(9) & "GrandTotal{BackColor:Black;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & _
            Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & _
            Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & _
            Global.Microsoft.VisualBasic.ChrW(9) & "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.c1Sort.TabIndex = 1
        Me.c1Sort.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid
        '
        'btnNew
        '
        Me.btnNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNew.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNew.Location = New System.Drawing.Point(4, 497)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(64, 23)
        Me.btnNew.TabIndex = 10
        Me.btnNew.Text = "新建(&N)"
        '
        'combUnit
        '
        Me.combUnit.Items.AddRange(New Object() {"t", "", Global.Microsoft.VisualBasic.ChrW(1)})
        Me.combUnit.Location = New System.Drawing.Point(4, 324)
        Me.combUnit.Name = "combUnit"
        Me.combUnit.Size = New System.Drawing.Size(144, 20)
        Me.combUnit.TabIndex = 11
        Me.combUnit.Text = "ComboBox1"
        Me.combUnit.Visible = False
        '
        'btnDel
        '
        Me.btnDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDel.Location = New System.Drawing.Point(72, 497)
        Me.btnDel.Name = "btnDel"
        Me.btnDel.Size = New System.Drawing.Size(56, 23)
        Me.btnDel.TabIndex = 10
        Me.btnDel.Text = "删除(&D)"
        '
        'c1Sel
        '
        Me.c1Sel.ColumnInfo = "2,0,0,0,0,75,Columns:0{Width:65;AllowResizing:False;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.c1Sel.Dock = System.Windows.Forms.DockStyle.Top
        Me.c1Sel.ExtendLastCol = True
        Me.c1Sel.Location = New System.Drawing.Point(0, 0)
        Me.c1Sel.Name = "c1Sel"
        Me.c1Sel.Rows.Count = 1
        Me.c1Sel.Rows.DefaultSize = 18
        Me.c1Sel.Size = New System.Drawing.Size(660, 120)
        Me.c1Sel.TabIndex = 1
        '
        'lblGlj
        '
        Me.lblGlj.Location = New System.Drawing.Point(216, 12)
        Me.lblGlj.Name = "lblGlj"
        Me.lblGlj.Size = New System.Drawing.Size(504, 21)
        Me.lblGlj.TabIndex = 2
        Me.lblGlj.Text = "当前分类列表："
        Me.lblGlj.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.Splitter1)
        Me.Panel1.Controls.Add(Me.c1Sel)
        Me.Panel1.Location = New System.Drawing.Point(208, 36)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(660, 424)
        Me.Panel1.TabIndex = 13
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.c1Detail)
        Me.Panel2.Controls.Add(Me.btnC1Sel)
        Me.Panel2.Controls.Add(Me.lblDetail)
        Me.Panel2.Controls.Add(Me.btnC1Del)
        Me.Panel2.Controls.Add(Me.txtKey)
        Me.Panel2.Controls.Add(Me.chkDj)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 124)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(660, 300)
        Me.Panel2.TabIndex = 14
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(112, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(44, 21)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "查询:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'c1Detail
        '
        Me.c1Detail.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.c1Detail.ColumnInfo = "10,0,0,0,0,75,Columns:0{Width:65;AllowResizing:False;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.c1Detail.ExtendLastCol = True
        Me.c1Detail.Location = New System.Drawing.Point(0, 32)
        Me.c1Detail.Name = "c1Detail"
        Me.c1Detail.Rows.DefaultSize = 18
        Me.c1Detail.Size = New System.Drawing.Size(660, 268)
        Me.c1Detail.TabIndex = 1
        '
        'btnC1Sel
        '
        Me.btnC1Sel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnC1Sel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnC1Sel.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnC1Sel.Location = New System.Drawing.Point(551, 5)
        Me.btnC1Sel.Name = "btnC1Sel"
        Me.btnC1Sel.Size = New System.Drawing.Size(40, 23)
        Me.btnC1Sel.TabIndex = 7
        Me.btnC1Sel.Text = "↑"
        '
        'lblDetail
        '
        Me.lblDetail.Location = New System.Drawing.Point(8, 7)
        Me.lblDetail.Name = "lblDetail"
        Me.lblDetail.Size = New System.Drawing.Size(120, 21)
        Me.lblDetail.TabIndex = 2
        Me.lblDetail.Text = "全部人材机："
        Me.lblDetail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnC1Del
        '
        Me.btnC1Del.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnC1Del.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnC1Del.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnC1Del.Location = New System.Drawing.Point(603, 5)
        Me.btnC1Del.Name = "btnC1Del"
        Me.btnC1Del.Size = New System.Drawing.Size(40, 23)
        Me.btnC1Del.TabIndex = 7
        Me.btnC1Del.Text = "↓"
        '
        'txtKey
        '
        Me.txtKey.Location = New System.Drawing.Point(160, 7)
        Me.txtKey.Name = "txtKey"
        Me.txtKey.Size = New System.Drawing.Size(88, 21)
        Me.txtKey.TabIndex = 12
        Me.txtKey.Text = ""
        '
        'chkDj
        '
        Me.chkDj.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDj.Location = New System.Drawing.Point(252, 8)
        Me.chkDj.Name = "chkDj"
        Me.chkDj.Size = New System.Drawing.Size(68, 21)
        Me.chkDj.TabIndex = 9
        Me.chkDj.Text = "单价>0"
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter1.Location = New System.Drawing.Point(0, 120)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(660, 4)
        Me.Splitter1.TabIndex = 13
        Me.Splitter1.TabStop = False
        '
        'ckbShowPrint
        '
        Me.ckbShowPrint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ckbShowPrint.Location = New System.Drawing.Point(224, 496)
        Me.ckbShowPrint.Name = "ckbShowPrint"
        Me.ckbShowPrint.Size = New System.Drawing.Size(192, 21)
        Me.ckbShowPrint.TabIndex = 14
        Me.ckbShowPrint.Text = "仅汇总工程类别中选中打印的项"
        '
        'BtnAddModel
        '
        Me.BtnAddModel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnAddModel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnAddModel.Location = New System.Drawing.Point(136, 497)
        Me.BtnAddModel.Name = "BtnAddModel"
        Me.BtnAddModel.Size = New System.Drawing.Size(56, 23)
        Me.BtnAddModel.TabIndex = 15
        Me.BtnAddModel.Text = "加载"
        Me.BtnAddModel.Visible = False
        '
        'frmSumGljSetup
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(874, 530)
        Me.Controls.Add(Me.BtnAddModel)
        Me.Controls.Add(Me.ckbShowPrint)
        Me.Controls.Add(Me.c1Sort)
        Me.Controls.Add(Me.combUnit)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnDown)
        Me.Controls.Add(Me.btnUp)
        Me.Controls.Add(Me.btnDel)
        Me.Controls.Add(Me.lblGlj)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSumGljSetup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "主要人材机汇总设置"
        CType(Me.c1Sort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.c1Sel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        CType(Me.c1Detail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class

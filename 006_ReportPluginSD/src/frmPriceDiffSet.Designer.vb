Partial Class frmPriceDiffSet
    Inherits System.Windows.Forms.Form

#Region " Windows 窗体设计器生成的代码 "

    '窗体重写 Dispose，以清理组件列表。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents c1FeeDiffItem As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents c1Sel As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents c1Detail As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents BtnAddModel As Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.c1FeeDiffItem = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.c1Detail = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.c1Sel = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.BtnAddModel = New System.Windows.Forms.Button()
        CType(Me.c1FeeDiffItem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.c1Detail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.c1Sel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'c1FeeDiffItem
        '
        Me.c1FeeDiffItem.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.c1FeeDiffItem.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.c1FeeDiffItem.AutoResize = False
        Me.c1FeeDiffItem.ColumnInfo = "3,0,0,0,0,75,Columns:0{Width:65;AllowResizing:False;TextAlignFixed:CenterBottom;}" & _
            vbTab & "1{Visible:False;TextAlignFixed:CenterBottom;}" & vbTab & "2{Visible:False;Tex" & _
            "tAlignFixed:CenterBottom;}" & vbTab
        Me.c1FeeDiffItem.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.c1FeeDiffItem.ExtendLastCol = True
        Me.c1FeeDiffItem.Location = New System.Drawing.Point(8, 32)
        Me.c1FeeDiffItem.Name = "c1FeeDiffItem"
        Me.c1FeeDiffItem.Rows.Count = 0
        Me.c1FeeDiffItem.Rows.DefaultSize = 18
        Me.c1FeeDiffItem.Rows.Fixed = 0
        Me.c1FeeDiffItem.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.c1FeeDiffItem.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.c1FeeDiffItem.ShowCursor = True
        Me.c1FeeDiffItem.Size = New System.Drawing.Size(200, 304)
        Me.c1FeeDiffItem.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}" & vbTab & "Alternate{BackColor:Azure;}" & vbTab & _
            "Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}" & vbTab & _
            "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Focus{}" & vbTab & "Editor{}" & vbTab & _
            "Search{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Frozen{BackColor:Beige;}" & vbTab & "NewRow{}" & vbTab & _
            "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & vbTab & _
            "GrandTotal{BackColor:Black;ForeColor:White;}" & vbTab & _
            "Subtotal0{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal1{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab & _
            "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & vbTab
        Me.c1FeeDiffItem.TabIndex = 2
        Me.c1FeeDiffItem.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(124, 21)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "取费列表中的价差项:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.c1Detail)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Splitter1)
        Me.Panel1.Controls.Add(Me.c1Sel)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Location = New System.Drawing.Point(216, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(392, 328)
        Me.Panel1.TabIndex = 4
        '
        'c1Detail
        '
        Me.c1Detail.ColumnInfo = "10,0,0,0,0,75,Columns:0{Width:65;AllowResizing:False;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.c1Detail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.c1Detail.ExtendLastCol = True
        Me.c1Detail.Location = New System.Drawing.Point(0, 137)
        Me.c1Detail.Name = "c1Detail"
        Me.c1Detail.Rows.DefaultSize = 18
        Me.c1Detail.Size = New System.Drawing.Size(392, 191)
        Me.c1Detail.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Location = New System.Drawing.Point(0, 116)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(392, 21)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "存在价差的人工材料列表:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter1.Location = New System.Drawing.Point(0, 112)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(392, 4)
        Me.Splitter1.TabIndex = 6
        Me.Splitter1.TabStop = False
        '
        'c1Sel
        '
        Me.c1Sel.ColumnInfo = "2,0,0,0,0,75,Columns:0{Width:65;AllowResizing:False;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.c1Sel.Dock = System.Windows.Forms.DockStyle.Top
        Me.c1Sel.ExtendLastCol = True
        Me.c1Sel.Location = New System.Drawing.Point(0, 21)
        Me.c1Sel.Name = "c1Sel"
        Me.c1Sel.Rows.Count = 1
        Me.c1Sel.Rows.DefaultSize = 18
        Me.c1Sel.Size = New System.Drawing.Size(392, 91)
        Me.c1Sel.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(392, 21)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "当前选择的工料机:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(536, 344)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 23)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "取消(&C)"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(456, 344)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(72, 23)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "确定(&O)"
        '
        'BtnAddModel
        '
        Me.BtnAddModel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnAddModel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnAddModel.Location = New System.Drawing.Point(16, 344)
        Me.BtnAddModel.Name = "BtnAddModel"
        Me.BtnAddModel.Size = New System.Drawing.Size(56, 23)
        Me.BtnAddModel.TabIndex = 16
        Me.BtnAddModel.Text = "加载"
        Me.BtnAddModel.Visible = False
        '
        'frmPriceDiffSet
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(616, 374)
        Me.Controls.Add(Me.BtnAddModel)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.c1FeeDiffItem)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPriceDiffSet"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "设置价差打印选项"
        CType(Me.c1FeeDiffItem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        CType(Me.c1Detail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.c1Sel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class

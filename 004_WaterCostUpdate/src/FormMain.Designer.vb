Partial Class FormMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ButtonBegin As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents LabelOldVersion As System.Windows.Forms.Label
    Friend WithEvents LabelNewVersion As System.Windows.Forms.Label
    Friend WithEvents ProgBar As System.Windows.Forms.ProgressBar

    Friend WithEvents Label1 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormMain))
        Me.ButtonBegin = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.LabelOldVersion = New System.Windows.Forms.Label
        Me.LabelNewVersion = New System.Windows.Forms.Label
        Me.ProgBar = New System.Windows.Forms.ProgressBar
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ButtonBegin
        '
        Me.ButtonBegin.Location = New System.Drawing.Point(162, 121)
        Me.ButtonBegin.Name = "ButtonBegin"
        Me.ButtonBegin.Size = New System.Drawing.Size(89, 23)
        Me.ButtonBegin.TabIndex = 0
        Me.ButtonBegin.Text = "升级"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(270, 121)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(89, 23)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "关闭"
        '
        'LabelOldVersion
        '
        Me.LabelOldVersion.Location = New System.Drawing.Point(26, 20)
        Me.LabelOldVersion.Name = "LabelOldVersion"
        Me.LabelOldVersion.Size = New System.Drawing.Size(197, 18)
        Me.LabelOldVersion.TabIndex = 4
        '
        'LabelNewVersion
        '
        Me.LabelNewVersion.Location = New System.Drawing.Point(26, 48)
        Me.LabelNewVersion.Name = "LabelNewVersion"
        Me.LabelNewVersion.Size = New System.Drawing.Size(197, 18)
        Me.LabelNewVersion.TabIndex = 5
        '
        'ProgBar
        '
        Me.ProgBar.Location = New System.Drawing.Point(21, 82)
        Me.ProgBar.Name = "ProgBar"
        Me.ProgBar.Size = New System.Drawing.Size(335, 23)
        Me.ProgBar.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(21, 111)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(338, 2)
        Me.Label1.TabIndex = 7
        '
        'FormMain
        '
        Me.AcceptButton = Me.ButtonBegin
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(377, 157)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgBar)
        Me.Controls.Add(Me.LabelNewVersion)
        Me.Controls.Add(Me.LabelOldVersion)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonBegin)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "水利水电工程概算软件升级程序"
        Me.ResumeLayout(False)

    End Sub

End Class

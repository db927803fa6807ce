Namespace EFunctionReport

    ''' <summary>
    ''' 插入定额 in a chapter of the ration library: code, name, unit, spec name and spec value of
    ''' a new norm entry. The caller fills the unit and spec lists (cmbUnit, cbxGG).
    ''' 确定 ends the dialog with isCanAdd True and the entry in _gljcode, _name, _unit, _GG and
    ''' _GGNumric for the caller to add. 继续插入 writes the entry into the chapter at once through
    ''' the module (its ExecuteNonQuery, on the library connection) and clears the fields for the
    ''' next one; from then on isInsertContinue is True, 确定 writes its entry the same way, and the
    ''' caller only reads the rations again.
    ''' </summary>
    Public Class DlgInsertRation
        Inherits System.Windows.Forms.Form

        ''' <summary>The library module (ZalbeRex.PrjModuleFoundation), reached late-bound.</summary>
        Private m_Module As Object
        Private m_TreeID As Integer
        ''' <summary>
        ''' Set True only by a successful 确定; 取消, the close box, or a failed check or insert leave
        ''' it False.
        ''' </summary>
        Private m_CanAdd As Boolean = False
        ''' <summary>
        ''' Becomes True after the first 继续插入 whose insert succeeds and never goes back, so it
        ''' decides whether 确定 writes its own entry.
        ''' </summary>
        Private m_InsertContinue As Boolean = False
        ''' <summary>
        ''' This and the next four hold the last fields accepted by ReadFields; a rejected input
        ''' leaves the previous values in place.
        ''' </summary>
        Private m_GljCode As String = ""
        Private m_Name As String = ""
        Private m_Unit As String = ""
        Private m_GG As String = ""
        ''' <summary>
        ''' Stays 0 when the spec value box is blank.
        ''' </summary>
        Private m_GGNumric As Double = 0

        Friend WithEvents LabelCode As System.Windows.Forms.Label
        Friend WithEvents LabelName As System.Windows.Forms.Label
        Friend WithEvents LabelUnit As System.Windows.Forms.Label
        Friend WithEvents LabelGG As System.Windows.Forms.Label
        Friend WithEvents LabelGGNumric As System.Windows.Forms.Label
        Friend WithEvents TextBoxCode As System.Windows.Forms.TextBox
        Friend WithEvents TextBoxName As System.Windows.Forms.TextBox
        ''' <summary>
        ''' Public so the caller can fill the unit list; typed free text is read as well, through
        ''' Text.
        ''' </summary>
        Public WithEvents cmbUnit As System.Windows.Forms.ComboBox
        Public WithEvents cbxGG As System.Windows.Forms.ComboBox
        Friend WithEvents TextBoxGGNumric As System.Windows.Forms.TextBox
        Friend WithEvents ButtonOk As System.Windows.Forms.Button
        Friend WithEvents ButtonContinue As System.Windows.Forms.Button
        Friend WithEvents ButtonCancel As System.Windows.Forms.Button

        ''' <param name="theModule">the library module whose connection the entries are written to</param>
        ''' <param name="treeID">the chapter the new entries go into</param>
        Public Sub New(ByVal theModule As Object, ByVal treeID As Integer)
            MyBase.New()
            InitializeComponent()
            m_Module = theModule
            m_TreeID = treeID
        End Sub

        Public ReadOnly Property isCanAdd() As Boolean
            Get
                Return m_CanAdd
            End Get
        End Property

        Public ReadOnly Property isInsertContinue() As Boolean
            Get
                Return m_InsertContinue
            End Get
        End Property

        Public ReadOnly Property _gljcode() As String
            Get
                Return m_GljCode
            End Get
        End Property

        Public ReadOnly Property _name() As String
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property _unit() As String
            Get
                Return m_Unit
            End Get
        End Property

        Public ReadOnly Property _GG() As String
            Get
                Return m_GG
            End Get
        End Property

        Public ReadOnly Property _GGNumric() As Double
            Get
                Return m_GGNumric
            End Get
        End Property

        Private Sub InitializeComponent()
            LabelCode = New System.Windows.Forms.Label()
            LabelName = New System.Windows.Forms.Label()
            LabelUnit = New System.Windows.Forms.Label()
            LabelGG = New System.Windows.Forms.Label()
            LabelGGNumric = New System.Windows.Forms.Label()
            TextBoxCode = New System.Windows.Forms.TextBox()
            TextBoxName = New System.Windows.Forms.TextBox()
            cmbUnit = New System.Windows.Forms.ComboBox()
            cbxGG = New System.Windows.Forms.ComboBox()
            TextBoxGGNumric = New System.Windows.Forms.TextBox()
            ButtonOk = New System.Windows.Forms.Button()
            ButtonContinue = New System.Windows.Forms.Button()
            ButtonCancel = New System.Windows.Forms.Button()
            SuspendLayout()
            LabelCode.Location = New Point(12, 15)
            LabelCode.Size = New Size(70, 20)
            LabelCode.Text = "定额编号:"
            TextBoxCode.Location = New Point(88, 12)
            TextBoxCode.Size = New Size(240, 21)
            TextBoxCode.Name = "TextBoxCode"
            TextBoxCode.TabIndex = 0
            LabelName.Location = New Point(12, 45)
            LabelName.Size = New Size(70, 20)
            LabelName.Text = "定额名称:"
            TextBoxName.Location = New Point(88, 42)
            TextBoxName.Size = New Size(240, 21)
            TextBoxName.Name = "TextBoxName"
            TextBoxName.TabIndex = 1
            LabelUnit.Location = New Point(12, 75)
            LabelUnit.Size = New Size(70, 20)
            LabelUnit.Text = "单位:"
            cmbUnit.Location = New Point(88, 72)
            cmbUnit.Size = New Size(240, 20)
            cmbUnit.Name = "cmbUnit"
            cmbUnit.TabIndex = 2
            LabelGG.Location = New Point(12, 105)
            LabelGG.Size = New Size(70, 20)
            LabelGG.Text = "规格名称:"
            cbxGG.Location = New Point(88, 102)
            cbxGG.Size = New Size(240, 20)
            cbxGG.Name = "cbxGG"
            cbxGG.TabIndex = 3
            LabelGGNumric.Location = New Point(12, 135)
            LabelGGNumric.Size = New Size(70, 20)
            LabelGGNumric.Text = "规格:"
            TextBoxGGNumric.Location = New Point(88, 132)
            TextBoxGGNumric.Size = New Size(240, 21)
            TextBoxGGNumric.Name = "TextBoxGGNumric"
            TextBoxGGNumric.TabIndex = 4
            TextBoxGGNumric.Text = "0"
            ButtonOk.Location = New Point(91, 168)
            ButtonOk.Size = New Size(75, 23)
            ButtonOk.Name = "ButtonOk"
            ButtonOk.TabIndex = 5
            ButtonOk.Text = "确定(&O)"
            ButtonContinue.Location = New Point(172, 168)
            ButtonContinue.Size = New Size(75, 23)
            ButtonContinue.Name = "ButtonContinue"
            ButtonContinue.TabIndex = 6
            ButtonContinue.Text = "继续插入(&N)"
            ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            ButtonCancel.Location = New Point(253, 168)
            ButtonCancel.Size = New Size(75, 23)
            ButtonCancel.Name = "ButtonCancel"
            ButtonCancel.TabIndex = 7
            ButtonCancel.Text = "取消(&C)"
            AcceptButton = ButtonOk
            CancelButton = ButtonCancel
            ClientSize = New Size(342, 203)
            Controls.AddRange(New Control() {LabelCode, TextBoxCode, LabelName, TextBoxName, LabelUnit, cmbUnit, _
                LabelGG, cbxGG, LabelGGNumric, TextBoxGGNumric, ButtonOk, ButtonContinue, ButtonCancel})
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            Name = "DlgInsertRation"
            Text = "插入定额"
            ResumeLayout(False)
            PerformLayout()
        End Sub

        ''' <summary>
        ''' Takes the fields into the results. A code and a name are needed, and the spec value
        ''' must be a number (blank counts as 0).
        ''' </summary>
        Private Function ReadFields() As Boolean
            ' Trimming makes a code of only spaces count as empty.
            If TextBoxCode.Text.Trim().Length = 0 Then
                MessageBox.Show("请输入定额编号！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                TextBoxCode.Focus()
                Return False
            End If
            If TextBoxName.Text.Trim().Length = 0 Then
                MessageBox.Show("请输入定额名称！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                TextBoxName.Focus()
                Return False
            End If
            ' Starts at 0 and is kept when the box is blank, since AndAlso skips TryParse then: ""
            ' gives 0, "5" gives 5, "abc" is rejected. TryParse follows the current culture's
            ' number format.
            Dim number As Double = 0
            If TextBoxGGNumric.Text.Trim().Length > 0 AndAlso Not Double.TryParse(TextBoxGGNumric.Text.Trim(), number) Then
                Resource.ShowWarning("INPUT_NUN_VALUE")
                TextBoxGGNumric.Focus()
                Return False
            End If
            ' The results are written only after every check has passed; unit and spec name are
            ' not checked and may be empty.
            m_GljCode = TextBoxCode.Text.Trim()
            m_Name = TextBoxName.Text.Trim()
            m_Unit = cmbUnit.Text.Trim()
            m_GG = cbxGG.Text.Trim()
            m_GGNumric = number
            Return True
        End Function

        ''' <summary>
        ''' Writes the entry taken by ReadFields into the chapter with the library's insert
        ''' procedure, in the ration book the module has selected. The module reports a failed
        ''' command as 0 rows.
        ''' </summary>
        Private Function InsertRation() As Boolean
            ' The ration book is read from the module on each call, so each insert uses whatever
            ' the module has selected at that moment.
            Dim pars() As System.Data.SqlClient.SqlParameter = { _
                New System.Data.SqlClient.SqlParameter("@ID", SqlDbType.Int, 4, ParameterDirection.Output, True, 10, 0, "", DataRowVersion.Proposed, Nothing), _
                New System.Data.SqlClient.SqlParameter("@RationSort", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_Module.WorldSelectRationsort), _
                New System.Data.SqlClient.SqlParameter("@TreeID", SqlDbType.Int, 4, ParameterDirection.Input, True, 10, 0, "", DataRowVersion.Proposed, m_TreeID), _
                New System.Data.SqlClient.SqlParameter("@RationCode", SqlDbType.VarChar, 50, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_GljCode), _
                New System.Data.SqlClient.SqlParameter("@Name", SqlDbType.VarChar, 200, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_Name), _
                New System.Data.SqlClient.SqlParameter("@Unit", SqlDbType.VarChar, 20, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_Unit), _
                New System.Data.SqlClient.SqlParameter("@NumberSort", SqlDbType.VarChar, 100, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_GG), _
                New System.Data.SqlClient.SqlParameter("@Number", SqlDbType.Decimal, 18, ParameterDirection.Input, True, 0, 0, "", DataRowVersion.Proposed, m_GGNumric)}
            ' Late-bound call: the module's ExecuteNonQuery is found at run time, and any nonzero
            ' result, even a negative one, counts as success below.
            Dim count As Integer = m_Module.ExecuteNonQuery(CommandType.StoredProcedure, "NEW_PR_FoundationRation_Insert", pars)
            If count = 0 Then
                ' The failed code is named, and the fields keep their text so the user can correct
                ' it and retry.
                MessageBox.Show(Resource.Items("ERR_ADD") & m_GljCode, "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            Return True
        End Function

        Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
            ' ReadFields must run first, because InsertRation sends the m_ fields that it fills.
            If Not ReadFields() Then Return
            ' Without an earlier 继续插入 nothing is written here and the caller adds the entry; after
            ' one, a failed insert keeps the dialog open with isCanAdd False.
            If m_InsertContinue AndAlso Not InsertRation() Then Return
            m_CanAdd = True
            ' Close is still needed when the dialog was opened with Show, where setting
            ' DialogResult alone does not close it.
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        End Sub

        Private Sub ButtonContinue_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonContinue.Click
            If Not ReadFields() Then Return
            ' If this insert fails, isInsertContinue keeps its value, so after a failed first
            ' attempt 确定 still leaves the entry to the caller.
            If Not InsertRation() Then Return
            ' For example, 继续插入 with 10001 and then 确定 with 10002 writes both entries from this
            ' dialog.
            m_InsertContinue = True
            ' The unit and spec name usually stay the same from one entry to the next.
            TextBoxCode.Text = ""
            TextBoxName.Text = ""
            ' Reset to the same "0" the box starts with, which ReadFields reads as 0.
            TextBoxGGNumric.Text = "0"
            ' Focus returns to the code box for the next entry.
            TextBoxCode.Focus()
        End Sub

    End Class

End Namespace


''' <summary>
''' ComboBox with two roles: a form field bound to one DataRow column through IRowControl, and an
''' in-cell editor for C1 controls through IC1EmbeddedEditor. On the row side, ValidateSetData shows
''' the column's value as text, and ValidateGetData checks for emptiness and writes the trimmed text
''' back, using XKey only in the error message. On the editor side, C1EditorInitialize or
''' C1EditorSetValue records the incoming value and picks the mode from its type, and
''' C1EditorGetValue answers in that same mode. In map mode the value is a 1-based item number;
''' otherwise it is the shown text.
''' </summary>
Public Class VComboBox
    Inherits ComboBox
    Implements IRowControl, C1.Win.IC1EmbeddedEditor

#Region "Member"

    ''' <summary>
    ''' When False, empty text fails ValidateGetData and makes C1EditorGetValue fall back to
    ''' m_OldValue.
    ''' </summary>
    Private m_CanEmpty As Boolean = False
    Private m_Key As String
    Private m_RowIndex As Integer
    Private m_Refresh As Boolean = True
    ''' <summary>
    ''' Value last handed in by the editor host, returned unchanged when the box is left empty and
    ''' emptiness is not allowed.
    ''' </summary>
    Private m_OldValue As Object
    ''' <summary>
    ''' True: 下拉框数据元素的顺序和grid中的顺序一样，设置和获得value都通过序号
    ''' False: 下拉框数据元素的顺序和grid中的顺序不一样
    ''' </summary>
    Private m_WorkInMap As Boolean

#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Property"

    <System.ComponentModel.DefaultValueAttribute(False)> _
    Public Property XCanEmpty() As Boolean
        Get
            Return m_CanEmpty
        End Get
        Set(ByVal Value As Boolean)
            m_CanEmpty = Value
        End Set
    End Property

    Public Property XRefresh() As Boolean Implements IRowControl.XRefresh
        Get
            Return m_Refresh
        End Get
        Set(ByVal Value As Boolean)
            m_Refresh = Value
        End Set
    End Property

    Public Property XKey() As String Implements IRowControl.XKey
        Get
            Return m_Key
        End Get
        Set(ByVal Value As String)
            m_Key = Value
        End Set
    End Property

    Public Property XRowIndex() As Integer Implements IRowControl.XRowIndex
        Get
            Return m_RowIndex
        End Get
        Set(ByVal Value As Integer)
            m_RowIndex = Value
        End Set
    End Property

#End Region

#Region "IRowControl Interface"

    Public Sub VClear() Implements IRowControl.VClear
        ' Clears only the shown text; the item list stays as it is.
        Me.Text = ""
    End Sub

    '''<summary>
    ''' 检查数据的有效性
    ''' </summary>
    ''' <param name="row">row中的字段值可以是字符串</param>
    ''' <remarks>true:检查正常
    ''' false: 说明检查出错，并且提示信息存放在sTip中 </remarks>
    Public Function ValidateGetData(ByVal row As DataRow, ByRef sTip As String) As Boolean Implements IRowControl.ValidateGetData
        ' Text made only of spaces counts as empty. The tip quotes XKey, so XKey should hold a
        ' readable field name.
        If Not m_CanEmpty And Me.Text.Trim.Length = 0 Then
            sTip = """" + m_Key + """的值不能为空!"
            Return False
        End If
        ' Writes the trimmed text, not an item number, even when the editor side works in map
        ' mode.
        row(m_RowIndex) = Me.Text.Trim()
        Return True
    End Function

    ''' <summary>
    ''' 把row的数据转换成界面的值
    ''' </summary>
    ''' <param name="row">value类型可以是字符串</param>
    Public Function ValidateSetData(ByVal row As DataRow) As Boolean Implements IRowControl.ValidateSetData
        ' A DBNull field shows as empty text.
        Me.Text = row(m_RowIndex).ToString()
        Return True
    End Function

#End Region

#Region "C1 editor"

    Public Function C1EditorFormat(ByVal value As Object, ByVal mask As String) As String Implements C1.Win.IC1EmbeddedEditor.C1EditorFormat
        ' Returns an empty string for every value and mask.
        Return ""
    End Function

    Public Function C1EditorGetStyle() As System.Drawing.Design.UITypeEditorEditStyle Implements C1.Win.IC1EmbeddedEditor.C1EditorGetStyle
        ' Tells the host that this editor offers a drop-down.
        Return Drawing.Design.UITypeEditorEditStyle.DropDown
    End Function

    Public Function C1EditorGetValue() As Object Implements C1.Win.IC1EmbeddedEditor.C1EditorGetValue
        ' Unlike ValidateGetData, this check does not trim, so a blank made of spaces counts as a
        ' value here.
        If Not m_CanEmpty AndAlso Me.Text.Length = 0 Then
            Return m_OldValue
        End If
        ' For example, after initializing with 3 the box selects index 2 and, if left alone,
        ' returns 3. With no item selected, SelectedIndex is -1 and 0 is returned.
        If m_WorkInMap Then
            Return Me.SelectedIndex + 1
        Else
            Return Me.Text
        End If
    End Function

    Public Sub C1EditorInitialize(ByVal value As Object, ByVal editorAttributes As System.Collections.IDictionary) Implements C1.Win.IC1EmbeddedEditor.C1EditorInitialize
        m_OldValue = value
        ' The value's type picks the mode: Int32 switches to map mode, anything else is shown as
        ' text. Nothing is shown as an empty box.
        If TypeOf value Is Int32 Then
            Me.SelectedIndex = CType(value, Integer) - 1
            m_WorkInMap = True
        Else
            Me.Text = Convert.ToString(value)
            m_WorkInMap = False
        End If
        ' Colors are read from the BackColor and ForeColor entries of the attributes dictionary.
        Me.BackColor = CType(editorAttributes("BackColor"), Color)
        Me.ForeColor = CType(editorAttributes("ForeColor"), Color)
    End Sub

    Public Function C1EditorKeyDownFinishEdit(ByVal e As KeyEventArgs) As Boolean Implements C1.Win.IC1EmbeddedEditor.C1EditorKeyDownFinishEdit
        Dim key As System.Windows.Forms.Keys = e.KeyCode
        ' Enter and Escape both end editing, and neither changes the text here.
        If key = Keys.Enter Then
            Return True
        ElseIf key = Keys.Escape Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub C1EditorSetValue(ByVal value As Object) Implements C1.Win.IC1EmbeddedEditor.C1EditorSetValue
        ' Makes the same mode choice as C1EditorInitialize but leaves the colors alone.
        m_OldValue = value
        If TypeOf value Is Int32 Then
            Me.SelectedIndex = CType(value, Integer) - 1
            m_WorkInMap = True
        Else
            Me.Text = Convert.ToString(value)
            m_WorkInMap = False
        End If
    End Sub

    Public Sub C1EditorUpdateBounds(ByVal rc As System.Drawing.Rectangle) Implements C1.Win.IC1EmbeddedEditor.C1EditorUpdateBounds
        ' Fills exactly the rectangle the host passes.
        Me.SetBounds(rc.X, rc.Y, rc.Width, rc.Height)
    End Sub

    Public Function C1EditorValueIsValid() As Boolean Implements C1.Win.IC1EmbeddedEditor.C1EditorValueIsValid
        ' Every value is reported valid.
        Dim b As Boolean = True
        Return b
    End Function

#End Region

End Class

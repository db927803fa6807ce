
''' <summary>
''' TextBox for one typed value: free text with an optional leading prefix character, an integer, or
''' a decimal shown with XDecimalDigits places. It works both as a form field bound to a DataRow
''' column through IRowControl and as an in-cell editor through IC1EmbeddedEditor. Input is shaped
''' in three stages: KeyPress drops characters the type cannot hold, TextChanged and KeyDown keep
''' the prefix in front, and Leave rewrites the text into its normal form or clears it when it does
''' not parse. ValidateGetData and C1EditorGetValue turn text into the column value, while
''' ValidateSetData and C1EditorInitialize turn a value back into text. Throughout, a space in
''' m_Prefix means no prefix.
''' </summary>
Public Class VEditBox
    Inherits TextBox
    Implements IRowControl, C1.Win.IC1EmbeddedEditor

#Region "Define Class"

    ''' <summary>
    ''' numeric is 0 and so the enum's default value, but a new box starts as text through
    ''' m_DataType's initializer.
    ''' </summary>
    Public Enum DataTypeEnum
        numeric = 0
        text
        int
    End Enum

#End Region

#Region "Member"

    Private m_DataType As DataTypeEnum = DataTypeEnum.text
    Private m_CanEmpty As Boolean = False
    Private m_Key As String = ""
    ''' <summary>
    ''' Digits after the decimal point when numeric text is formatted with the N pattern.
    ''' </summary>
    Private m_DecimalDigits As Integer = 4
    Private m_Value As Object
    Private m_RowIndex As Integer
    ''' <summary>
    ''' A space marks "no prefix"; every prefix check compares against it.
    ''' </summary>
    Private m_Prefix As Char = " "c
    ''' <summary>
    ''' Text the editor was opened with, put back when Escape ends the edit.
    ''' </summary>
    Private m_OldValue As String 'For c1 editor
    Private m_Refresh As Boolean = True

#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Property"
    <System.ComponentModel.DefaultValue(4)> _
    Public Property XDecimalDigits() As Integer
        Get
            Return m_DecimalDigits
        End Get
        Set(ByVal Value As Integer)
            m_DecimalDigits = Value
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

    Public Property XDataType() As DataTypeEnum
        Get
            Return m_DataType
        End Get
        Set(ByVal Value As DataTypeEnum)
            m_DataType = Value
        End Set
    End Property

    ' DataType为text(默认值)时，此属性不需序列化
    Public Function ShouldSerializeXDataType() As Boolean
        Return (m_DataType <> DataTypeEnum.text)
    End Function

    <System.ComponentModel.DefaultValueAttribute(False)> _
    Public Property XCanEmpty() As Boolean
        Get
            Return m_CanEmpty
        End Get
        Set(ByVal Value As Boolean)
            m_CanEmpty = Value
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

    ''' <summary>
    ''' 0 means  no prefix
    ''' only valid for text datatype
    ''' </summary>
    <System.ComponentModel.DefaultValueAttribute(" "c)> _
    Public Property XPrifix() As Char
        Get
            Return m_Prefix
        End Get
        Set(ByVal Value As Char)
            ' The setter is ignored unless the type is already text, so XDataType must be text
            ' when the prefix is set. Changing the type afterwards leaves the stored prefix in
            ' place.
            If m_DataType <> DataTypeEnum.text Then Exit Property 'no prefix for int and decimal data type
            ' Nothing for Char is Chr(0), which clears both the prefix and the text. Any other
            ' non-space character replaces the whole text, so setting # leaves the box showing #.
            If value = Nothing Then
                m_Prefix = " "c
                Text = ""
            Else
                m_Prefix = Value
                If m_Prefix <> " "c Then
                    Text = m_Prefix
                End If
            End If
        End Set
    End Property

#End Region

#Region "Handler"
    Private Sub ValidateEditBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        If m_DataType = DataTypeEnum.text Then
            ' With prefix #, "  12 " is trimmed to "12" and then becomes "#12".
            Me.Text = Me.Text.Trim
            If m_Prefix <> " "c AndAlso Not Me.Text.StartsWith(m_Prefix) Then
                Me.Text = m_Prefix & Me.Text
            End If
        ElseIf m_DataType = DataTypeEnum.int Then
            Try
                ' Parsing and printing normalizes the number, for example "007" becomes "7".
                ' Empty, non-numeric or out-of-range text (above 2147483647) is cleared.
                Me.Text = Integer.Parse(Me.Text).ToString()
            Catch ex As Exception
                Me.Text = ""
            End Try
        ElseIf m_DataType = DataTypeEnum.numeric Then
            Try
                ' Empty text stays empty instead of failing the parse.
                If Me.Text.Trim.Length = 0 Then Exit Sub
                ' A new NumberFormatInfo uses the default separators (comma groups, dot decimal)
                ' whatever the current culture, while Decimal.Parse reads with the current
                ' culture. With 4 digits, 1234.5 becomes 1,234.5000.
                Dim formatInfo As System.Globalization.NumberFormatInfo = New System.Globalization.NumberFormatInfo
                formatInfo.NumberDecimalDigits = m_DecimalDigits
                Dim temp As Decimal = Decimal.Parse(Me.Text)
                Me.Text = temp.ToString("N", formatInfo)
            Catch ex As Exception
                Me.Text = ""
            End Try
        End If
    End Sub

    Private Sub VEditBoxTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        ' Setting Text here raises TextChanged again, but the text now starts with the prefix, so
        ' this stops after one round. Deleting the # from #ab gives ab, which becomes #ab again.
        If m_DataType = DataTypeEnum.text AndAlso m_Prefix <> " "c AndAlso Not Me.Text.StartsWith(m_Prefix) Then
            Me.Text = m_Prefix & Me.Text
        End If
    End Sub

    Private Sub VEditBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Runs before KeyPress inserts the character, so typing at the very start lands after the
        ' prefix.
        If m_DataType = DataTypeEnum.text AndAlso SelectionStart = 0 AndAlso m_Prefix <> " "c Then
            SelectionStart = 1
        End If
    End Sub

    Private Sub VEditBoxGG_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If m_DataType = DataTypeEnum.int Then
            ' Only digits and control keys such as Backspace pass, so a minus sign cannot be
            ' typed. Text that arrives in other ways is checked on Leave.
            If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
                e.Handled = True
            End If
        ElseIf m_DataType = DataTypeEnum.numeric Then
            ' Dots are not counted, so 1.2.3 can be typed; Leave then fails to parse it and clears
            ' the box.
            If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> "." AndAlso Not Char.IsControl(e.KeyChar) Then
                e.Handled = True
            End If
        End If
    End Sub

#End Region

#Region "IRowControl Interface"

    Public Sub VClear() Implements IRowControl.VClear
        ' With a prefix, a cleared box still shows the prefix on its own.
        If m_DataType = DataTypeEnum.text And m_Prefix <> " "c Then
            Text = m_Prefix
        Else
            Text = ""
        End If
    End Sub

    '''<summary>
    ''' 检查数据的有效性
    ''' </summary>
    ''' <param name="row">row中的字段值可以是字符串</param>
    ''' <remarks>true:检查正常
    ''' false: 说明检查出错，并且提示信息存放在sTip中 </remarks>
    Public Function ValidateGetData(ByVal row As DataRow, ByRef sTip As String) As Boolean Implements IRowControl.ValidateGetData
        ' Trimming writes back into the box, so the user sees the trimmed text after validation.
        Me.Text = Me.Text.Trim

        ' A box holding only its prefix has length 1 and passes this check.
        If Not m_CanEmpty And Me.Text.Length = 0 Then
            sTip = """" + m_Key + """的值不能为空!"
            Return False
        End If

        If m_DataType = DataTypeEnum.text Then
            If m_Prefix <> " "c AndAlso Not Me.Text.StartsWith(m_Prefix) Then
                Me.Text = m_Prefix & Me.Text
            End If
            row(m_RowIndex) = Me.Text
            Return True

        ElseIf m_DataType = DataTypeEnum.int Then
            ' Reached only when XCanEmpty is True; the column then gets 0, not DBNull.
            If Me.Text.Length = 0 Then
                row(m_RowIndex) = 0
                Return True
            Else
                Try
                    row(m_RowIndex) = Integer.Parse(Me.Text)
                    Return True
                Catch ex As Exception
                    sTip = """" + m_Key + """的值必须为有效的整数!"
                    Return False
                End Try
            End If
        ElseIf m_DataType = DataTypeEnum.numeric Then
            Try
                If Me.Text.Trim.Length = 0 Then
                    row(m_RowIndex) = 0
                    Return True
                Else
                    ' Decimal.Parse accepts group separators, so 1,234.5000 written by Leave reads
                    ' back as 1234.5000 under a culture with comma groups and dot decimals.
                    row(m_RowIndex) = Decimal.Parse(Me.Text)
                    Return True
                End If
            Catch ex As Exception
                sTip = """" + m_Key + """的值必须为有效的小数!"
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' 把row的数据转换成界面的值
    ''' </summary>
    ''' <param name="row">value类型可以是字符串</param>
    Public Function ValidateSetData(ByVal row As DataRow) As Boolean Implements IRowControl.ValidateSetData
        If m_DataType = DataTypeEnum.text Then
            ' The field is shown through ToString; a DBNull field shows as empty text.
            Me.Text = row(m_RowIndex).ToString()

        ElseIf m_DataType = DataTypeEnum.numeric Then
            Dim formatInfo As System.Globalization.NumberFormatInfo = New System.Globalization.NumberFormatInfo
            formatInfo.NumberDecimalDigits = m_DecimalDigits
            ' Formats the same way as the Leave handler, so a stored 2.5 with 4 digits shows as
            ' 2.5000.
            Me.Text = CDec(row(m_RowIndex)).ToString("N", formatInfo)

        ElseIf m_DataType = DataTypeEnum.int Then
            ' Integers show through ToString, with no group separators.
            Me.Text = row(m_RowIndex).ToString()
        End If
        Return True
    End Function

#End Region

#Region "C1 editor"

    Public Function C1EditorFormat(ByVal value As Object, ByVal mask As String) As String Implements C1.Win.IC1EmbeddedEditor.C1EditorFormat
        ' Returns an empty string for every value and mask.
        Return ""
    End Function

    Public Function C1EditorGetStyle() As System.Drawing.Design.UITypeEditorEditStyle Implements C1.Win.IC1EmbeddedEditor.C1EditorGetStyle
        ' The host offers no drop-down or dialog button for this editor.
        Return Drawing.Design.UITypeEditorEditStyle.None
    End Function

    Public Function C1EditorGetValue() As Object Implements C1.Win.IC1EmbeddedEditor.C1EditorGetValue
        ' Text type returns trimmed text. Int and numeric text must parse under the current
        ' culture; an empty box gives 0, as in ValidateGetData.
        If m_DataType = DataTypeEnum.text Then
            Return Me.Text.Trim()
        ElseIf m_DataType = DataTypeEnum.int Then
            If Me.Text.Trim.Length = 0 Then Return 0
            Return Integer.Parse(Me.Text)
        ElseIf m_DataType = DataTypeEnum.numeric Then
            If Me.Text.Trim.Length = 0 Then Return 0D
            Return Decimal.Parse(Me.Text)
        End If
    End Function

    Public Sub C1EditorInitialize(ByVal value As Object, ByVal editorAttributes As System.Collections.IDictionary) Implements C1.Win.IC1EmbeddedEditor.C1EditorInitialize
        ' Text is set raw. In text mode with a prefix, TextChanged then adds the prefix, so for
        ' value 12 and prefix # the box shows #12 while m_OldValue keeps 12.
        Me.Text = Convert.ToString(value)
        m_OldValue = Convert.ToString(value)
        Me.BackColor = CType(editorAttributes("BackColor"), Color)
        Me.ForeColor = CType(editorAttributes("ForeColor"), Color)
    End Sub

    Public Function C1EditorKeyDownFinishEdit(ByVal e As KeyEventArgs) As Boolean Implements C1.Win.IC1EmbeddedEditor.C1EditorKeyDownFinishEdit
        Dim key As System.Windows.Forms.Keys = e.KeyCode
        If key = Keys.Enter Then
            Return True
        ElseIf key = Keys.Escape Then
            ' Restoring the raw m_OldValue runs TextChanged again, so the prefix comes back as
            ' well.
            Me.Text = m_OldValue
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub C1EditorSetValue(ByVal value As Object) Implements C1.Win.IC1EmbeddedEditor.C1EditorSetValue
        ' Adds the prefix when the value lacks it: 12 becomes #12, while #12 stays as it is.
        If m_DataType = DataTypeEnum.text And m_Prefix <> " "c Then
            If Convert.ToString(value).StartsWith(m_Prefix) Then
                Me.Text = Convert.ToString(value)
            Else
                Me.Text = m_Prefix & Convert.ToString(value)
            End If
        End If
    End Sub

    Public Sub C1EditorUpdateBounds(ByVal rc As System.Drawing.Rectangle) Implements C1.Win.IC1EmbeddedEditor.C1EditorUpdateBounds
        Me.SetBounds(rc.X, rc.Y, rc.Width, rc.Height)
    End Sub

    Public Function C1EditorValueIsValid() As Boolean Implements C1.Win.IC1EmbeddedEditor.C1EditorValueIsValid
        ' Valid when there is no prefix or when the text starts with it.
        Return m_Prefix = " "c OrElse Me.Text.StartsWith(m_Prefix)
    End Function

#End Region

End Class

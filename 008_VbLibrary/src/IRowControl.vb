''' <summary>
''' A control that edits one field of a DataRow: VEditBox and VComboBox. XRowIndex is the field's
''' column index in the row and XKey its display name, used in the messages of ValidateGetData.
''' ValidateSetData shows the row's value in the control; ValidateGetData checks the control's value
''' and writes it into the row, or returns False with the message in sTip.
''' </summary>
Public Interface IRowControl
    Property XRefresh() As Boolean
    Property XKey() As String
    Property XRowIndex() As Integer
    Sub VClear()
    Function ValidateGetData(ByVal row As DataRow, ByRef sTip As String) As Boolean
    Function ValidateSetData(ByVal row As DataRow) As Boolean
End Interface

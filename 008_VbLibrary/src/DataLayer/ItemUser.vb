Imports System.Data.SqlClient

Namespace DataLayer

    Public Class ItemUser
        Inherits TableBase

#Region " Field "
        '1 对应列号
        Public Const ColUserName As Integer = 0
        ''' <summary>
        ''' Column positions in the table returned by the select-all procedure; InsertRow,
        ''' UpdateRow, DeleteRow and GetNextEmptyRow read the same positions by literal index, so
        ''' these values and those literals must both follow the procedure's column order.
        ''' </summary>
        Public Const ColAbility As Integer = 1
        '2 成员变量
        Private _conn As SqlConnection
        ''' <summary>
        ''' Holds the DataSet from the last ReLoad; ModuleSet returns it, and its first table is the
        ''' one passed to SetTable.
        ''' </summary>
        Private _set As DataSet
#End Region

#Region " Fucntion "

        ''' <summary>
        ''' The connection is stored before ReLoad because ReLoad queries through it, so building
        ''' the object costs one database round trip and leaves the table hooked for automatic
        ''' saving.
        ''' </summary>
        Public Sub New(ByVal conn As SqlConnection)
            _conn = conn
            ReLoad()
        End Sub

        ''' <summary>
        ''' 更新数据
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub ReLoad()
            ' @Master is always sent as Int32.MaxValue; each call replaces _set with a fresh
            ' DataSet whose first table becomes the tracked table.
            _set = SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[PR_ItemUser_SelectAll]", New SqlParameter("@Master", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, Convert.ToInt32(Int32.MaxValue)))
            SetTable(_set.Tables(0))
        End Sub
        ''' <summary>
        ''' 获取默认的一个新Row,表中所有字段均为可以接受的最小值
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetNextEmptyRow() As DataRow
            ' NewRow only creates a detached row with the table's schema; nothing is written until
            ' the caller adds it to the table, which raises RowChanged with Add and so calls
            ' InsertRow. Example: the defaults give user name "" and ability 0.
            Dim row As DataRow = m_dataTable.NewRow
            row(0) = ""
            row(1) = 0
            Return row
        End Function
        ''' <summary>
        ''' 获取该行主键的说明文本
        ''' </summary>
        ''' <param name="row"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
            ' No description is built for this table, so callers get an empty string whatever the
            ' row holds.
            Return ""
        End Function
        Public Overrides ReadOnly Property ModuleSet() As DataSet
            Get
                Return _set
            End Get
        End Property
        ''' <summary>
        ''' 获取所有需要添加的用户(已经遍历的树中添加过的用户不在检索出的范围内,)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAddUsers() As DataTable
            ' Runs a separate procedure and returns its first table directly; the result is
            ' neither stored in _set nor hooked by SetTable, so edits to it are not written back.
            Return SqlHelper.ExecuteDataset(_conn, CommandType.StoredProcedure, "[dbo].[PR_ItemUser_SelectAllAdd]").Tables(0)
        End Function
#End Region

#Region "操作表的方法"
        ''' <summary>
        ''' 添加一个物品使用者
        ''' </summary>
        ''' <param name="row"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
            ' Called from the base class RowChanged handler when a row is added; both values come
            ' from the row's current version. A reported count of 1 affected row returns True and
            ' lets the handler accept the row, while 0 returns False.
            Dim param(1) As SqlParameter
            param(0) = New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(0))
            param(1) = New SqlParameter("@Ability", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, row(1))
            Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_ItemUser_Insert]", param) >= 1
        End Function
        ''' <summary>
        ''' 更新一行物品使用者信息
        ''' </summary>
        ''' <param name="row"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
            ' Sends the current user name with the new ability, so the procedure locates the
            ' record by the name as it now stands in the row.
            Dim param(1) As SqlParameter
            param(0) = New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(0))
            param(1) = New SqlParameter("@Ability", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, row(1))
            Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_ItemUser_Update]", param) >= 1
        End Function
        ''' <summary>
        ''' 删除一行物品使用者信息
        ''' </summary>
        ''' <param name="row"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
            Dim param(0) As SqlParameter
            ' The original version is read because the row is already marked deleted when this
            ' runs, and a deleted row has no current version to read.
            param(0) = New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(0, DataRowVersion.Original))
            Return SqlHelper.ExecuteNonQuery(_conn, CommandType.StoredProcedure, "[dbo].[PR_ItemUser_Delete]", param) >= 1
        End Function
#End Region

    End Class

End Namespace

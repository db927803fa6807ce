Imports System.Data.SqlClient

Namespace DataLayer

    Public Class SystemUser
        Inherits TableBase

#Region " Field "
        '1 对应列号
        Public Const ColUserName As Integer = 0
        ''' <summary>
        ''' Column positions in the select-all result; InsertRow, UpdateRow and GetNextEmptyRow use
        ''' the same order through literal indices.
        ''' </summary>
        Public Const ColPassW As Integer = 1
        Public Const ColAbility As Integer = 2
        Public Const ColMemo As Integer = 3
        '2 成员变量
        Private _set As DataSet
#End Region

#Region " F  Function "

        ''' <summary>
        ''' Loads the data at construction; every query in this class is given the connection string
        ''' held by FoundationConnstr rather than a connection passed in.
        ''' </summary>
        Public Sub New()
            ReLoad()
        End Sub

        ''' <summary>
        ''' 更新数据
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub ReLoad()
            ' Replaces _set with a fresh DataSet and makes its first table the tracked one, so
            ' rows added, edited or deleted afterwards reach the database through the overrides
            ' below.
            _set = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_SoftUser_SelectAll]")
            SetTable(_set.Tables(0))
        End Sub
        ''' <summary>
        ''' 获取默认的一个新Row,表中所有字段均为可以接受的最小值
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetNextEmptyRow() As DataRow
            ' Returns a detached row with empty strings for name, password and memo and 0 for
            ' ability; it reaches the database only once the caller adds it to the table, which
            ' triggers InsertRow.
            Dim row As DataRow = m_dataTable.NewRow
            row(0) = ""
            row(2) = 0
            row(1) = ""
            row(3) = ""
            Return row
        End Function
        ''' <summary>
        ''' 获取该行主键的说明文本
        ''' </summary>
        ''' <param name="row"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetPrimaryKey(ByVal row As DataRow) As String
            ' Builds a label from the user name in quotes: a row whose name is abc yields
            ' 用户名:"abc".
            Return "用户名:""" & row(ColUserName).ToString & """"
        End Function
        ''' <summary>
        ''' 获取DataSet对象
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ModuleSet() As DataSet
            Get
                Return _set
            End Get
        End Property
        ''' <summary>
        ''' 更新密码
        ''' </summary>
        ''' <param name="passWord"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function UpdatePassWord(ByVal passWord As String) As Boolean
            ' Shared, so it needs no loaded table: it changes the password of the user named by
            ' FoundationConnstr.UserName and returns True when the procedure reports at least one
            ' affected row. _set is not touched, so a loaded table still shows the old password
            ' until ReLoad.
            Dim param(1) As SqlParameter
            param(0) = New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, FoundationConnstr.UserName)
            param(1) = New SqlParameter("@NewPass", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, passWord)
            Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_SoftUser_UpdatePassWord]", param) >= 1

        End Function
#End Region

#Region "操作表的方法"
        ''' <summary>
        ''' 添加一个系统用户
        ''' </summary>
        ''' <param name="row"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function InsertRow(ByVal row As System.Data.DataRow) As Boolean
            ' All four columns are sent here, including the password; the memo parameter is sized
            ' 100 while the text fields before it are 50.
            Dim param(3) As SqlParameter
            param(0) = New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(0))
            param(1) = New SqlParameter("@PassW", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(1))
            param(2) = New SqlParameter("@Ability", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, row(2))
            param(3) = New SqlParameter("@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(3))
            Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_SoftUser_Insert]", param) >= 1
        End Function
        ''' <summary>
        ''' 更新一行系统用户信息
        ''' </summary>
        ''' <param name="row"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function UpdateRow(ByVal row As System.Data.DataRow) As Boolean
            ' Only name, ability and memo are passed, taken from row(0), row(2) and row(3), so an
            ' edited password column is not sent by this path; UpdatePassWord is the call that
            ' changes a password.
            Dim param(2) As SqlParameter
            param(0) = New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(0))
            param(1) = New SqlParameter("@Ability", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Default, row(2))
            param(2) = New SqlParameter("@Memo", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(3))
            Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_SoftUser_Update]", param) >= 1
        End Function
        ''' <summary>
        ''' 删除一行系统用户信息
        ''' </summary>
        ''' <param name="row"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function DeleteRow(ByVal row As System.Data.DataRow) As Boolean
            Dim param(0) As SqlParameter
            ' Reads the original user name since a deleted row exposes no current version; a True
            ' result lets the base handler accept the deletion, which removes the row from the
            ' table.
            param(0) = New SqlParameter("@UserName", SqlDbType.VarChar, 50, ParameterDirection.Input, False, 0, 0, "", DataRowVersion.Default, row(0, DataRowVersion.Original))
            Return SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.StoredProcedure, "[dbo].[PR_SoftUser_Delete]", param) >= 1

        End Function
#End Region

    End Class

End Namespace

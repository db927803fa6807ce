Imports System.Data.SqlClient


Namespace DataLayer

#Region "表基类"
    ''' <summary>
    ''' 表基类
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class TableBase

#Region "属性"
        ''' <summary>
        ''' 自动保存,在数据源变化时自动修改数据库中的数据
        ''' </summary>
        ''' <remarks></remarks>
        Protected m_autoSave As Boolean = True
        ''' <summary>
        ''' 手动写入数据库标志
        ''' </summary>
        ''' <remarks></remarks>
        Protected m_needSave As Boolean = False
        ''' <summary>
        ''' 数据表
        ''' </summary>
        ''' <remarks></remarks>
        Protected m_dataTable As DataTable
#End Region

#Region "抽象方法"
        ''' <summary>
        ''' 更新数据
        ''' </summary>
        ''' <remarks></remarks>
        Public MustOverride Sub ReLoad()
        ''' <summary>
        ''' 表所在的DataSet
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public MustOverride ReadOnly Property ModuleSet() As DataSet
        ''' <summary>
        ''' 获取默认的一个新Row,表中所有字段均为可以接受的最小值
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride Function GetNextEmptyRow() As DataRow
        ''' <summary>
        ''' 获取该行主键的说明文本
        ''' </summary>
        ''' <param name="row"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride Function GetPrimaryKey(ByVal row As DataRow) As String
        ''' <summary>
        ''' 修改一行数据
        ''' </summary>
        Protected MustOverride Function UpdateRow(ByVal row As DataRow) As Boolean
        ''' <summary>
        ''' 添加一行数据
        ''' </summary>
        Protected MustOverride Function InsertRow(ByVal row As DataRow) As Boolean
        ''' <summary>
        ''' 删除一行数据
        ''' </summary>
        Protected MustOverride Function DeleteRow(ByVal row As DataRow) As Boolean

#End Region

#Region "虚方法(子类需要时重载)"
        ''' <summary>
        ''' 获得数树型结构中的层次
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function GetMaxLevel() As Integer
            ' Returns 0 unless a subclass overrides it.
            Return 0
        End Function
#End Region

#Region "事件"
        ''' <summary>
        ''' Raised by RowChanged only when an update fails, passing on the original sender and event
        ''' arguments so handlers can read the row and its RowError.
        ''' </summary>
        Public Event RowErrorHandler As RowError
#End Region

#Region "保护方法"
        ''' <summary>
        ''' Subclasses call this from ReLoad; RowChanged and RowDeleted are both routed into the
        ''' same handler, so inserts, edits and deletes all pass through RowChanged. Each call adds
        ''' handlers to the table it is given and removes none from an earlier table.
        ''' </summary>
        Protected Sub SetTable(ByVal table As DataTable)
            m_dataTable = table
            AddHandler m_dataTable.RowChanged, AddressOf Me.RowChanged
            AddHandler m_dataTable.RowDeleted, AddressOf Me.RowChanged
        End Sub
#End Region

#Region "公共方法"
        ''' <summary>
        ''' 手动存储时用于写入数据库中
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SaveAll() As Boolean
        End Function
#End Region

#Region "属性"
        ''' <summary>
        ''' Returns the table last passed to SetTable, or Nothing before the first call.
        ''' </summary>
        Public ReadOnly Property MouduleTable() As DataTable
            Get
                Return m_dataTable
            End Get
        End Property
        ''' <summary>
        ''' Set True by RowChanged when a change arrives while automatic saving is off.
        ''' </summary>
        Public ReadOnly Property NeedSave() As Boolean
            Get
                Return m_needSave
            End Get
        End Property
        ''' <summary>
        ''' 设置是否自动存储
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Property AutoSave() As Boolean
            Get
                Return m_autoSave
            End Get
            Set(ByVal Value As Boolean)
                ' SaveAll runs only on the switch from off to on, and before the flag is updated.
                If Value And Not m_autoSave Then
                    SaveAll()
                End If
                m_autoSave = Value
            End Set
        End Property
#End Region

#Region "操作表的方法"
        Private Sub RowChanged(ByVal sender As Object, ByVal e As DataRowChangeEventArgs)
            ' Commit and Rollback come from AcceptChanges and RejectChanges, including the
            ' AcceptChanges called below, so returning here keeps the handler from reacting to its
            ' own bookkeeping.
            If e.Action = DataRowAction.Commit OrElse e.Action = DataRowAction.Nothing OrElse e.Action = DataRowAction.Rollback Then
                Exit Sub
            End If

            ' Starts as Nothing on every call and stays so when a write returns False without
            ' throwing; the Finally block uses that to tell the two failure kinds apart.
            Dim errStr As String

            ' With automatic saving off nothing is sent: the flag is raised and the row keeps its
            ' pending state.
            If Not m_autoSave Then
                m_needSave = True
            Else
                Dim result As Boolean = False
                Try
                    ' Example: editing one cell of an existing row raises Change and runs
                    ' UpdateRow, adding a row from GetNextEmptyRow raises Add, and deleting a row
                    ' raises Delete through RowDeleted.
                    Select Case e.Action
                        Case DataRowAction.Change ' = 2,  修改数据

                            result = UpdateRow(e.Row)
                        Case DataRowAction.Add ' = 16, 添加数据

                            result = InsertRow(e.Row)

                        Case DataRowAction.Delete ' = 1, 删除数据

                            result = DeleteRow(e.Row)

                    End Select
                Catch sqlErr As SqlException
                    ' Only the first error in the collection decides the marker text.
                    Select Case sqlErr.Errors(0).Number
                        Case 2627   '主键重复
                            errStr = ErrorString.PrimaryKey
                        Case 547   '外键关联
                            errStr = ErrorString.Relation
                        Case 11
                            errStr = ErrorString.LocalNet
                        Case -2
                            errStr = ErrorString.RemoteNet
                        Case 17
                            errStr = ErrorString.SqlShutDown
                        Case Else
                            ' Any other number is matched on the message text, compared in upper
                            ' case against USED.
                            If sqlErr.Message.ToUpper() = "USED" Then
                                errStr = ErrorString.Used
                            Else
                                errStr = ErrorString.UnKnow
                            End If
                    End Select
                Catch ex As Exception
                    ' Every non-SQL failure maps to the unknown marker.
                    errStr = ErrorString.UnKnow
                Finally
                    ' Result is still False whenever an exception was caught, so every failure
                    ' reaches the else branch.
                    If result Then
                        ' Accepting marks the row unchanged, and for a deleted row removes it from
                        ' the table; this raises Commit, which the first check ignores.
                        e.Row.AcceptChanges()
                    Else
                        If errStr Is Nothing Then
                            ' Reached when the write threw nothing yet reported no affected rows,
                            ' for example an update whose procedure matched no record.
                            errStr = ErrorString.Synchron
                        End If
                        e.Row.RowError = errStr
                        ' RowError is set for any failed action, but the event is raised only for
                        ' edits, so failed inserts and deletes are signalled solely through
                        ' RowError.
                        If e.Action = DataRowAction.Change Then
                            RaiseEvent RowErrorHandler(sender, e)
                        End If
                    End If
                End Try
            End If
        End Sub
#End Region

    End Class
#End Region

#Region "出错后的标识字符"
    ''' <summary>
    ''' Marker strings written into DataRow.RowError by TableBase.RowChanged; callers compare
    ''' RowError against these constants to learn why a write failed.
    ''' </summary>
    Public Class ErrorString
        Public Const PrimaryKey = "KeyRepeated"
        Public Const Relation = "RelationBreak"
        Public Const LocalNet = "LocalNetworkBreak"
        Public Const RemoteNet = "RemoteNetworkBreak"
        Public Const Synchron = "SynchronWrite"
        Public Const SqlShutDown = "SqlServerShutDown"

        ''' <summary>
        ''' Matches the upper-cased message test in RowChanged, so it must stay in upper case.
        ''' </summary>
        Public Const Used = "USED"

        Public Const UnKnow = "Don'tKnow"

    End Class
#End Region

End Namespace

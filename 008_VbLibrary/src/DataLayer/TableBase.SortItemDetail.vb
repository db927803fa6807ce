Imports System.Data.SqlClient

Namespace DataLayer
#Region "排序构件基类"
    Public MustInherit Class SortTableBase
        Inherits TableBase

#Region "属性"
        ''' <summary>
        ''' Column indices a subclass is expected to assign; until it does, each stays 0, the first
        ''' column. The XCol properties below expose them read-only.
        ''' </summary>
        Protected m_ColTreeId As Integer
        Protected m_ColTreeCode As Integer
        Protected m_ColUserCode As Integer

        Public MustOverride ReadOnly Property RationSort() As Object
#End Region


#Region "公共属性"
        ''' <summary>
        ''' Lets callers index rows of MouduleTable by this column without knowing the concrete
        ''' subclass's layout.
        ''' </summary>
        Public ReadOnly Property XColTreeId() As Integer
            Get
                Return m_ColTreeId
            End Get
        End Property
        Public ReadOnly Property XColTreeCode() As Integer
            Get
                Return m_ColTreeCode
            End Get
        End Property
        Public ReadOnly Property XColUserCode() As Integer
            Get
                Return m_ColUserCode
            End Get
        End Property
#End Region

    End Class
#End Region

#Region "物品构件基类"

    ''' <summary>
    ''' Follows the same pattern as SortTableBase: protected column indices assigned by the subclass
    ''' and read through XCol properties.
    ''' </summary>
    Public MustInherit Class ItemTableBase
        Inherits TableBase

#Region "属性"
        ''' <summary>
        ''' 物品左树的节点编号
        ''' </summary>
        ''' <remarks></remarks>
        Protected m_ColTreeId As Integer
        ''' <summary>
        ''' 物品编号
        ''' </summary>
        ''' <remarks></remarks>
        Protected m_ColGljCode As Integer
        ''' <summary>
        ''' 名称
        ''' </summary>
        ''' <remarks></remarks>
        Protected m_ColName As Integer

        ''' <summary>
        ''' Unlike the read-only abstract members of the sibling classes, this one must be writable
        ''' in every subclass.
        ''' </summary>
        Public MustOverride Property TreeId() As Object
#End Region

#Region "公共属性"
        Public ReadOnly Property XColTreeId() As Integer
            Get
                Return m_ColTreeId
            End Get
        End Property
        Public ReadOnly Property XColGljCode() As Integer
            Get
                Return m_ColGljCode
            End Get
        End Property
        Public ReadOnly Property XColName() As Integer
            Get
                Return m_ColName
            End Get
        End Property
#End Region

    End Class
#End Region

#Region "物品其他信息"
    ''' <summary>
    ''' Holds the positions of the item code and detail code columns; both default to 0 until a
    ''' subclass assigns them.
    ''' </summary>
    Public MustInherit Class DetailTableBase
        Inherits TableBase

        ''' <summary>
        ''' 物品编号
        ''' </summary>
        ''' <remarks></remarks>
        Protected m_ColGljCode As Integer
        ''' <summary>
        ''' 明细码列序号
        ''' </summary>
        ''' <remarks></remarks>
        Protected m_ColDetailCode As Integer

        Public MustOverride ReadOnly Property GljCode() As Object
#Region "公共属性"
        Public ReadOnly Property XColGljCode() As Integer
            Get
                Return m_ColGljCode
            End Get
        End Property
        ''' <summary>
        ''' Returns the detail code column index, for indexing rows of MouduleTable.
        ''' </summary>
        Public ReadOnly Property XColDetailCode() As Integer
            Get
                Return m_ColDetailCode
            End Get

        End Property
#End Region
    End Class

#End Region

End Namespace

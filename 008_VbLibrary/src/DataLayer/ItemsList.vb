' Builds, for one user, the list of account databases they may open, kept as parallel lists of
' database name, item name, file name and setup user that share one index. Each load method reads
' the full database list from the PR_OPEN_ITEMS procedure, taking column 0 as the database name
' and column 3 as the file name. It then decides for each database whether to list it, either by
' querying that database directly or by filtering tables read once from Master. Open and Open1
' also fill the CanDo and RationSort arrays at the same index, and the indexed properties look
' these up by item name. Some methods drop databases holding at most one user table, and every
' load method tries to drop a database whose query raises a SqlException numbered 945.
Namespace DataLayer

Public Class ItemsList
    ''' <summary>
    ''' Database names of the listed items; index k here and in m_itemNames and m_FileNames
    ''' describes the same database, as does m_CanDo and m_RationSort after Open or Open1. Manage,
    ''' Manage1 and both ImportFromOther methods add to all four lists together, while Open and
    ''' Open1 leave m_SetupUserNames untouched. No method clears these lists, so a second load on
    ''' one instance appends after the first.
    ''' </summary>
    Private m_dbNames As Specialized.StringCollection = _
        New Specialized.StringCollection
    ''' <summary>
    ''' Display item names, taken from ITEMSETUP or from Master..TalreliaMain depending on the load
    ''' method; CanDo, RationSort and DbName find a database by searching this list.
    ''' </summary>
    Private m_itemNames As Specialized.StringCollection = _
        New Specialized.StringCollection
    ''' <summary>
    ''' Rights value per listed database, written only by Open and Open1, which size it from the
    ''' PR_OPEN_ITEMS row count; the other load methods never size it.
    ''' </summary>
    Private m_CanDo() As Integer
    ''' <summary>
    ''' Rating-system number per listed database, written only by Open and Open1 at the index
    ''' m_dbNames.Add returned.
    ''' </summary>
    Private m_RationSort() As Integer
    ''' <summary>
    ''' Column 3 of the PR_OPEN_ITEMS row for each listed database.
    ''' </summary>
    Private m_FileNames As Specialized.StringCollection = _
    New Specialized.StringCollection

    ''' <summary>
    ''' User who owns each database's setup, meaning the user whose ABILITY equals Integer.MaxValue
    ''' in that database's ITEMUSER table or in Master..TalreliaDetail; several methods fall back to
    ''' admin when there is none.
    ''' </summary>
    Private m_SetupUserNames As Collections.Specialized.StringCollection = _
       New Collections.Specialized.StringCollection
    ''' <summary>
    ''' Returns the live collection itself, so a caller that adds or removes entries breaks its
    ''' alignment with the other lists.
    ''' </summary>
    Public ReadOnly Property ItemNameList() As Specialized.StringCollection
        Get
            Return m_itemNames
        End Get
    End Property
    Public ReadOnly Property DBNameList() As Specialized.StringCollection
        Get
            Return m_dbNames
        End Get
    End Property
    Public ReadOnly Property FileNameList() As Collections.Specialized.StringCollection
        Get
            Return m_FileNames
        End Get
    End Property

    '设置工号
    Public ReadOnly Property SetupUserList() As Collections.Specialized.StringCollection
        Get
            Return m_SetupUserNames
        End Get
    End Property



    '是否检查密码
    Public ReadOnly Property IsCheck() As Boolean
        Get
            ' Reads the CheckTalreliaPassWord bit of the current user's ability mask. When it is
            ' set, CanDo always returns 1 and every surviving database that has a name is listed.
            If (FoundationConnstr.UserAbility And TalreliaDetailAbility.CheckTalreliaPassWord) <> 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Finds the item name's position k and returns m_CanDo(k). An unknown name makes IndexOf
    ''' return -1 and the array read throw, and with duplicate names the first match wins. The flag
    ''' check comes first, so with the flag set unknown names return 1 instead of throwing.
    ''' </summary>
    Default Public ReadOnly Property CanDo(ByVal itemName As String) As Integer
        Get
            If IsCheck Then Return 1

            Return m_CanDo(m_itemNames.IndexOf(itemName))
        End Get
    End Property

    ''' <summary>
    ''' Same lookup as CanDo without the flag short-cut: an unknown name throws, and values exist
    ''' only after Open or Open1.
    ''' </summary>
    Public ReadOnly Property RationSort(ByVal itemName As String) As Integer
        Get
            Return m_RationSort(m_itemNames.IndexOf(itemName))
        End Get
    End Property

    ''' <summary>
    ''' Maps an item name back to its database name through the shared index; an unknown name
    ''' throws.
    ''' </summary>
    Public ReadOnly Property DbName(ByVal itemName As String) As String
        Get
            Return m_dbNames(m_itemNames.IndexOf(itemName))
        End Get
    End Property

    ''' <summary>
    ''' Doubles each single quote so a user name can sit inside a T-SQL string literal, e.g. a'b
    ''' becomes a''b; Nothing is passed through unchanged.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function

    '将普通用户管理起来 ，SQL借号用户不在此列
    Public Sub Manage1(ByVal userName As String)

        ' Every load method except ImportFromOther1 makes this call before reading PR_OPEN_ITEMS.
        DBUtility.TalreliaMasterDetailUpdateItemNameNull()
        Dim dbNameList As Collections.Specialized.StringCollection = New Collections.Specialized.StringCollection
        Dim m_FileNameList As Collections.Specialized.StringCollection = _
                             New Collections.Specialized.StringCollection
        ' Names and file names are copied into two local lists with matching indexes, and the
        ' reader is closed before the loop sends its own queries.
        Dim r As SqlClient.SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, _
                            CommandType.StoredProcedure, Resource.Items("PR_OPEN_ITEMS"))


        While r.Read()
            dbNameList.Add(r.GetString(0))
            m_FileNameList.Add(r.GetString(3))
        End While
        r.Close()

        Dim i As Integer
        ' Each database is handled on its own: a SqlException for one is dealt with in the catch
        ' below and the loop moves on to the next.
        For i = 0 To dbNameList.Count - 1

            Try
                '若数据库中用户表大于同时满足
                If CInt(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
                                     String.Format("SELECT COUNT(*) FROM {0}..SYSOBJECTS WHERE XTYPE='U'", dbNameList(i)))) <= 1 Then
                    ' A database holding one user table or none is dropped and not listed; a
                    ' failed drop is ignored.
                    Try
                        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, _
                                              CommandType.Text, String.Format("DROP DATABASE {0}", dbNameList(i)))
                    Catch ex As Exception

                    End Try
                Else
                    Dim found As Boolean = False
                    ' obj is the user's ABILITY in this database's ITEMUSER, or Nothing when they
                    ' have no row; UserNameDB is the user whose ABILITY equals Integer.MaxValue.
                    Dim obj As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
                            String.Format("SELECT ABILITY FROM {0}..ITEMUSER WHERE USERNAME = '{1}'", _
                                          dbNameList(i), SqlText(userName)))
                    Dim UserNameDB As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
                           String.Format("SELECT UserName FROM {0}..ITEMUSER WHERE ABILITY =  {1} ", _
                                         dbNameList(i), Integer.MaxValue))


                    '如果是帐号admin 那么超级管理员可以看到旗下所有的帐套而不论存不存在
                    If userName.ToLower = "admin" Then
                        ' found keeps the second branch from adding the same database again.
                        ' Because of ToLower, Admin and ADMIN also take this branch and see every
                        ' database, even one where they have no ITEMUSER row.
                        found = True
                        Dim iIndex As Integer
                        iIndex = m_dbNames.Add(dbNameList(i))
                        Me.m_FileNames.Add(m_FileNameList(i))
                        ' ExecuteScalar yields the first column of the first row, so only the
                        ' first ITEMSETUP name is used.
                        m_itemNames.Add(CStr(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
                                       String.Format("SELECT ITEMNAME  FROM {0}..ITEMSETUP", dbNameList(i)))))
                        m_SetupUserNames.Add(UserNameDB)
                    End If



                    If Not found Then
                        ' AndAlso binds tighter than Or, so this reads (obj has a value) Or
                        ' IsCheck: any ITEMUSER row, even one with ABILITY 0, lists the database,
                        ' and with the flag set every user gets it.
                        If (obj IsNot Nothing AndAlso obj IsNot DBNull.Value Or Me.IsCheck) Then
                            Dim index As Integer
                            index = m_dbNames.Add(dbNameList(i))
                            Me.m_FileNames.Add(m_FileNameList(i))
                            m_itemNames.Add(CStr(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
                                          String.Format("SELECT ITEMNAME FROM {0}..ITEMSETUP", dbNameList(i)))))
                            m_SetupUserNames.Add(UserNameDB)
                        End If
                    End If

                End If

            Catch ex As SqlClient.SqlException
                ' Only a SqlException whose first error has number 945 leads to a drop attempt;
                ' other SQL errors just skip this database, and non-SQL exceptions leave the
                ' method.
                If ex.Errors(0).Number = 945 Then
                    Try
                        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, _
                                              CommandType.Text, String.Format("DROP DATABASE {0}", dbNameList(i)))
                    Catch ex2 As Exception

                    End Try
                End If

            End Try
        Next i


    End Sub
    ''' <summary>
    ''' Lists the same kind of databases as Manage1, but decides from three tables read once from
    ''' Master instead of querying each database, and never drops a database for its table count.
    ''' </summary>
    Public Sub Manage(ByVal userName As String)

        DBUtility.TalreliaMasterDetailUpdateItemNameNull()
        Dim dbNameList As Collections.Specialized.StringCollection = New Collections.Specialized.StringCollection
        Dim m_FileNameList As Collections.Specialized.StringCollection = _
                             New Collections.Specialized.StringCollection
        Dim r As SqlClient.SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, _
                            CommandType.StoredProcedure, Resource.Items("PR_OPEN_ITEMS"))

        While r.Read()
            dbNameList.Add(r.GetString(0))
            m_FileNameList.Add(r.GetString(3))
        End While
        r.Close()


        ' tbMaster holds the owner rows (ABILITY equals Integer.MaxValue), tbDetail this user's
        ' rows and tbItemName the display names; a database outside the GS, SD and SJ prefixes
        ' gets no rowItem and is skipped, even for admin.
        Dim tbMaster As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, _
                            CommandType.Text, String.Format("SELECT  UserName,ItemDbName FROM Master..TalreliaDetail WHERE ABILITY =  {0}  and left(ItemDbName,2) in ('GS','SD','SJ')", Integer.MaxValue)).Tables(0)
        ' Only the presence of a tbDetail row is checked below, not its ABILITY value.
        Dim tbDetail As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, _
                           CommandType.Text, String.Format("SELECT ABILITY ,ItemDbName FROM Master..TalreliaDetail WHERE USERNAME = '{0}' and left(ItemDbName,2) in ('GS','SD','SJ')", SqlText(userName))).Tables(0)
        Dim tbItemName As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, _
                           CommandType.Text, "SELECT ITEMNAME,-1 as ITEMTYPE,ItemDbName FROM Master..TalreliaMain where   left(ItemDbName,2)  in ('GS','SD','SJ') ").Tables(0)


        Dim i As Integer
        For i = 0 To dbNameList.Count - 1

            Try

                Dim found As Boolean = False

                ' Select filters in memory and may return several rows, but only the first row of
                ' each result is read.
                Dim rowsUserName As DataRow() = tbDetail.Select(String.Format("ItemDbName='{0}'", dbNameList(i)))
                Dim rowsMaster As DataRow() = tbMaster.Select(String.Format("ItemDbName='{0}'", dbNameList(i)))
                ' A database with no rowItem row has no name and is skipped below. One with no
                ' owner row is listed under admin, as ImportFromOther does.
                Dim rowItem As DataRow() = tbItemName.Select(String.Format("ItemDbName='{0}'", dbNameList(i)))
                Dim UserNameDB As Object = "admin"
                If rowsMaster.Length > 0 Then UserNameDB = rowsMaster(0)(0)


                '如果是帐号admin 那么超级管理员可以看到旗下所有的帐套而不论存不存在
                If userName.ToLower = "admin" AndAlso rowItem.Length > 0 Then
                    found = True
                    Dim iIndex As Integer
                    iIndex = m_dbNames.Add(dbNameList(i))
                    Me.m_FileNames.Add(m_FileNameList(i))
                    m_itemNames.Add(rowItem(0)(0))
                    m_SetupUserNames.Add(UserNameDB)
                End If



                If Not found Then
                    ' Any TalreliaDetail row for this user qualifies, whatever its ABILITY; with
                    ' the flag set any user qualifies, but TalreliaMain must still name the
                    ' database.
                    If (rowsUserName.Length > 0 Or Me.IsCheck) AndAlso rowItem.Length > 0 Then
                        Dim index As Integer
                        index = m_dbNames.Add(dbNameList(i))
                        Me.m_FileNames.Add(m_FileNameList(i))
                        m_itemNames.Add(rowItem(0)(0))
                        m_SetupUserNames.Add(UserNameDB)
                    End If
                End If
            Catch ex As SqlClient.SqlException
                If ex.Errors(0).Number = 945 Then
                    Try
                        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, _
                                              CommandType.Text, String.Format("DROP DATABASE {0}", dbNameList(i)))
                    Catch ex2 As Exception

                    End Try
                End If

            End Try
        Next i


    End Sub

    ''' <summary>
    ''' Lists the other databases owned by userName: SelfDbName is left out, and with isCompare set
    ''' only databases whose ITEMSETUP Rationsort equals the Rationsort argument are kept. Unlike
    ''' the other load methods it does not call TalreliaMasterDetailUpdateItemNameNull first.
    ''' </summary>
    Public Sub ImportFromOther1(ByVal SelfDbName As String, ByVal Rationsort As Integer, ByVal isCompare As Boolean, ByVal userName As String)

        Dim dbNameList As Collections.Specialized.StringCollection = New Collections.Specialized.StringCollection
        Dim m_FileNameList As Collections.Specialized.StringCollection = _
               New Collections.Specialized.StringCollection
        Dim r As SqlClient.SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, _
                            CommandType.StoredProcedure, Resource.Items("PR_OPEN_ITEMS"))


        While r.Read()
            ' The exclusion is an exact string compare against column 0, so only that one database
            ' is left out.
            If SelfDbName <> r.GetString(0) Then
                dbNameList.Add(r.GetString(0))
                m_FileNameList.Add(r.GetString(3))
            End If
            
        End While
        r.Close()

        Dim i As Integer
        For i = 0 To dbNameList.Count - 1

            Try
                '若数据库中用户表大于同时满足
                If CInt(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
                                     String.Format("SELECT COUNT(*) FROM {0}..SYSOBJECTS WHERE XTYPE='U'", dbNameList(i)))) <= 1 Then
                    Try
                        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, _
                                              CommandType.Text, String.Format("DROP DATABASE {0}", dbNameList(i)))
                    Catch ex As Exception

                    End Try
                Else

                    Dim UserNameDB As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
                           String.Format("SELECT UserName FROM {0}..ITEMUSER WHERE ABILITY =  {1} ", _
                                         dbNameList(i), Integer.MaxValue))

                    ' With no owner row the database counts as owned by admin, so an admin caller
                    ' gets every database that has no owner.
                    If UserNameDB Is Nothing OrElse UserNameDB Is DBNull.Value Then
                        UserNameDB = "admin"
                    End If

                    If isCompare Then

                        Dim Rationsort_ As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
                                                                            String.Format("SELECT top 1 Rationsort FROM {0}..ITEMSETUP   ", dbNameList(i)))

                        ' A missing Rationsort counts as 0, e.g. an empty ITEMSETUP matches only
                        ' when the Rationsort argument is 0.
                        If Rationsort_ Is Nothing OrElse Rationsort_ Is DBNull.Value Then
                            Rationsort_ = 0
                        End If

                        ' The rating system and the owner must both match; IsCheck plays no part
                        ' here, so the password-check flag does not widen this list.
                        If CInt(Rationsort_) = Rationsort AndAlso UserNameDB = userName Then
                            Dim iIndex As Integer
                            iIndex = m_dbNames.Add(dbNameList(i))
                            Me.m_FileNames.Add(m_FileNameList(i))
                            m_itemNames.Add(CStr(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
                                     String.Format("SELECT ITEMNAME FROM {0}..ITEMSETUP", dbNameList(i)))))
                            m_SetupUserNames.Add(UserNameDB)
                        End If

                    Else
                        ' Without isCompare only ownership decides.
                        If UserNameDB = userName Then
                            Dim index As Integer
                            index = m_dbNames.Add(dbNameList(i))
                            Me.m_FileNames.Add(m_FileNameList(i))
                            m_itemNames.Add(CStr(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
                                         String.Format("SELECT ITEMNAME FROM {0}..ITEMSETUP", dbNameList(i)))))
                            m_SetupUserNames.Add(UserNameDB)
                        End If

                    End If

                    
                End If

            Catch ex As SqlClient.SqlException
                If ex.Errors(0).Number = 945 Then
                    Try
                        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, _
                                              CommandType.Text, String.Format("DROP DATABASE {0}", dbNameList(i)))
                    Catch ex2 As Exception

                    End Try
                End If

            End Try
        Next i


    End Sub


    ''' <summary>
    ''' Same selection as ImportFromOther1, but the owner and Rationsort come from Master tables
    ''' read once rather than from each database, and only databases with a TalreliaMain row are
    ''' listed.
    ''' </summary>
    Public Sub ImportFromOther(ByVal SelfDbName As String, ByVal Rationsort As Integer, ByVal isCompare As Boolean, ByVal userName As String)
        DBUtility.TalreliaMasterDetailUpdateItemNameNull()
        Dim dbNameList As Collections.Specialized.StringCollection = New Collections.Specialized.StringCollection
        Dim m_FileNameList As Collections.Specialized.StringCollection = _
               New Collections.Specialized.StringCollection
        Dim r As SqlClient.SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, _
                            CommandType.StoredProcedure, Resource.Items("PR_OPEN_ITEMS"))


        While r.Read()
            If SelfDbName <> r.GetString(0) Then
                dbNameList.Add(r.GetString(0))
                m_FileNameList.Add(r.GetString(3))
            End If

        End While
        r.Close()

        ' Owner rows: for each database, the user whose ABILITY equals Integer.MaxValue in
        ' TalreliaDetail.
        Dim tbMaster As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, _
                           CommandType.Text, String.Format("SELECT  UserName,ItemDbName FROM Master..TalreliaDetail WHERE ABILITY =  {0}  and left(ItemDbName,2) in ('GS','SD','SJ')", Integer.MaxValue)).Tables(0)
        Dim tbDetail As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, _
                           CommandType.Text, String.Format("SELECT ABILITY ,ItemDbName FROM Master..TalreliaDetail WHERE USERNAME = '{0}' and left(ItemDbName,2) in ('GS','SD','SJ')", SqlText(userName))).Tables(0)
        Dim tbItemName As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, _
                           CommandType.Text, "SELECT ITEMNAME,-1 as ITEMTYPE,RationSort,ItemDbName FROM Master..TalreliaMain where   left(ItemDbName,2)  in ('GS','SD','SJ') ").Tables(0)

        Dim i As Integer
        For i = 0 To dbNameList.Count - 1

            Try
                Dim rowsUserName As DataRow() = tbDetail.Select(String.Format("ItemDbName='{0}'", dbNameList(i)))
                Dim rowsMaster As DataRow() = tbMaster.Select(String.Format("ItemDbName='{0}'", dbNameList(i)))
                Dim rowItem As DataRow() = tbItemName.Select(String.Format("ItemDbName='{0}'", dbNameList(i)))


                Dim UserNameDB As Object

                UserNameDB = "admin"
                ' With no owner row the owner is admin; otherwise the UserName of the first owner
                ' row is used.
                If rowsMaster.Length <= 0 Then
                    UserNameDB = "admin"
                Else
                    UserNameDB = rowsMaster(0)(0)
                End If



                If isCompare Then

                    Dim Rationsort_ As Object
                    Rationsort_ = 0
                    ' A database with no TalreliaMain row counts as rating system 0, but has no
                    ' name and is not listed.
                    If rowItem.Length <= 0 Then
                        Rationsort_ = 0
                    Else
                        ' RationSort is column 2 of the TalreliaMain query, after ITEMNAME and the
                        ' constant ITEMTYPE.
                        Rationsort_ = rowItem(0)(2)
                    End If

                    ' Example: with Rationsort 2 and userName u1, a database whose row has
                    ' RationSort 2 and owner u1 is added, while one owned by admin or with
                    ' RationSort 1 is not.
                    If CInt(Rationsort_) = Rationsort AndAlso UserNameDB = userName AndAlso rowItem.Length > 0 Then
                        Dim iIndex As Integer
                        iIndex = m_dbNames.Add(dbNameList(i))
                        Me.m_FileNames.Add(m_FileNameList(i))
                        m_itemNames.Add(rowItem(0)(0))
                        m_SetupUserNames.Add(UserNameDB)
                    End If

                Else
                    If UserNameDB = userName AndAlso rowItem.Length > 0 Then
                        Dim index As Integer
                        index = m_dbNames.Add(dbNameList(i))
                        Me.m_FileNames.Add(m_FileNameList(i))
                        m_itemNames.Add(rowItem(0)(0))
                        m_SetupUserNames.Add(UserNameDB)
                    End If

                End If


            Catch ex As SqlClient.SqlException
                If ex.Errors(0).Number = 945 Then
                    Try
                        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, _
                                              CommandType.Text, String.Format("DROP DATABASE {0}", dbNameList(i)))
                    Catch ex2 As Exception

                    End Try
                End If

            End Try
        Next i


    End Sub

    ''' <summary>
    ''' Loads the databases the user may open by querying each database directly, and fills CanDo
    ''' from the user's ITEMUSER ABILITY and RationSort from ITEMSETUP.
    ''' </summary>
    Public Sub Open1(ByVal userName As String)

        DBUtility.TalreliaMasterDetailUpdateItemNameNull()
        Dim dbNameList As Collections.Specialized.StringCollection = New Collections.Specialized.StringCollection
        Dim m_FileNameList As Collections.Specialized.StringCollection = _
               New Collections.Specialized.StringCollection

        '查询MASTER数据库的全部账套
        Dim r As SqlClient.SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, _
                            CommandType.StoredProcedure, Resource.Items("PR_OPEN_ITEMS"))


        While r.Read()
            dbNameList.Add(r.GetString(0))
            m_FileNameList.Add(r.GetString(3))
        End While
        r.Close()

        Dim Count As Integer = dbNameList.Count
        If Count < 0 Then Exit Sub
        ' ReDim with Count gives indexes 0 to Count, one slot more than the number of
        ' PR_OPEN_ITEMS rows.
        ReDim m_RationSort(Count)
        ReDim m_CanDo(Count)
        Dim i As Integer
        For i = 0 To Count - 1

            Try
                '首先判断DBNAME是否存在用户表，如果不存在删除掉，既折扣过期或者项目过期
                Dim ExistCmd As String = String.Format("SELECT COUNT(*) FROM {0}..SYSOBJECTS WHERE XTYPE='U'", dbNameList(i))
                Dim ExistValue As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, ExistCmd)

                '若数据库中用户表大于同时满足
                If CInt(ExistValue) <= 1 Then
                    ' A failed drop is swallowed so the loop can continue with the next database.
                    Try
                        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, _
                                              CommandType.Text, String.Format("DROP DATABASE {0}", dbNameList(i)))
                    Catch ex As Exception

                    End Try

                Else

                    ' For admin, an ITEMUSER row with Ability 0 is inserted where none exists, so
                    ' the query below finds a row and admin always gets the database, with CanDo 0
                    ' unless the flag is set.
                    If userName.ToLower.Equals("admin") Then
                        'admin如果没有签到 自动设置超级管理员权限  20080714
                        Dim str As String = "if not exists (select * from {0}.dbo.ItemUser where username='admin') " + _
                            " begin insert into {0}.dbo.ItemUser (UserName, Ability)values('admin',0) end "
                        str = String.Format(str, dbNameList(i))
                        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, str)
                    End If
                    Dim obj As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
                            String.Format("SELECT ABILITY FROM {0}..ITEMUSER WHERE USERNAME = '{1}'", _
                                          dbNameList(i), SqlText(userName)))
                    ' Same precedence as in Manage1: any ABILITY row or the password-check flag is
                    ' enough; with the flag set and no row, obj is Nothing and CInt turns it into
                    ' 0.
                    If obj IsNot Nothing AndAlso obj IsNot DBNull.Value Or ((FoundationConnstr.UserAbility And TalreliaDetailAbility.CheckTalreliaPassWord) <> 0) Then
                        Dim tbSetup As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, _
                            CommandType.Text, String.Format("SELECT ITEMNAME,RATIONSORT FROM {0}..ITEMSETUP", _
                                                            dbNameList(i))).Tables(0)
                        ' Only the first ITEMSETUP row is read. A database whose ITEMSETUP is empty
                        ' has no name and is not listed.
                        If tbSetup.Rows.Count = 0 Then Continue For
                        Dim index As Integer
                        index = m_dbNames.Add(dbNameList(i))
                        ' The name and the rating system come from the same first row, and both
                        ' arrays are written at the index Add returned, so they line up with
                        ' m_dbNames.
                        Dim row As DataRow = tbSetup.Rows(0)
                        m_itemNames.Add(CStr(row("ITEMNAME")))
                        m_RationSort(index) = CInt(row("RATIONSORT"))
                        Me.m_FileNames.Add(m_FileNameList(i))
                        m_CanDo(index) = CInt(obj)

                    End If
                End If

            Catch ex As SqlClient.SqlException
                If ex.Errors(0).Number = 945 Then
                    Try
                        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, _
                                              CommandType.Text, String.Format("DROP DATABASE {0}", dbNameList(i)))
                    Catch ex2 As Exception

                    End Try
                End If

            End Try
        Next i


    End Sub
    ''' <summary>
    ''' Variant of Open1 that takes rights, names and rating systems from three Master tables read
    ''' once; no database is checked or dropped for its table count.
    ''' </summary>
    Public Sub Open(ByVal userName As String)
        DBUtility.TalreliaMasterDetailUpdateItemNameNull()
        Dim dbNameList As Collections.Specialized.StringCollection = New Collections.Specialized.StringCollection
        Dim m_FileNameList As Collections.Specialized.StringCollection = _
               New Collections.Specialized.StringCollection

        '查询MASTER数据库的全部账套
        Dim r As SqlClient.SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, _
                            CommandType.StoredProcedure, Resource.Items("PR_OPEN_ITEMS"))


        While r.Read()
            dbNameList.Add(r.GetString(0))
            m_FileNameList.Add(r.GetString(3))
        End While
        r.Close()

        ' The three tables are each read once before the loop, so no query is sent per database.
        ' Only names beginning GS, SD or SJ are loaded, so other databases find no rows here
        ' and are not listed.
        Dim tbMaster As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, _
                            CommandType.Text, String.Format("SELECT  UserName,ItemDbName FROM Master..TalreliaDetail WHERE ABILITY =  {0}  and left(ItemDbName,2) in ('GS','SD','SJ')", Integer.MaxValue)).Tables(0)
        Dim tbDetail As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, _
                           CommandType.Text, String.Format("SELECT ABILITY ,ItemDbName FROM Master..TalreliaDetail WHERE USERNAME = '{0}' and left(ItemDbName,2) in ('GS','SD','SJ')", SqlText(userName))).Tables(0)
        Dim tbJingjies As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, _
                           CommandType.Text, "SELECT ITEMNAME,-1 as ITEMTYPE,RationSort,ItemDbName FROM Master..TalreliaMain where   left(ItemDbName,2)  in ('GS','SD','SJ') ").Tables(0)

        ' Here Count is the last index, not the number of rows: 3 databases give Count 2, arrays
        ' of 3 slots and a loop over 0 to 2. An empty list gives -1, and the method returns before
        ' resizing, so CanDo and RationSort keep their old contents.
        Dim Count As Integer = dbNameList.Count - 1
        If Count < 0 Then Exit Sub
        ReDim m_RationSort(Count)
        ReDim m_CanDo(Count)
        Dim i As Integer
        For i = 0 To Count

            Try
                ' Only the first matching row of each Select is read below.
                Dim rowsUserName As DataRow() = tbDetail.Select(String.Format("ItemDbName='{0}'", dbNameList(i)))
                Dim rowsMaster As DataRow() = tbMaster.Select(String.Format("ItemDbName='{0}'", dbNameList(i)))
                Dim rowJingjie As DataRow() = tbJingjies.Select(String.Format("ItemDbName='{0}'", dbNameList(i)))
                ' The parentheses make this (user has a TalreliaDetail row Or flag set) AndAlso
                ' TalreliaMain names the database.
                If (rowsUserName.Length > 0 Or Me.IsCheck) AndAlso rowJingjie.Length > 0 Then
                    Dim index As Integer
                    index = m_dbNames.Add(dbNameList(i))
                    Me.m_FileNames.Add(m_FileNameList(i))
                    m_itemNames.Add(CStr(rowJingjie(0)(0)))
                    m_RationSort(index) = CInt(rowJingjie(0)(2))
                    ' Rights here come from Master..TalreliaDetail, not from the database's own
                    ' ITEMUSER table as in Open1.
                    ' With the flag set and no row the slot stays 0; CanDo never reads it then.
                    If rowsUserName.Length > 0 Then m_CanDo(index) = CInt(rowsUserName(0)(0))

                End If

            Catch ex As SqlClient.SqlException
                If ex.Errors(0).Number = 945 Then
                    Try
                        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, _
                                              CommandType.Text, String.Format("DROP DATABASE {0}", dbNameList(i)))
                    Catch ex2 As Exception

                    End Try
                End If

            End Try
        Next i


    End Sub
    ''' <summary>
    ''' Counts the rows PR_OPEN_ITEMS returns, without filtering by user, table count or prefix.
    ''' Column 3 is still read as a string for each row, so a null in column 0 or 3 makes GetString
    ''' throw.
    ''' </summary>
    Public Shared Function getItemCount() As Integer
        Dim dbNameList As Collections.Specialized.StringCollection = New Collections.Specialized.StringCollection
        Dim m_FileNameList As Collections.Specialized.StringCollection = _
               New Collections.Specialized.StringCollection
        Dim r As SqlClient.SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, _
                            CommandType.StoredProcedure, Resource.Items("PR_OPEN_ITEMS"))

        While r.Read()
            dbNameList.Add(r.GetString(0))
            m_FileNameList.Add(r.GetString(3))
        End While

        r.Close()

        Return dbNameList.Count
    End Function
    ''' <summary>
    ''' Reports whether the user has an ITEMUSER row in at least one database and stops at the first
    ''' hit. An empty database list gives False. Any exception, such as a query failing on one
    ''' database, also returns False rather than propagating.
    ''' </summary>
    Public Shared Function UserHaveItem(ByVal username As String) As Boolean

        Try
            Dim dbNameList As Collections.Specialized.StringCollection = New Collections.Specialized.StringCollection
            Dim r As SqlClient.SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, _
                                CommandType.StoredProcedure, Resource.Items("PR_OPEN_ITEMS"))

            While r.Read()
                dbNameList.Add(r.GetString(0))
            End While

            r.Close()
            ' retVal starts False, so if no database has a row the method returns False.
            Dim retVal As Boolean
            Dim i As Integer

            For i = 0 To dbNameList.Count - 1
                Dim res As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, _
                   String.Format("SELECT ABILITY FROM {0}..ITEMUSER WHERE USERNAME = '{1}'", _
                                dbNameList(i), SqlText(username)))
                ' Any ABILITY value counts, including 0; only a missing row or a NULL does not.
                If res IsNot Nothing AndAlso res IsNot DBNull.Value Then
                    retVal = True
                    Exit For
                End If
            Next

            Return retVal
        Catch ex As Exception
            Return False
        End Try

    End Function
End Class
End Namespace

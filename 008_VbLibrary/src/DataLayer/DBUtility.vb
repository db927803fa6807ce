Imports System.DateTime
Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports System.Data.SqlClient

Namespace DataLayer
    ''' <summary>
    ''' Shared helpers that run T-SQL through SqlHelper against FoundationConnstr.ConnStr, so every
    ''' member needs FoundationConnstr.Initial to have succeeded first. Project databases are the
    ''' ones listed by the PR_OPEN_ITEMS resource query, and their registry rows live in the master
    ''' tables TalreliaMain and TalreliaDetail.
    ''' </summary>
    Public Class DBUtility
#Region "处理SQLServer"
        ''' <summary>
        ''' 判断是否是SQL2008
        ''' </summary>
        Public Shared Function ReadRegIs2008() As Boolean
            Dim key As RegistryKey
            key = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server Native Client 10.0", False)
            If key Is Nothing Then
                Return False
            End If
            ' A value such as "10.0.1600.22" starts with "10" and yields True; any other major
            ' version yields False.
            Dim temp As String = key.GetValue("CurrentVersion").ToString
            If temp Is Nothing Then
                Return False
            End If
            If temp.Length <= 0 Then
                Return False
            End If
            If temp.StartsWith("10") Then
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' 工程配置的数据库是多数据库
        ''' </summary>
        Public Shared Function IsLocal() As Boolean
            Dim ff As Boolean
            ' A local server counts as local at once; otherwise each project database is checked
            ' in the loop below.
            If FoundationConnstr.IsLocal Then
                Return True
            Else
                ff = True
                ' With no project databases the loop never runs and the result stays True.
                Dim r As SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("PR_OPEN_ITEMS"))
                Try
                    '----跟踪前应大部分工程要打开的数据库,如果数据文件不存在,则配置为网络版
                    While r.Read
                        ' Reads the path of the database's primary .mdf from its own sysfiles.
                        ' File.Exists then tests that path on this machine's file system, so it
                        ' only succeeds when the server's data files are reachable from here under
                        ' the same path.
                        Dim d As String = Convert.ToString(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("select rtrim(filename) from {0}..sysfiles where right(rtrim(filename),4)='.mdf'", QuoteName(r.GetString(0)))))
                        If Not File.Exists(d) Then
                            ff = False
                            Exit While
                        End If
                    End While
                Catch

                    ' Any failure while reading or querying counts as not local.
                    ff = False
                Finally
                    r.Close()
                End Try
            End If
            Return ff
        End Function

        Public Shared Function BackupDataBase(ByVal dbName As String, ByVal fileName As String) As Boolean
            Try

                ' On any exception the catch falls through and the function returns the Boolean
                ' default, False.
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("BACKUP_DATABSE", dbName, fileName))
                Return True
            Catch ee As Exception

            End Try
        End Function
        Public Shared Function RestoreDataBase(ByRef dbName As String, ByVal fromFileName As String, ByVal toDir As String) As Boolean
            If dbName Is Nothing OrElse dbName.Length = 0 Then
                ' "SD" plus the 32 lowercase hex digits of a GUID gives a 34-character name, the
                ' length TalreliaMasterDetailInsertfromSysDatabase filters on. The hex digits
                ' never contain "SD", so the Replace calls below only touch the prefix.
                dbName = "SD" + Guid.NewGuid.ToString("N")
            End If
            Dim logic, phys As String
            Dim r As SqlDataReader = Nothing
            Try
                ' The first row's first column is taken as the logical name and the second row's
                ' as the physical name. If either row is missing, GetString throws and the
                ' exception reaches the caller.
                r = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("GET_LOGICALNAME", fromFileName))
                r.Read()
                logic = r.GetString(0)
                r.Read()
                phys = r.GetString(0)
            Finally
                If r IsNot Nothing Then
                    r.Close()
                End If
            End Try
            ' The prefix of the backup's logical name picks the name prefix. For example "GS..."
            ' turns "SD1a2b..." into "GS1a2b...", and because dbName is ByRef the caller sees the
            ' new name.
            If logic.StartsWith("GS") Then
                dbName = dbName.Replace("SD", "GS")

            End If
            If logic.StartsWith("SJ") Then
                dbName = dbName.Replace("SD", "SJ")
            End If
            Try

                ' A failed restore is swallowed and the function returns False.
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("RESTORE_DATABASE", dbName, fromFileName, toDir, Convert.ToInt32(Int32.MaxValue), FoundationConnstr.UserName, logic, phys))
                Return True
            Catch ee As Exception
            End Try
        End Function
        Public Shared Function GetFileSize() As Integer
            ' sysaltfiles sizes are in 8 KB pages, so *8/1024 gives whole megabytes across all
            ' databases; for example 1280 pages gives 10.
            Return Convert.ToInt32(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, "SELECT SUM(SIZE)*8/1024  FROM MASTER..SYSALTFILES"))
        End Function
        ''' <summary>
        ''' 在数据库服务器上执行系统命令
        ''' </summary>
        ''' <param name="fileName">系统命令</param>
        Public Shared Sub DeleteFile(ByVal fileName As String)
            ' The argument is run by xp_cmdshell as a command line on the server, with single
            ' quotes doubled so it fits the quoted literal.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, "exec master..xp_cmdshell '" + QuoteSql(fileName) + "'")
        End Sub

        Public Shared Function ExistsProjectName(ByVal itemName As String, ByVal dbName As String) As Boolean
            Dim dbs As New Collections.Specialized.StringCollection
            Dim r As SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("PR_OPEN_ITEMS"))
            While r.Read
                dbs.Add(r.GetString(0))
            End While
            r.Close()
            ' Column 0 is ITEMNAME, which the loop below compares by row index.
            Dim dTable As DataTable = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, "SELECT ITEMNAME,-1 as ITEMTYPE,RationSort,ItemDbName FROM Master..TalreliaMain where   left(ItemDbName,2)  in ('GS','SD','SJ') ").Tables(0)

            For i As Integer = 0 To dbs.Count - 1

                Try
                    ' A database with no TalreliaMain row leaves rows empty, so rows(0) throws and
                    ' the catch skips that database. A NULL ITEMNAME is skipped the same way.
                    Dim rows() As DataRow = dTable.Select(String.Format("ItemDbName='{0}'", dbs(i)))
                    If CStr(rows(0)(0)).Equals(itemName) Then
                        ' With no dbName, any match counts. With a dbName, a match in that same
                        ' database is ignored, so a project is not reported as clashing with
                        ' itself.
                        If dbName Is Nothing Then
                            Return True
                        End If
                        If Not dbs(i).Equals(dbName) Then
                            Return True
                        End If
                    End If
                Catch ee As Exception

                End Try
            Next
            Return False
        End Function

        Public Shared Function ExistsDbName(ByVal dbName As String) As Boolean
            ' COUNT(*) comes back as a boxed Integer, so Equals(1) is True only for exactly one
            ' matching database.
            If SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("SELECT COUNT(*) FROM MASTER..sysdatabases WHERE NAME='{0}'", QuoteSql(dbName))).Equals(1) Then
                Return True
            End If
            Return False
        End Function

        Public Shared Sub RestoreOneDb(ByVal dbName As String, ByVal fileName As String)
            ' sp_attach_single_file_db attaches the database from its data file alone, and SQL
            ' Server builds a new log file.
            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format("EXEC sp_attach_single_file_db @dbname = '{0}', @physname = '{1}'", QuoteSql(dbName), QuoteSql(fileName)))
        End Sub
        ''' <summary>
        ''' 去掉登录到数据库的所有用户
        ''' </summary>
        ''' <param name="dbName">数据库名称</param>
        Public Shared Sub ClearUsers(ByVal dbName As String)
            Try
                ' Errors are ignored, so callers get no sign that the sessions were not cleared.
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("CLEAR_USERS", dbName, FoundationConnstr.UserName, Convert.ToInt32(Int32.MaxValue)))
            Catch ee As Exception
                Return
            End Try
        End Sub
        Public Shared Function ExistsItemName(ByVal itemName As String, ByVal dbName As String) As Boolean

            Dim dbs As New Collections.Specialized.StringCollection
            Dim r As SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("PR_OPEN_ITEMS"))
            While r.Read
                dbs.Add(r.GetString(0))
            End While
            r.Close()
            For i As Integer = 0 To dbs.Count - 1
                Try
                    ' ExecuteScalar returns the first row's ITEMNAME. A database without
                    ' ITEMSETUP, or with no row, throws here and is skipped by the empty catch, so
                    ' only readable databases can report a clash. The same-database exclusion as
                    ' ExistsProjectName applies below.
                    If SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("SELECT ITEMNAME FROM {0}..ITEMSETUP", QuoteName(dbs(i)))).Equals(itemName) Then
                        If dbName Is Nothing Then
                            Return True
                        End If
                        If Not dbs(i).Equals(dbName) Then
                            Return True
                        End If
                    End If
                Catch ee As Exception
                End Try
            Next
            Return False
        End Function
        Public Shared Function ReadReg(ByVal subDir As String, ByVal key As String, ByRef value As String) As Boolean
            ' value is cleared first, so on every False path the caller gets an empty string.
            value = ""
            Dim k As RegistryKey
            k = Registry.LocalMachine.OpenSubKey(subDir, False)
            If k Is Nothing Then
                Return False
            End If
            ' A missing value comes back as Nothing and Convert.ToString turns it into "", so the
            ' check below returns False.
            value = Convert.ToString(k.GetValue(key))
            Return (value IsNot Nothing AndAlso value.Length > 0)

        End Function
        Public Shared Function GetDataDir() As String
            Dim s As String = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, "select filename from master..sysdatabases where name='master'").ToString
            ' Drops the last 11 characters of master's file path, which is the length of
            ' "\master.mdf". For example "C:\SQL\Data\master.mdf" gives "C:\SQL\Data". A shorter
            ' path makes Substring throw.
            Return s.Substring(0, s.Length - 11)
        End Function
        Public Shared Sub DeleteFileDisk(ByVal fileName As String)
            Try
                ' Deletes on the client's disk, not the server's. Any error, including a missing
                ' file, is ignored.
                System.IO.File.Delete(fileName)
            Catch ee As Exception
            End Try
            Return
        End Sub
#End Region

        Public Shared Function GetAllItemComp() As String
            Dim val As String = ""
            '----从数据库中读编制单位
            Dim dbs As New Collections.Specialized.StringCollection
            ' All names are read before the reader is closed, because only the first is used and
            ' the reader must be released either way.
            Dim r As SqlDataReader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("PR_OPEN_ITEMS"))
            While r.Read
                dbs.Add(r.GetString(0))
            End While
            r.Close()
            If dbs.Count <= 0 Then
                Return ""
            End If
            '----从第一个数据库中的ItemSetup找
            Try
                Dim s As String = ""
                ' A NULL EditUnit makes CStr throw, so the catch returns "". An empty result set
                ' gives Nothing, which + "" turns into "".
                s = CStr(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, String.Format("SELECT EditUnit FROM {0}..ITEMSETUP", QuoteName(dbs(0))))) + ""
                Return s
            Catch ee As Exception
                Return val
            End Try
        End Function
        Public Shared Function GetOption(ByVal key As String) As String
            ' object_id returns NULL when no Options table exists in the connection's default
            ' database. That database is the one named in ConnStr.
            Dim d As Object = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, "select object_id('Options')")
            If d Is Nothing OrElse d Is Convert.DBNull Then
                ' The first read on a fresh database creates the table and reports the option as
                ' unset.
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("CREATE_OPTIONS"))
                Return ""
            Else
                d = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, "SELECT OptionValue FROM DBO.Options WHERE OptionKey='" + QuoteSql(key) + "'")
                If d Is Nothing OrElse d Is Convert.DBNull Then
                    Return ""
                End If
                Return d.ToString
            End If

        End Function
        Public Shared Sub SetOption(ByVal key As String, ByVal value As String)
            ' Works as an upsert: the UPDATE runs first and the INSERT only when no row was
            ' affected, so a key keeps a single row as long as only this method writes it.
            Dim n = SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format("UPDATE dbo.Options SET OptionValue='{0}' WHERE OptionKey='{1}'", QuoteSql(value), QuoteSql(key)))
            If n <= 0 Then
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format("INSERT dbo.Options (OptionKey, OptionValue) VALUES ('{0}','{1}')", QuoteSql(key), QuoteSql(value)))
            End If
        End Sub
        ''' <summary>
        ''' ItemDir：工程数据所在的目录
        ''' 5.20之后由于打开工程目录有模式选择,所以本地不能一律以为是 AppPath + "\data",要由用户选择。
        ''' </summary>
        Public Shared Function GetItemDir() As String
            Dim Dir As String = ""
            Dim key As String = "itemDir"
            ' An empty result, whether the table is new or the key is unset, starts the selection
            ' below.
            Dir = GetOption(key)
            If Dir.Length = 0 Then
                If IsLocal() Then
                    ' A local server defaults to the Data folder beside the executable and stores
                    ' that choice.
                    Dir = Application.StartupPath + "\Data"
                    SetOption("ItemDir", Dir)
                Else
                    ' A remote server needs the user to pick a folder. If the user cancels, Dir
                    ' stays empty and nothing is stored.
                    Dim od As New OpenSqlDirDialog
                    If od.ShowDialog = DialogResult.OK Then
                        Dir = od.DirName
                        If Dir.Length > 0 Then
                            SetOption("ItemDir", Dir)
                        End If
                    End If
                    od.Dispose()
                End If
            End If
            ' IsLocal is evaluated again here, which may repeat its per-database file checks
            ' against the server.
            If IsLocal() Then
                If Not IO.Directory.Exists(Dir) Then
                    ' Only on a local server is a stored folder that no longer exists replaced by
                    ' the user's new choice.
                    MessageBox.Show("目录不存在!")
                    Dim od As New OpenSqlDirDialog
                    If od.ShowDialog = DialogResult.OK Then
                        Dir = od.DirName
                        If Dir.Length > 0 Then
                            SetOption("ItemDir", Dir)
                        End If
                    End If
                    od.Dispose()
                End If
            End If
            If Dir.Length = 0 Then
                ' Last fallback is the folder holding master's data file, taken from
                ' DBUtility.GetDataDir.
                Dir = DBUtility.GetDataDir
            End If
            Return Dir
        End Function
        ''' <summary>
        ''' 历史原因，软件第一次保存版本，前两个数据库的第一个的ItemName字段为Null，这里第一次保存时更新过来
        ''' </summary>
        Public Shared Sub TalreliaMasterDetailUpdateItemNameNull()
            Try
                ' Errors are swallowed, so running this again when there is nothing to update is
                ' harmless to the caller.
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("20160123_TalreliaMaster"))
            Catch ee As Exception
                Return
            End Try
        End Sub
        ''' <summary>
        ''' 首次从Master.dbo.TalreliaMain, MASTER.dbo.TalreliaDetail表中获取两个库的记录，判断SysDatabase，是不是正好跟系统一致
        ''' 20160123 + 不同用户名，在不同机子上打开，MASTER.dbo.TalreliaDetail表的数据不一样
        ''' </summary>
        Public Shared Sub TalreliaMasterDetailInsertfromSysDatabase()
            Try
                ' Both create scripts run before the sync statements. Every statement shares one
                ' Try, so the first failure skips all the steps after it.
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("20160123_CreateTalreliaDetail"))
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, Resource.Items("20160123_CreateTalreliaMain"))

                ' The LEN 34 and GS/SJ/SD filters match the names RestoreDataBase generates. Only
                ' databases not already tracked are added, so repeated runs add no duplicates.
                Dim S0 As String = "INSERT INTO MASTER.dbo.TalreliaMain(ItemDBName, ItemDir) select  NAME, FILENAME FROM MASTER..SYSDATABASES WHERE LEN(NAME)=34 AND LEFT(NAME, 2) in('GS','SJ','SD') AND NAME not in (select ItemDBName from MASTER.dbo.TalreliaMain where  LEFT(ItemDBName, 2)in('SJ','GS','SD' ))"
                '  继续添加没有跟踪的库进去。
                Dim S1 As String = "DELETE FROM MASTER..TalreliaMain where ItemDBName not in (select  NAME FROM MASTER..SYSDATABASES WHERE LEN(NAME)=34 AND LEFT(NAME, 2) in ('GS','SD','SJ') ) and  LEFT(ItemDBName, 2) in ('GS','SD','SJ')"
                ' 删除 已经删除的库
                Dim S2 As String = "UPDATE A SET A.ItemDir=B.FILENAME FROM  MASTER.dbo.TalreliaMain A , MASTER..SYSDATABASES B WHERE A.ItemDBName=B.NAME"
                '  更新ItemDir字段
                Dim S3 As String = "DELETE FROM MASTER..TalreliaDetail where ItemDBName not in (select  NAME FROM MASTER..SYSDATABASES WHERE LEN(NAME)=34 AND LEFT(NAME, 2) in ('GS','SD','SJ') ) and  LEFT(ItemDBName, 2) in ('GS','SD','SJ')"
                '  删除Kiyundetail中，已经删除的库


                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, S0)
                ' Runs after the insert, so rows for databases that no longer exist are removed
                ' while the new ones stay.
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, S1)
                ' Refreshes ItemDir with each tracked database's current primary file path from
                ' sysdatabases.
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, S2)
                ' Detail rows are cleaned with the same rule as the main rows so that the two
                ' tables agree.
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, S3)

            Catch ee As Exception
                Return
            End Try
        End Sub
        Public Shared Sub TalreliaMasterDetailDEletefromSysDatabase(ByVal dbName As String)
            Try
                Dim S21, S22 As String
                S21 = "DELETE FROM MASTER..TalreliaMain where ItemDBName='{0}'"

                S22 = "DELETE FROM MASTER..TalreliaDetail where ItemDBName='{0}'"
                ' The main row is removed first. If that fails, the shared catch also skips the
                ' detail delete.
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format(S21, QuoteSql(dbName)))
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format(S22, QuoteSql(dbName)))

            Catch ee As Exception
                Return
            End Try
        End Sub
        ''' <summary>
        ''' 将工程的配置信息写入MASTER库中的两个表
        ''' </summary>
        ''' <param name="dbName">工程数据库名称</param>
        ''' <param name="itemDir">数据库所在文件目录</param>
        ''' <param name="ItemName">工程名称</param>
        ''' <param name="ItemTypeId">工程类型</param>
        ''' <param name="UserName">用户名</param>
        ''' <param name="ability">用户权限</param>
        Public Shared Sub TalreliaMasterDetailNew(ByVal dbName As String, ByVal itemDir As String, ByVal ItemName As String, ByVal ItemTypeId As Integer, ByVal UserName As String, ByVal ability As Integer, ByVal Rationsort As Integer)
            Try
                Dim S11, S12 As String
                S11 = "Insert into  Master..TalreliaMain( ItemDBName, ItemDir, ItemName, ItemType,Rationsort) values('{0}', '{1}','{2}', {3},{4} )"

                S12 = "Insert into  Master..TalreliaDetail( ItemDbName, UserName, ability) values('{0}', '{1}',  {2} )"
                ' ItemTypeId and Rationsort are formatted as bare numbers; only the string values
                ' are quoted and escaped.
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format(S11, QuoteSql(dbName), QuoteSql(itemDir), QuoteSql(ItemName), ItemTypeId, Rationsort))
                ' Adds the creating user's single access row with the given ability.
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format(S12, QuoteSql(dbName), QuoteSql(UserName), ability))

            Catch ee As Exception
                Return
            End Try
        End Sub
        Public Shared Sub TalreliaMasterDetailImportSaveAs(ByVal dbName As String, ByVal itemDir As String, ByVal ItemName As String, ByVal ItemTypeId As Integer, ByVal Rationsort As Integer)
            Try
                Dim S11, S12 As String

                S11 = "Insert into  Master..TalreliaMain( ItemDBName, ItemDir, ItemName, ItemType,Rationsort) values('{0}', '{1}','{2}', {3},{4} )"
                S12 = "Insert into  Master..TalreliaDetail( ItemDbName, UserName, ability) select   '{0}',UserName ,ability from  {1}..itemUser "
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format(S11, QuoteSql(dbName), QuoteSql(itemDir), QuoteSql(ItemName), ItemTypeId, Rationsort))
                ' Copies every user and ability row from the project's own itemUser table, so the
                ' imported project keeps its access list. The database name is a bracketed
                ' identifier here, not a quoted literal.
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, String.Format(S12, QuoteSql(dbName), QuoteName(dbName)))

            Catch ee As Exception
                Return
            End Try
        End Sub

        ''' <summary>
        ''' Doubles single quotes so the value can sit inside '...', for example O'Neil becomes
        ''' O''Neil. Nothing passes through, and String.Format renders it as empty.
        ''' </summary>
        Private Shared Function QuoteSql(ByVal s As String) As String
            If s Is Nothing Then
                Return s
            End If
            Return s.Replace("'", "''")
        End Function

        Private Shared Function QuoteName(ByVal s As String) As String
            ' Brackets an identifier and doubles any closing bracket, for example a]b becomes
            ' [a]]b]. Nothing makes this throw.
            Return "[" + s.Replace("]", "]]") + "]"
        End Function
    End Class


End Namespace

Imports System.Data.SqlClient
Imports System.ServiceProcess

Namespace DataLayer
''' <summary>
''' 基本数据库连接串,登录名
''' </summary>
Public NotInheritable Class FoundationConnstr

    ''' <summary>
    ''' Result of Initial. The last three members are aliases sharing the values of Ok, LoginError
    ''' and OtherError, so comparisons and ToString cannot tell an alias from its original.
    ''' </summary>
    Enum DbConnetError
        Ok '成功
        NoFoundation '数据库无软件基本库
        LoginError '登录账号权限错
        OtherError '其他错误
        None = Ok 'DlgLogin's names for the same results
        [Error] = LoginError
        ErrorPlat = OtherError
    End Enum
    ''' <summary>
    ''' Everything is Shared, so there is one connection state per process.
    ''' </summary>
    Private Sub New()
    End Sub
    Private Shared m_SqlSerName As String
    Private Shared m_SqlUserName As String = ""
    Private Shared m_SqlPassWord As String
    Private Shared m_BaseName, m_BasicConnstr As String
    ''' <summary>
    ''' Set only by a successful Initial; False until then.
    ''' </summary>
    Public Shared ReadOnly Property IsLocal() As Boolean
        Get
            Return m_IsLocal
        End Get
    End Property
    Private Shared m_UserName, m_UserPassWord As String
    Public Shared Property UserPassWord() As String
        Get
            Return m_UserPassWord
        End Get
        Set(ByVal Value As String)
            m_UserPassWord = Value
        End Set
    End Property
    Public Shared ReadOnly Property SqlUserName() As String
        Get
            Return m_SqlUserName
        End Get
    End Property
    Public Shared ReadOnly Property SqlPassWord() As String
        Get
            Return m_SqlPassWord
        End Get
    End Property
    Public Shared ReadOnly Property SqlServName() As String
        Get
            If m_SqlSerName = "." Then
                Return "(local)"
            Else
                Return m_SqlSerName
            End If
        End Get
    End Property
    ''' <summary>
    ''' Nothing until Initial has opened a test connection successfully; LoginSql returns False
    ''' while it is empty.
    ''' </summary>
    Public Shared ReadOnly Property ConnStr() As String
        Get
            Return m_BasicConnstr
        End Get
    End Property
    Private Shared m_UserAbility As Integer
    Public Shared ReadOnly Property UserAbility() As Integer
        Get
            Return m_UserAbility
        End Get
    End Property

    Public Shared ReadOnly Property UserName() As String
        Get
            Return m_UserName
        End Get
    End Property
    Private Shared m_DataDir As String
    ''' <summary>
    ''' 取数据目录
    ''' </summary>
    Public Shared Function GetDataDir() As String
        If m_DataDir Is Nothing Then
            ' The path of the SDFoundation data file is cut at its last backslash, for example
            ' "D:\Db\SDFoundation.mdf" gives "D:\Db". A path without a backslash is kept whole.
            m_DataDir = SqlHelper.ExecuteScalar(m_BasicConnstr, CommandType.Text, "SELECT FILENAME FROM master..sysdatabases WHERE NAME='SDFoundation'").ToString
            For i As Integer = m_DataDir.Length - 1 To 0 Step -1
                If m_DataDir.Chars(i) = "\" Then
                    m_DataDir = m_DataDir.Substring(0, i)
                    Exit For
                End If
            Next

        End If
        ' The result is cached for the life of the process, and a later Initial does not reset it.
        Return m_DataDir
    End Function
    Private Shared m_IsLocal As Boolean
    Public Shared Function EncyptString(ByVal s As String) As String
        Dim ee As New XCrypt.XCryptEngine
        ' Uses the same algorithm as LoginSql, whose comparison only works if this produces the
        ' same text each time for a given input.
        ee.InitializeEngine(XCrypt.XCryptEngine.AlgorithmType.AES_256_RFC2898)
        Dim str As String = ee.Encrypt(s)
        Return str
    End Function
    Public Shared Function GetEncyptString() As String
        Dim ee As New XCrypt.XCryptEngine()
        ee.InitializeEngine(XCrypt.XCryptEngine.AlgorithmType.Descrypt)
        Dim str As String = ee.Encrypt("<secret>")
        Return str
    End Function
    Public Shared Function LoginSql(ByVal userName As String, ByVal passWord As String) As Boolean
        ' Both a user name and an established base connection are required before querying.
        If userName Is Nothing OrElse userName.Length = 0 OrElse m_BasicConnstr Is Nothing OrElse m_BasicConnstr.Length = 0 Then
            Return False
        End If
        Dim ok As Boolean = False
        Dim nnn As Integer
        Dim ee As XCrypt.XCryptEngine
        ee = New XCrypt.XCryptEngine()
        ee.InitializeEngine(XCrypt.XCryptEngine.AlgorithmType.AES_256_RFC2898)

        ' The stored PassW is compared against the encrypted input, never against plain text.
        passWord = ee.Encrypt(passWord)
        Dim con As SqlConnection = New SqlConnection(m_BasicConnstr)
        Dim cmd As SqlCommand = New SqlCommand()
        cmd.CommandText = "SELECT @PASSWORD=PassW, @ABILITY=ABILITY FROM DBO.SOFTUSER WHERE USERNAME=@USERNAME"
        cmd.Connection = con
        Try
            cmd.Parameters.Add("@USERNAME", userName)
            Dim p As SqlParameter
            p = cmd.Parameters.Add("@PASSWORD", SqlDbType.VarChar, 50)
            p.Direction = ParameterDirection.Output
            p = cmd.Parameters.Add("@ABILITY", SqlDbType.Int)
            p.Direction = ParameterDirection.Output
            con.Open()
            cmd.ExecuteNonQuery()
            ' An unknown user leaves both output parameters as DBNull, so login fails without an
            ' error.
            If cmd.Parameters("@ABILITY").Value IsNot DBNull.Value AndAlso cmd.Parameters("@PASSWORD").Value IsNot DBNull.Value Then
                nnn = CInt(cmd.Parameters("@ABILITY").Value)
                If String.CompareOrdinal(passWord, cmd.Parameters("@PASSWORD").Value.ToString) = 0 Then
                    ok = True
                End If
            End If
        Catch ex As Exception
            ' Any database error is shown to the user and the login returns False.
            MessageBox.Show(ex.Message)
        Finally
            con.Close()
        End Try
        If ok Then
            m_UserName = userName
            ' The stored user password is the encrypted form, not what the user typed.
            m_UserPassWord = passWord
            m_UserAbility = nnn

            ' Runs only after a successful login, using the established connection string.
            VersionControl.Version.VerInfoSL.UpdateFoundation(ConnStr)
        End If
        Return ok
    End Function
    ''' <summary>
    ''' 初始化数据库以上登录工具
    ''' </summary>
    ''' <param name="sqlServerName">数据库服务器</param>
    ''' <param name="sqlUser">数据库登录用户</param>
    ''' <param name="sqlPW">数据库用户密码</param>
    Public Shared Sub InitialDbInfo(ByVal sqlServerName As String, ByVal sqlUser As String, ByVal sqlPW As String)
        ' Stores only the three SQL fields. It neither builds ConnStr nor tests a connection.
        m_SqlSerName = sqlServerName
        m_SqlUserName = sqlUser
        m_SqlPassWord = sqlPW
    End Sub
    Public Shared Function Initial(ByVal sqlServerName As String, ByVal sqlUser As String, ByVal sqlPW As String, ByVal dbBaseName As String) As DbConnetError
        '----初始化数据库,返回错误
        Dim r As DbConnetError = DbConnetError.Ok
        Dim ok As Boolean = True
        Dim isLocalServer As Boolean = False
        ' Every spelling of the local default instance, including an empty name or Nothing,
        ' becomes ".". That also ensures the ToUpper calls below never see Nothing.
        If sqlServerName Is Nothing OrElse sqlServerName.Length = 0 OrElse sqlServerName.Equals("本机") OrElse sqlServerName.ToUpper = "(LOCAL)" OrElse sqlServerName.ToUpper = "LOCALHOST" OrElse sqlServerName = "." Then
            sqlServerName = "."
            isLocalServer = True
        End If
        If sqlServerName.ToUpper.Equals("本机\SQLKIYUN") OrElse sqlServerName.ToUpper = "(LOCAL)\SQLKIYUN" OrElse sqlServerName.ToUpper = "LOCALHOST\SQLKIYUN" OrElse sqlServerName.ToUpper = ".\SQLKIYUN" Then

            sqlServerName = ".\SQLKIYUN"
            isLocalServer = True
        End If

        '如果sqlserver服务没有启动,将其启动
        Try
            Dim svcMachine As String = sqlServerName
            Dim svcName As String = "MSSQLSERVER"
            ' A default instance maps to service MSSQLSERVER on the named machine.
            ' "machine\instance" maps to service "MSSQL$instance" on the machine, for example
            ' ".\SQLKIYUN" gives MSSQL$SQLKIYUN on ".".
            Dim slash As Integer = sqlServerName.IndexOf("\"c)
            If slash >= 0 Then
                svcMachine = sqlServerName.Substring(0, slash)
                svcName = "MSSQL$" & sqlServerName.Substring(slash + 1)
            End If
            Dim sc As New ServiceController(svcName, svcMachine)
            If sc.Status <> ServiceControllerStatus.Running Then
                sc.Start()
                ' Gives the started service three seconds before the connection attempt. Any
                ' failure to query or start the service is ignored and the connection test
                ' decides.
                System.Threading.Thread.Sleep(3000)
            End If
        Catch
        End Try
        Dim strCon As String
        ' With no SQL user, Windows authentication is used. Pooling is off and the connect timeout
        ' is 100 seconds.
        If sqlUser Is Nothing OrElse sqlUser.Length = 0 Then
            strCon = String.Format("Server={0}; Database={1}; Integrated Security=SSPI; Pooling=false  ;Connect Timeout=100 ", sqlServerName, dbBaseName)
        Else
            strCon = String.Format("Server={0}; Database={1}; User Id={2}; Password={3}; Pooling=false  ;Connect Timeout=100 ", sqlServerName, dbBaseName, QuoteConnValue(sqlUser), QuoteConnValue(sqlPW))
        End If

        Dim cc As SqlConnection = New SqlConnection(strCon)
        Try
            cc.Open()
        Catch ee As SqlException
            ok = False
            ' 18456 is SQL Server's login-failed error and 4060 means the requested database
            ' cannot be opened.
            Select Case ee.Errors(0).Number
                Case 18456  '登录错(无权限)
                    r = DbConnetError.LoginError
                Case 4060  ' 无软件基本库
                    r = DbConnetError.NoFoundation
                Case Else
                    r = DbConnetError.OtherError
            End Select
            MessageBox.Show(ee.Message)
        Catch ee As Exception
            ok = False
            r = DbConnetError.OtherError
        Finally
            cc.Close()
        End Try
        ' Shared state changes only after a successful open, so a failed call leaves the previous
        ' connection settings intact.
        If ok Then
            m_SqlSerName = sqlServerName
            m_SqlUserName = sqlUser
            m_SqlPassWord = sqlPW
            m_BaseName = sqlServerName
            m_BasicConnstr = strCon
            m_IsLocal = isLocalServer
        End If
        Return r
    End Function
    Public Shared Function QuoteConnValue(ByVal s As String) As String
        If s Is Nothing Then s = ""
        ' Trims the value, doubles single quotes and wraps it in single quotes. For example " ab'c
        ' " becomes 'ab''c' and Nothing becomes ''.
        Return "'" & s.Trim().Replace("'", "''") & "'"
    End Function
    Public Shared Property IsS As Boolean

End Class



End Namespace

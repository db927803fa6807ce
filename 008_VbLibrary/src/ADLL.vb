' Wraps a set of native entry points behind static methods that pick one of two backends, and
' builds a packed value from database rows that it then writes through one of those methods. ADLLN
' declares the exports of the native library A1. ADLL exposes the same names and, on each call,
' routes to ADLLS when DataLayer.FoundationConnstr.IsS is true and to ADLLN otherwise, returning
' the result unchanged. WriteRockey reads up to six codes from FOUNDATIONRATIONSORT, ORs together
' the bit that GetHSRationsort assigns to each code, and passes the total to WDE as eight
' two-digit decimal numbers. ADLLType sorts the integer from ADLL.U into type constants.
Imports System.Runtime.InteropServices
Imports VbLibrary.DataLayer
Imports System.Data.SqlClient
 
''' <summary>
''' Direct P/Invoke declarations into the native driver "A1", bound by exact export name. Strings
''' are passed by value as ANSI buffers (Mono has no VBByRefStr marshalling; the driver only reads them). With SetLastError set,
''' Marshal.GetLastWin32Error is valid straight after a call.
''' </summary>
Public Class ADLLN
    '/ 寻找锁的个数
    '/ @return 找到锁的个数
    <DllImport("A1", EntryPoint:="I", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function I(ByVal ServName As String, ByVal UserName As String, ByVal PassWord As String) As Integer
    End Function

    '/ 新产品增加如下
    <DllImport("A1", EntryPoint:="A", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function A(ByVal iMasterBility As Integer, ByVal strLoginName As String, ByVal strItemName As String, ByVal strDbName As String, ByVal strDir As String, ByVal iRationSort As Integer, ByVal pFun As StepInFuc) As Integer
    End Function

    ''' <summary>
    ''' ExactSpelling with an Ansi CharSet makes the runtime look up an export named exactly G, with
    ''' no A-suffixed fallback, so each EntryPoint string in this class must match the native export
    ''' verbatim.
    ''' </summary>
    <DllImport("A1", EntryPoint:="G", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function G(ByVal dbName As String) As Integer
    End Function

    ''' <summary>
    ''' dbName crosses as a NUL-terminated ANSI copy of the managed string, so characters outside
    ''' the current ANSI code page may not survive the conversion.
    ''' </summary>
    <DllImport("A1", EntryPoint:="M", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function M(ByVal dbName As String) As Integer
    End Function

    ' write salect count
    <DllImport("A1", EntryPoint:="WriteCount", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function WriteCount(ByVal i As Integer) As Integer
    End Function

    ''' <summary>
    ''' The native result is read as an unsigned 32-bit value, so a result with the top bit set
    ''' arrives above Int32.MaxValue instead of as a negative number; converting it to Integer with
    ''' CInt would then throw OverflowException.
    ''' </summary>
    <DllImport("A1", EntryPoint:="H", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function H() As UInt32
    End Function

    ' 注册信息
    <DllImport("A1", EntryPoint:="R", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function R() As Integer
    End Function

    ' write version 写软件版本
    <DllImport("A1", EntryPoint:="W", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function W(ByVal Version As String) As Boolean
    End Function

    ' write UserID 写用户id
    <DllImport("A1", EntryPoint:="WU", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function WU(ByVal UserID As Integer) As Boolean
    End Function

    '/ 新增加实时看数据
    '/ <param name="strFormula">传入一个公式，由°和操作数组成</param>
    '/ 如：°121+°123+°124
    '/ <returns>由公式计算的结果数据作为返回值</returns>
    <DllImport("A1", EntryPoint:="C", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function C(ByVal strFormula As String) As Double
    End Function

    '/ 注册
    <DllImport("A1", EntryPoint:="T", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function T(ByVal dbName As String) As Integer
    End Function

    '/ 试验次数
    <DllImport("A1", EntryPoint:="U", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function U() As Integer
    End Function

    '/ RDE = Read Def Extend
    '/ 读取扩展信息
    <DllImport("A1", EntryPoint:="RDE", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function RDE() As String
    End Function

    '/ WDE = Write Def Extend
    '/ 写定额扩展信息
    <DllImport("A1", EntryPoint:="WDE", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function WDE(ByVal i1 As Integer, ByVal i2 As Integer, ByVal i3 As Integer, ByVal i4 As Integer, ByVal i5 As Integer, ByVal i6 As Integer, ByVal i7 As Integer, ByVal i8 As Integer) As Integer
    End Function

    '/ 删除所有注册信息的前两位
    <DllImport("A1", EntryPoint:="CL", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Sub CL()
    End Sub

    '/ set version，设置版本号
    <DllImport("A1", EntryPoint:="SetVersion", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Sub SetVersion(ByVal ver As Integer)
    End Sub
End Class


'ADLL的定义
Public Class ADLL
    '/ 定义了四种状态常量
    Public Const RUN_OK As Integer = 0
    ''' <summary>
    ''' Success is zero and each failure code is negative, so a caller can test for any failure with
    ''' a less-than-zero check as well as compare against a specific code.
    ''' </summary>
    Public Const RUM_ERROR As Integer = -1
    Public Const NO_RUCKEY As Integer = -2
    Public Const TIME_OUNT As Integer = -3

    '/ 新产品增加如下
    Public Shared Function A(ByVal iMasterBility As Integer, ByVal strLoginName As String, ByVal strItemName As String, ByVal strDbName As String, ByVal strDir As String, ByVal iRationSort As Integer, ByVal pFun As StepInFuc) As Integer
        ' IsS is read on every call and not cached here, so changing it at run time sends the next
        ' call to the other backend; both branches get the same arguments, including the same pFun
        ' delegate instance.
        If DataLayer.FoundationConnstr.IsS = True Then
            Return ADLLS.A(iMasterBility, strLoginName, strItemName, strDbName, strDir, iRationSort, pFun)
        Else
            Return ADLLN.A(iMasterBility, strLoginName, strItemName, strDbName, strDir, iRationSort, pFun)
        End If
    End Function

    '/ 寻找锁的个数
    '/ <param name="ServName">数据库服务器名字符串</param>
    '/ <param name="UserName">用户名</param>
    '/ <param name="PassWord">密码</param>
    Public Shared Function I(ByVal ServName As String, ByVal UserName As String, ByVal PassWord As String) As Integer
        ' Same routing as A; the server name, user name and password go to the selected backend
        ' untouched.
        If DataLayer.FoundationConnstr.IsS = True Then
            Return ADLLS.I(ServName, UserName, PassWord)
        Else
            Return ADLLN.I(ServName, UserName, PassWord)
        End If
    End Function

    Public Shared Function G(ByVal dbName As String) As Integer
        ' As with every wrapper in this class, the integer returned is whatever the selected
        ' backend produced; nothing here maps it onto RUN_OK or the negative status constants.
        If DataLayer.FoundationConnstr.IsS = True Then
            Return ADLLS.G(dbName)
        Else
            Return ADLLN.G(dbName)
        End If
    End Function

    Public Shared Function M(ByVal dbName As String) As Integer
        If DataLayer.FoundationConnstr.IsS = True Then
            Return ADLLS.M(dbName)
        Else
            Return ADLLN.M(dbName)
        End If
    End Function

    '/ write salect count
    Public Shared Function WriteCount(ByVal i As Integer) As Integer
        If DataLayer.FoundationConnstr.IsS = True Then
            Return ADLLS.WriteCount(i)
        Else
            Return ADLLN.WriteCount(i)
        End If
    End Function

    ''' <summary>
    ''' Declaring the wrapper as UInt32 lets the ADLLN result pass through with no sign conversion.
    ''' </summary>
    Public Shared Function H() As UInt32
        If DataLayer.FoundationConnstr.IsS = True Then
            Return ADLLS.H()
        Else
            Return ADLLN.H()
        End If
    End Function

    '/ 注册信息
    Public Shared Function R() As Integer
        If DataLayer.FoundationConnstr.IsS = True Then
            Return ADLLS.R()
        Else
            Return ADLLN.R()
        End If
    End Function

    '/ 写软件版本 
    '/ write version
    Public Shared Function W(ByVal Version As String) As Boolean
        ' For ADLLN the Boolean comes from default Win32 BOOL marshalling, so any nonzero native
        ' value arrives as True.
        If DataLayer.FoundationConnstr.IsS = True Then
            Return ADLLS.W(Version)
        Else
            Return ADLLN.W(Version)
        End If
    End Function

    '/ 写用户id 
    '/ write UserID
    Public Shared Function WU(ByVal UserID As Integer) As Boolean
        If DataLayer.FoundationConnstr.IsS = True Then
            Return ADLLS.WU(UserID)
        Else
            Return ADLLN.WU(UserID)
        End If
    End Function

    '/ 新增加实时看数据
    '/ <param name="strFormula">传入一个公式，由°和操作数组成</param>
    '/ 如：°121+°123+°124
    '/ <returns>由公式计算的结果数据作为返回值</returns>
    Public Shared Function C(ByVal strFormula As String) As Double
        ' The formula string is forwarded as is; the wrapper does no parsing or validation of the
        ' degree-sign operands, so a malformed formula reaches the backend unchanged.
        If DataLayer.FoundationConnstr.IsS = True Then
            Return ADLLS.C(strFormula)
        Else
            Return ADLLN.C(strFormula)
        End If
    End Function

    '/ 注册
    Public Shared Function T(ByVal dbName As String) As Integer
        If DataLayer.FoundationConnstr.IsS = True Then
            Return ADLLS.T(dbName)
        Else
            Return ADLLN.T(dbName)
        End If
    End Function

    '/ 试验次数
    Public Shared Function U() As Integer
        If DataLayer.FoundationConnstr.IsS = True Then
            Return ADLLS.U()
        Else
            Return ADLLN.U()
        End If
    End Function

    '/ RDE = Read Def Extend
    '/ 读取扩展信息
    Public Shared Function RDE() As String
        ' For ADLLN the String is built by the marshaller from the native character pointer, read
        ' as ANSI text.
        If DataLayer.FoundationConnstr.IsS = True Then
            Return ADLLS.RDE()
        Else
            Return ADLLN.RDE()
        End If
    End Function

    '/ WDE = Write Def Extend
    '/ 写定额扩展信息
    Public Shared Function WDE(ByVal i1 As Integer, ByVal i2 As Integer, ByVal i3 As Integer, ByVal i4 As Integer, ByVal i5 As Integer, ByVal i6 As Integer, ByVal i7 As Integer, ByVal i8 As Integer) As Integer
        ' WriteRockey calls this with eight values, each from 0 to 99 there, and they are
        ' forwarded in the same order.
        If DataLayer.FoundationConnstr.IsS = True Then
            Return ADLLS.WDE(i1, i2, i3, i4, i5, i6, i7, i8)
        Else
            Return ADLLN.WDE(i1, i2, i3, i4, i5, i6, i7, i8)
        End If
    End Function

    '/ 删除所有注册信息的前两位
    Public Shared Sub CL()
        If DataLayer.FoundationConnstr.IsS = True Then
            ADLLS.CL()
        Else
            ADLLN.CL()
        End If
    End Sub

    '/ set version，设置版本号
    Public Shared Sub SetVersion(ByVal ver As Integer)
        If DataLayer.FoundationConnstr.IsS = True Then
            ADLLS.SetVersion(ver)
        Else
            ADLLN.SetVersion(ver)
        End If
    End Sub

    '/ nt判断
    Public Shared Function N(ByVal dbName As String, ByVal ISS As Boolean) As Boolean
        ' Unlike the other wrappers, N branches on its ISS argument instead of
        ' FoundationConnstr.IsS, and only ADLLS is consulted; when ISS is false the result is
        ' False and no native call is made, since ADLLN declares no N.
        If ISS = True Then
            Return ADLLS.N(dbName)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Encodes the six leading rows of FOUNDATIONRATIONSORT as one bit set and writes it through
    ''' WDE. Example: if the rows hold codes 5 and 100, the bits are 1 and 4, retValue is 5, and the
    ''' call becomes WDE(0,0,0,0,0,0,0,5).
    ''' </summary>
    Public Shared Sub WriteRockey()
        ' c maps each known code to a single distinct power of two; see GetHSRationsort.
        Dim c As Hashtable = ADLL.GetHSRationsort()
        Dim sdr As SqlDataReader
        Dim retValue As Long = 0
        Dim newRValue As String
        ' TOP 6 with ascending ORDER BY SORTINDEX limits the encoded set to the six rows with the
        ' lowest SORTINDEX; any further rows are ignored.
        Dim tempSql As String = "SELECT TOP 6 RATIONSORT FROM DBO.FOUNDATIONRATIONSORT ORDER BY SORTINDEX"
        sdr = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, tempSql)
        While sdr.Read
            ' A code missing from c yields Nothing, which CLng turns into 0, so unknown codes add
            ' no bit; because the bits are combined with Or, a repeated code is counted only once.
            retValue = retValue Or CLng(c.Item(sdr.GetValue(0)))
        End While
        ' Left-pads the decimal digits with zeros to 16 characters. The largest possible OR of all
        ' 46 bits is 2^46 − 1 = 70368744177663, which has 14 digits, so the pad length never goes
        ' negative. With no rows, retValue stays 0 and the string is sixteen zeros.
        newRValue = ("0000000000000000".Substring(0, 16 - retValue.ToString.Length)) + retValue.ToString
        ' Splits the padded string into eight two-character decimal chunks, so each argument is 0
        ' to 99; the chunks follow decimal digits, not bit boundaries. For codes 5, 50, 100, 500,
        ' 510 and 5000 the sum is 63, giving a last argument of 63 and zeros elsewhere. The WDE
        ' result is discarded.
        WDE(CInt(newRValue.Substring(0, 2)), CInt(newRValue.Substring(2, 2)), CInt(newRValue.Substring(4, 2)), CInt(newRValue.Substring(6, 2)), CInt(newRValue.Substring(8, 2)), CInt(newRValue.Substring(10, 2)), CInt(newRValue.Substring(12, 2)), CInt(newRValue.Substring(14, 2)))
    End Sub

    ''' <summary>
    ''' Builds two tables keyed by the same 46 integer codes: ht gives each code a distinct power of
    ''' two, and htName gives it a display name. isName chooses which table is returned. Both are
    ''' rebuilt on every call, so each caller gets a fresh instance.
    ''' </summary>
    Public Shared Function GetHSRationsort(Optional ByVal isName As Boolean = False) As Hashtable
        Dim ht As Hashtable
        Dim htName As Hashtable
        Const SmallWaterSupply87 As Integer = 5
        Const SmallWaterSupply02 As Integer = 50
        Const SmallWaterSupply As Integer = 100
        Const SmallWaterSupplyNa As Integer = 500
        Const SmallWaterSupplyZJ As Integer = 510
        Const SmallWaterSupply_ZJDD As Integer = 5000
        Const SmallWaterSupplyQH As Integer = 6000
        ''-------------------------------------------------------
        Const BuildingWater71 As Integer = 20071
        Const BuildingWater91 As Integer = 20091
        Const InstallUsing94 As Integer = 56000
        Const NewRationSort06SD As Integer = 66000
        Const NewRationSort96SC As Integer = 70000
        Const NewRationSort08GAN As Integer = 80000
        Const NewRationSort02SX As Integer = 81000
        Const NewRationSort08GD As Integer = 82000
        Const SmallWaterSupplyQHNZ As Integer = 83000
        Const NewRationSort06SC As Integer = 84000
        Const SmallWaterSupply_SD As Integer = 84080
        Const NewRationSort09GZ As Integer = 85000
        Const NewRationSort09ZJ As Integer = 86000
        Const NewRationSort09QH As Integer = 86001
        Const NewRationSort10HL As Integer = 86002
        Const NewRationSort09FJH As Integer = 86003
        Const NewRationSort10Guangdong As Integer = 90001
        Const NewRationSort10Fujian As Integer = 90002
        Const NewRationSort10HZZG As Integer = 90003
        Const NewRationSort04SH As Integer = 90004
        Const NewRationSort11GSZ As Integer = 90005
        Const NewRationSort10HA As Integer = 90006
        Const NewRationSort04SHZX As Integer = 90007
        Const NewRationSort10HN As Integer = 90008
        Const NewRationSort00ALL As Integer = 90009
        ''--------------------------------------------------------------
        Const NewRationSort09FF As Integer = 90010
        Const NewRationSort10NX As Integer = 90011
        Const NewRationSort08JX As Integer = 90012
        Const NewRationSort08CT As Integer = 90013
        Const NewRationSort11HLJ As Integer = 90014
        Const NewRationSort10GS As Integer = 90015
        Const NewRationSort12HNHH As Integer = 90016
        Const NewRationSort13CQ As Integer = 90017
        ' Although its value is 200, this code receives bit 40, placed after 90017, because bits
        ' follow the order of the Add calls below and not numeric order.
        Const NewRationSort05JS As Integer = 200
        Const NewRationSort15SD As Integer = 90019
        Const NewRationSort15GD As Integer = 90020
        Const NewRationSort15HUN As Integer = 90021
        Const NewRationSort14JT As Integer = 90022
        Const NewRationSort16 As Integer = 90023
        '' 水电　帐套１
        Dim m As Long
        ' Each variable below is twice the one before, so the chain assigns 2^0 through 2^45 in
        ' declaration order; the names do not reflect the bit, for example mylimit05 is 2^5 and
        ' mylimit04 is 2^6.
        m = 1
        Dim switch As Long
        switch = 2 * m
        Dim mylimit01 As Long

        mylimit01 = 2 * switch
        Dim mylimit02 As Long
        mylimit02 = 2 * mylimit01


        Dim mylimit03 As Long
        mylimit03 = 2 * mylimit02
        Dim mylimit05 As Long
        mylimit05 = 2 * mylimit03
        Dim mylimit04 As Long
        mylimit04 = 2 * mylimit05


        Dim mylimit07 As Long
        mylimit07 = 2 * mylimit04

        Dim mylimit71 As Long
        mylimit71 = 2 * mylimit07
        Dim mylimit09 As Long
        mylimit09 = 2 * mylimit71
        Dim mylimit10 As Long
        mylimit10 = 2 * mylimit09

        Dim mylimit21 As Long
        mylimit21 = 2 * mylimit10


        Dim mylimit20 As Long
        mylimit20 = 2 * mylimit21
        Dim mylimit23 As Long
        mylimit23 = 2 * mylimit20
        Dim mylimit24 As Long
        mylimit24 = 2 * mylimit23


        Dim mylimit51 As Long
        mylimit51 = 2 * mylimit24
        Dim NewRationSort11TJ As Long
        ' NewRationSort11TJ is 2^16 and, despite its name, is stored as the bit for key 84000.
        NewRationSort11TJ = 2 * mylimit51

        Dim mylimit52 As Long
        mylimit52 = 2 * NewRationSort11TJ
        Dim mylimit55 As Long
        mylimit55 = 2 * mylimit52
        Dim mylimit56 As Long
        mylimit56 = 2 * mylimit55
        Dim mylimit60 As Long
        mylimit60 = 2 * mylimit56
        Dim mylimit300 As Long
        ' mylimit300 is 2^21 and becomes the bit for key 86002.
        mylimit300 = 2 * mylimit60
        Dim mylimit63 As Long
        mylimit63 = 2 * mylimit300
        Dim mylimit64 As Long
        mylimit64 = 2 * mylimit63
        Dim mylimit72 As Long
        mylimit72 = 2 * mylimit64

        Dim mylimit76 As Long
        mylimit76 = 2 * mylimit72
        Dim mylimit77 As Long
        mylimit77 = 2 * mylimit76
        Dim mylimit78 As Long
        mylimit78 = 2 * mylimit77
        Dim mylimit80 As Long
        mylimit80 = 2 * mylimit78
        Dim mylimit61 As Long
        mylimit61 = 2 * mylimit80
        Dim mylimit62 As Long
        mylimit62 = 2 * mylimit61
        Dim mylimit47 As Long
        mylimit47 = 2 * mylimit62
        Dim mylimit11 As Long
        mylimit11 = 2 * mylimit47

        Dim mylimit12 As Long
        mylimit12 = 2 * mylimit11
        Dim mylimit14 As Long
        mylimit14 = 2 * mylimit12
        Dim mylimit37 As Long
        mylimit37 = 2 * mylimit14

        Dim mylimit69 As Long
        mylimit69 = 2 * mylimit37

        Dim mylimit70 As Long
        mylimit70 = 2 * mylimit69


        Dim mylimit105 As Long
        mylimit105 = 2 * mylimit70
        Dim mylimit55555 As Long
        mylimit55555 = 2 * mylimit105
        Dim nwRationSort71 As Long
        ' nwRationSort71 is 2^40, the bit given to key 200.
        nwRationSort71 = 2 * mylimit55555
        Dim mylimit06SD As Long
        mylimit06SD = 2 * nwRationSort71

        Dim mylimit96SC As Long
        mylimit96SC = 2 * mylimit06SD
        Dim mylimit08GAN As Long
        mylimit08GAN = 2 * mylimit96SC
        Dim mylimit02SX As Long
        mylimit02SX = 2 * mylimit08GAN
        Dim mylimit99002 As Long
        ' mylimit99002 is the last link, 2^45 = 35184372088832; Long stays in range for further
        ' doublings up to 2^62.
        mylimit99002 = 2 * mylimit02SX

        ' Hashtable.Add throws on a duplicate key, so each new code needs a value not already
        ' present, and each key gets exactly one bit.
        ht = New Hashtable
        ht.Add(SmallWaterSupply87, m) '5
        ht.Add(SmallWaterSupply02, switch) '50
        ht.Add(SmallWaterSupply, mylimit01) '100
        ht.Add(SmallWaterSupplyNa, mylimit02) '500
        ''-----------------------------------------------------------------
        ht.Add(SmallWaterSupplyZJ, mylimit03) '510
        ht.Add(SmallWaterSupply_ZJDD, mylimit05) '5000
        ht.Add(SmallWaterSupplyQH, mylimit04) '6000
        ''------------------------------------------------------------------------
        ht.Add(BuildingWater71, mylimit07) '20071
        ht.Add(BuildingWater91, mylimit71) '20091
        ht.Add(InstallUsing94, mylimit09) '56000
        ht.Add(NewRationSort06SD, mylimit10) '66000
        ht.Add(NewRationSort96SC, mylimit21) '70000
        ht.Add(NewRationSort08GAN, mylimit20) '80000
        ht.Add(NewRationSort02SX, mylimit23) '81000
        ht.Add(NewRationSort08GD, mylimit24) '82000
        ht.Add(SmallWaterSupplyQHNZ, mylimit51) '83000
        ht.Add(NewRationSort06SC, NewRationSort11TJ) '84000
        ht.Add(SmallWaterSupply_SD, mylimit52) '84080
        ht.Add(NewRationSort09GZ, mylimit55) '85000
        ht.Add(NewRationSort09ZJ, mylimit56) '86000
        ht.Add(NewRationSort09QH, mylimit60) '86001
        ht.Add(NewRationSort10HL, mylimit300) '86002
        ht.Add(NewRationSort09FJH, mylimit63) '86003
        ht.Add(NewRationSort10Guangdong, mylimit64) '90001
        ht.Add(NewRationSort10Fujian, mylimit72) '90002

        '' 增加
        ht.Add(NewRationSort10HZZG, mylimit76) '90003
        ht.Add(NewRationSort04SH, mylimit77)
        ht.Add(NewRationSort11GSZ, mylimit78)
        ht.Add(NewRationSort10HA, mylimit80)
        ht.Add(NewRationSort04SHZX, mylimit61)
        ht.Add(NewRationSort10HN, mylimit62)
        ht.Add(NewRationSort00ALL, mylimit47)


        ' 增加file 
        ht.Add(NewRationSort09FF, mylimit11)

        ht.Add(NewRationSort10NX, mylimit12)
        ht.Add(NewRationSort08JX, mylimit14)
        ht.Add(NewRationSort08CT, mylimit37)
        ht.Add(NewRationSort11HLJ, mylimit69)
        ht.Add(NewRationSort10GS, mylimit70)
        ht.Add(NewRationSort12HNHH, mylimit105)

        ht.Add(NewRationSort13CQ, mylimit55555)

        ht.Add(NewRationSort05JS, nwRationSort71)


        ht.Add(NewRationSort15SD, mylimit06SD)
        ht.Add(NewRationSort15GD, mylimit96SC)
        ht.Add(NewRationSort15HUN, mylimit08GAN)
        ht.Add(NewRationSort14JT, mylimit02SX)
        ht.Add(NewRationSort16, mylimit99002)

        ' htName uses the same 46 keys as ht with one name each, so any code found in one table
        ' can also be looked up in the other.
        htName = New Hashtable
        htName.Add(SmallWaterSupply87, "(2002年编制办法) 水电97概算定额(1997台时)")
        htName.Add(SmallWaterSupply02, "(2002年编制办法) 水电97概算定额(2004台时)")
        htName.Add(SmallWaterSupply, "(2007年编制办法) 水电建筑工程概算定额(2007)安装概预算(2003)建筑预算(2004)")
        htName.Add(SmallWaterSupplyNa, "水利建筑概预算定额[2002]及安装[1999]、TBM、盾构、河北、新疆")
        htName.Add(SmallWaterSupplyZJ, "云南省2005编规 水利建筑概预算定额[2002]及安装[1999] 2005补充定额")
        htName.Add(SmallWaterSupply_ZJDD, "浙江水利定额[1998]")
        htName.Add(SmallWaterSupplyQH, "四川省(重庆市)水利水电建筑工程预算定额(1997)")

        htName.Add(BuildingWater71, "西藏自治区水利工程定额(2003)")
        htName.Add(BuildingWater91, "辽宁省水利水电定额(2007)")
        htName.Add(InstallUsing94, "86-88建筑概预算、92中小型安装概预算、94建筑补充定额")
        htName.Add(NewRationSort06SD, "水土保持2003")
        htName.Add(NewRationSort96SC, "甘肃省水利水电建筑工程概算定额(1996)预算定额(1990)、92中小型安装概预算")
        htName.Add(NewRationSort08GAN, "陕西省水利水电工程预算定额(2000年)")
        htName.Add(NewRationSort02SX, "广东省水利水电工程概预算定额(2006年)")
        htName.Add(NewRationSort08GD, "重庆市水利建筑工程预算定额(2005)")
        htName.Add(SmallWaterSupplyQHNZ, "广西08定额")
        htName.Add(NewRationSort06SC, "四川省水利建筑预算定额[2007]及设备安装概预算定额[1999]")
        htName.Add(SmallWaterSupply_SD, "山东省水利水电定额(2000及2005补充)")
        htName.Add(NewRationSort09GZ, "贵州省水利水电建筑及设备安装工程概算、预算定额(2011版)")
        htName.Add(NewRationSort09ZJ, "浙江水利定额(2010年)")
        htName.Add(NewRationSort09QH, "青海定额(2010年)、中小型(1992)水利水电设备安装概预算定额")
        htName.Add(NewRationSort10HL, "黑龙江水利建筑工程预算定额")
        htName.Add(NewRationSort09FJH, "福建水利定额(1997)")
        htName.Add(NewRationSort10Guangdong, "广东省水利水电预算定额(1998)")
        htName.Add(NewRationSort10Fujian, "福建省定额(2011、1997)")
        htName.Add(NewRationSort10HZZG, "全国统一安装工程预算定额(GYD-201-2000)")
        htName.Add(NewRationSort04SH, "风电场工程概算定额 (2011年)")
        htName.Add(NewRationSort11GSZ, "公路定额(2007)")
        htName.Add(NewRationSort10HA, "河南省水利建筑概预算定额[2007]及设备安装概预算定额[2007]")
        htName.Add(NewRationSort04SHZX, "风电场工程概算定额 (2007年 )")
        htName.Add(NewRationSort10HN, "海南定额2000年")
        htName.Add(NewRationSort00ALL, "国土开发整理预算定额(2012)及山东(2007)")
        htName.Add(NewRationSort09FF, "全统建筑工程基础定额(GJD-101-95)")
        htName.Add(NewRationSort10NX, "全国统一建筑装饰装修工程消耗量定额 GYD-901-2002")
        htName.Add(NewRationSort08JX, "全国统一市政工程预算定额(2000年)")
        htName.Add(NewRationSort08CT, "宁夏水利建筑工程预算定额2009")
        htName.Add(NewRationSort11HLJ, "江西省水利水电建筑工程定额 2006")
        htName.Add(NewRationSort10GS, "城市轨道交通工程预算定额(2008)")
        htName.Add(NewRationSort12HNHH, "黑龙江定额(2011年)")
        htName.Add(NewRationSort13CQ, "甘肃省水利水电建筑工程预算定额(2013)")
        htName.Add(NewRationSort05JS, "(2013年编制办法) 水电建筑工程概算定额(2007)安装概预算(2003)建筑预算(2004)")
        htName.Add(NewRationSort15SD, "重庆市水利建筑工程预算 定额(2005)")
        htName.Add(NewRationSort15GD, "江苏省水利工程预算定额(2010年)")
        htName.Add(NewRationSort15HUN, "山东省水利水电工程预算定额(2015)")
        htName.Add(NewRationSort14JT, "光伏发电工程概算定额(2015)")
        htName.Add(NewRationSort16, "湖南省水利水电建筑安装工程概预算定额(2015)")

        ' isName defaults to False, so callers that pass nothing, such as WriteRockey, receive the
        ' bit table.
        If isName = True Then
            Return htName
        Else
            Return ht
        End If
    End Function
End Class
 
''' <summary>
''' Sorts the value from ADLL.U into one of five type constants, or -100, and holds the message text
''' shown when no lock is found.
''' </summary>
Public Class ADLLType
    Public Const P_SD As Integer = 0
    Public Const P_SL As Integer = -1
    Public Const P_SW As Integer = -2
    Public Const P_SB As Integer = -3
    Public Const P_FD As Integer = -4
    ''' <summary>
    ''' CurType holds -1, the same value as P_SL.
    ''' </summary>
    Public Const CurType As Integer = -1
    ''' <summary>
    ''' Message text in Chinese saying no encryption lock was found and asking the user to insert it
    ''' and reopen the software.
    ''' </summary>
    Public Const ErrLock As String = "没有找到加密锁,请插入加密锁后重新打开软件！"


    Public Shared Function ADLLgetType() As Integer
        Dim ret As Integer
        ret = ADLL.U
        ' Each band is an inclusive range of 999 values, from 001 to 999 after a fixed six-digit
        ' prefix; for example, 567894500 lies in the second band and yields P_SL (-1). The bands
        ' do not overlap, so the order of the branches does not change the result.
        If ret <= 224433999 And ret >= 224433001 Then  ' 1
            Return P_SD
        ElseIf ret <= 567894999 And ret >= 567894001 Then ' 2
            Return P_SL
        ElseIf ret <= 234561999 And ret >= 234561001 Then ' 4
            Return P_FD
        ElseIf ret <= 789789999 And ret >= 789789001 Then  ' 8
            Return P_SB
        ElseIf ret = 123456789 Then
            Return P_SW
        Else
            ' Any other value, including zero and negatives, gives -100, which differs from every
            ' P_ constant.
            Return -100
        End If
    End Function
End Class
 

''' <summary>
''' Upgrades an installed copy of the cost-estimate program to version NowVersion from a single
''' form. On Load it shows the target version and the version stored in the registry.
''' ButtonBegin_Click takes two named mutexes, writes A.dll to the system directory through UpdateA,
''' then runs UpdateWaterCost. UpdateWaterCost checks the registry install data and the ADLLList
''' values, then moves each file in UpdateList into a Version&lt;old&gt; backup folder. It lets
''' UpdateSpecial replace report files step by step through UpdateReportsSL, writes the new files
''' and, on success, records NowVersion in the registry; on failure it moves the backups back.
''' </summary>
Public Class FormMain

    ''' <summary>
    ''' InitializeComponent must run before the Load handler touches LabelNewVersion,
    ''' LabelOldVersion and ProgBar.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Target version, compared as text with the version stored under VersionKey, written there
    ''' after a successful update, and passed without its dot ("201606") to ADLLList.W and to the
    ''' ForInValidList dialog.
    ''' </summary>
    Const NowVersion As String = "2016.06"

    ''' <summary>
    ''' 基础升级文件
    ''' </summary>
    Private UpdateListA As String = "A.dll"

    ''' <summary>
    ''' 升级时，用到的文件列表
    ''' </summary>
    Const UpdateList As String = _
    "WaterCost.Gys.exe" & _
    "|A.dll" & _
    "|A0.dll" & _
    "|A1.dll" & _
    "|calc.exe" & _
    "|image.resources" & _
    "|VbLibrary.dll" & _
    "|LordaTor.dll" & _
    "|VersionControl.dll" & _
    "|e0.enc" & _
    "|e1.enc" & _
    "|option_report.dll" & _
    "|UI.dll" & _
    "|CommonCSharp.dll" & _
    "|regOCX.bat" & _
    "|WaterCost.SetNetRockey.exe" & _
    "|ItemSL.Sqle" & _
    "|ItemSD.Sqle"

    Const ReportList As String = ""
    Const ReportMemoList As String = ""

    Const ReportList10 As String = ""
    Const ReportList12 As String = ""

    Const ReportList0601 As String = ""


    Const ReportList0604 As String = ""
    Const ReportList0609 As String = ""

    ''' <summary>
    ''' 保存最近一次的版本号
    ''' </summary>
    Const VersionKey As String = "Version"
    ''' <summary>
    ''' Registry value under SubKey that holds the install directory; UpdateWaterCost requires
    ''' WaterCost.Gys.exe to exist directly inside it, and every backup and report path is built
    ''' from it.
    ''' </summary>
    Const SetupDirKey As String = "SetupDir"

    Const ReportRemoveSD As String = _
        "ReportPluginSD.dll" & _
        "|概算附件附表_主要材料运输费用计算表(样式1).cll" & _
        "|概算附件附表_主要材料运输费用计算表(样式1).cllb" & _
        "|概算附件附表_主要材料运输费用计算表(样式2).cll" & _
        "|概算附件附表_主要材料运输费用计算表(样式2).cllb" & _
        "|概算附件附表_砂石料单价计算表.cll" & _
        "|概算附件附表_砂石料单价计算表.cllb" & _
        "|概算表_独立费用概算表.cllb" & _
        "|概算表_独立费用概算表.cll" & _
        "|概算附件附表_安装工程单价分析表.cll" & _
        "|概算附件附表_安装工程单价分析表.cllb" & _
        "|概算附件附表_安装工程单价分析表.txt" & _
        "|概算附件附表_安装工程单价分析表_1.cll" & _
        "|概算附件附表_安装工程单价分析表_1.cllb" & _
        "|概算附件附表_安装工程单价分析表_1.txt" & _
        "|概算附件附表_建筑工程单价分析表.cll" & _
        "|概算附件附表_建筑工程单价分析表.cllb" & _
        "|概算附件附表_建筑工程单价分析表.txt" & _
        "|概算附件附表_建筑工程单价分析表_1.cll" & _
        "|概算附件附表_建筑工程单价分析表_1.cllb" & _
        "|概算附件附表_建筑工程单价分析表_1.txt" & _
        "|概算附件附表_施工用水价格计算书.cll" & _
        "|概算附件附表_施工用水价格计算书.cllb" & _
        "|概算附件附表_施工用电价格计算书.cll" & _
        "|概算附件附表_施工用电价格计算书.cllb" & _
        "|概算附件附表_施工用风价格计算书.cll" & _
        "|概算附件附表_施工用风价格计算书.cllb" & _
        "|概算附件附表_砂石料工序单价分析表.cll" & _
        "|概算附件附表_砂石料工序单价分析表.cllb" & _
        "|概算附件附表_砂石料工序单价分析表.txt" & _
        "|概算附件附表_砂石料工序单价分析表_1.cll" & _
        "|概算附件附表_砂石料工序单价分析表_1.cllb" & _
        "|概算附件附表_砂石料工序单价分析表_1.txt" & _
        "|概算附表_施工机械台(组)班(时)费计算表.cll" & _
        "|概算附表_施工机械台(组)班(时)费计算表.cllb" & _
        "|参数表_分部概算参数输出表.cll" & _
        "|参数表_分部概算参数输出表.cllb" & _
        "|参数表_其他参数输出表.cll" & _
        "|参数表_其他参数输出表.cllb" & _
        "|参数表_其他参数输出表_补充定额.cll" & _
        "|参数表_其他参数输出表_补充定额.cllb" & _
        "|参数表_其他参数输出表_补充机械.cll" & _
        "|参数表_其他参数输出表_补充机械.cllb" & _
        "|参数表_其他参数输出表_取费.cll" & _
        "|参数表_其他参数输出表_取费.cllb" & _
        "|概算附件附表_各部位素混凝土综合单价计算表.cll" & _
        "|概算附件附表_各部位素混凝土综合单价计算表.cllb" & _
        "|概算附件附表_各部位素混凝土综合单价计算表.txt" & _
        "|概算附件附表_混凝土及砂浆配合比计算表.cll" & _
        "|概算附件附表_混凝土及砂浆配合比计算表.cllb"

    Const ReportRemoveSJ As String = _
       "ReportPluginSJ.dll" & _
        "|概算附件附表_主要材料运输费用计算表(样式1).cll" & _
        "|概算附件附表_主要材料运输费用计算表(样式1).cllb" & _
        "|概算附件附表_主要材料运输费用计算表(样式2).cll" & _
        "|概算附件附表_主要材料运输费用计算表(样式2).cllb" & _
        "|概算附件附表_砂石料单价计算表.cll" & _
        "|概算附件附表_砂石料单价计算表.cllb" & _
        "|概算表_独立费用概算表.cllb" & _
        "|概算表_独立费用概算表.cll" & _
        "|概算附件附表_安装工程单价分析表.cll" & _
        "|概算附件附表_安装工程单价分析表.cllb" & _
        "|概算附件附表_安装工程单价分析表.txt" & _
        "|概算附件附表_安装工程单价分析表_1.cll" & _
        "|概算附件附表_安装工程单价分析表_1.cllb" & _
        "|概算附件附表_安装工程单价分析表_1.txt" & _
        "|概算附件附表_建筑工程单价分析表.cll" & _
        "|概算附件附表_建筑工程单价分析表.cllb" & _
        "|概算附件附表_建筑工程单价分析表.txt" & _
        "|概算附件附表_建筑工程单价分析表_1.cll" & _
        "|概算附件附表_建筑工程单价分析表_1.cllb" & _
        "|概算附件附表_建筑工程单价分析表_1.txt" & _
        "|概算附件附表_施工用水价格计算书.cll" & _
        "|概算附件附表_施工用水价格计算书.cllb" & _
        "|概算附件附表_施工用电价格计算书.cll" & _
        "|概算附件附表_施工用电价格计算书.cllb" & _
        "|概算附件附表_施工用风价格计算书.cll" & _
        "|概算附件附表_施工用风价格计算书.cllb" & _
        "|概算附件附表_砂石料工序单价分析表.cll" & _
        "|概算附件附表_砂石料工序单价分析表.cllb" & _
        "|概算附件附表_砂石料工序单价分析表.txt" & _
        "|概算附件附表_砂石料工序单价分析表_1.cll" & _
        "|概算附件附表_砂石料工序单价分析表_1.cllb" & _
        "|概算附件附表_砂石料工序单价分析表_1.txt" & _
        "|概算附表_施工机械台(组)班(时)费计算表.cll" & _
        "|概算附表_施工机械台(组)班(时)费计算表.cllb" & _
        "|参数表_分部概算参数输出表.cll" & _
        "|参数表_分部概算参数输出表.cllb" & _
        "|参数表_其他参数输出表.cll" & _
        "|参数表_其他参数输出表.cllb" & _
        "|参数表_其他参数输出表_补充定额.cll" & _
        "|参数表_其他参数输出表_补充定额.cllb" & _
        "|参数表_其他参数输出表_补充机械.cll" & _
        "|参数表_其他参数输出表_补充机械.cllb" & _
        "|参数表_其他参数输出表_取费.cll" & _
        "|参数表_其他参数输出表_取费.cllb" & _
        "|概算附件附表_各部位素混凝土综合单价计算表.cll" & _
        "|概算附件附表_各部位素混凝土综合单价计算表.cllb" & _
        "|概算附件附表_各部位素混凝土综合单价计算表.txt" & _
        "|概算附件附表_混凝土及砂浆配合比计算表.cll" & _
        "|概算附件附表_混凝土及砂浆配合比计算表.cllb"

    Const strReportlist1 As String = "ReportPluginSL.dll" & _
   "|参数表_其他参数输出表.cll" & _
    "|参数表_其他参数输出表.cllb" & _
    "|参数表_其他参数输出表_取费.cll" & _
    "|参数表_其他参数输出表_取费.cllb" & _
    "|参数表_其他参数输出表_补充定额.cll" & _
    "|参数表_其他参数输出表_补充定额.cllb" & _
    "|参数表_其他参数输出表_补充机械.cll" & _
    "|参数表_其他参数输出表_补充机械.cllb" & _
    "|参数表_分部概算参数输出表.cll" & _
    "|参数表_分部概算参数输出表.cllb" & _
    "|概算表_分年度投资表.cll" & _
    "|概算表_分年度投资表.cllb" & _
    "|概算表_分年度投资表.txt" & _
    "|概算表_工程概算总表.cll" & _
    "|概算表_工程概算总表.cllb" & _
    "|概算表_工程概算总表.txt" & _
    "|概算表_建筑工程概算表.cll" & _
    "|概算表_建筑工程概算表.cllb|"
    Const strReportlist2 As String = "概算表_建筑工程概算表.txt" & _
    "|概算表_总概算表.cll" & _
    "|概算表_总概算表.cllb" & _
    "|概算表_总概算表.txt" & _
    "|概算表_施工临时工程概算表.cll" & _
    "|概算表_施工临时工程概算表.cllb" & _
    "|概算表_施工临时工程概算表.txt" & _
    "|概算表_机电设备及安装工程概算表.cll" & _
    "|概算表_机电设备及安装工程概算表.cllb" & _
    "|概算表_机电设备及安装工程概算表.txt" & _
    "|概算表_独立费用概算表.cll" & _
    "|概算表_独立费用概算表.cllb" & _
    "|概算表_独立费用概算表.txt" & _
    "|概算表_环境保护工程概算表.cll" & _
    "|概算表_环境保护工程概算表.cllb" & _
    "|概算表_资金流量表.cll" & _
    "|概算表_资金流量表.cllb" & _
    "|概算表_资金流量表.txt" & _
    "|概算表_金属结构设备及装工程概算表.cll|"
    Const strReportlist3 As String = "概算表_金属结构设备及装工程概算表.cllb" & _
    "|概算表_金属结构设备及装工程概算表.txt" & _
    "|概算附件附表_主要材料运输费用计算表(样式1).cll" & _
    "|概算附件附表_主要材料运输费用计算表(样式1).cllb" & _
    "|概算附件附表_主要材料运输费用计算表(样式2).cll" & _
    "|概算附件附表_主要材料运输费用计算表(样式2).cllb" & _
    "|概算附件附表_主要设备运杂费率计算表.cll" & _
    "|概算附件附表_主要设备运杂费率计算表.cllb" & _
    "|概算附件附表_人工预算单价表.cll" & _
    "|概算附件附表_人工预算单价表.cllb" & _
    "|概算附件附表_人工预算单价计算表.cll" & _
    "|概算附件附表_人工预算单价计算表.cllb" & _
    "|概算附件附表_人工预算单价计算表.txt"
    Const strReportlist4 As String = "|概算附件附表_人材机汇总表.cll" & _
   "|概算附件附表_人材机汇总表.cllb" & _
   "|概算附件附表_人材机汇总表.txt" & _
   "|概算附件附表_各部位素混凝土综合单价计算表.cll" & _
   "|概算附件附表_各部位素混凝土综合单价计算表.cllb" & _
   "|概算附件附表_各部位素混凝土综合单价计算表.txt" & _
   "|概算附件附表_安装工程单价分析表.cll" & _
   "|概算附件附表_安装工程单价分析表.cllb" & _
   "|概算附件附表_安装工程单价分析表.txt" & _
   "|概算附件附表_安装工程单价分析表_1.cll" & _
   "|概算附件附表_安装工程单价分析表_1.cllb" & _
   "|概算附件附表_安装工程单价分析表_1.txt" & _
   "|概算附件附表_建筑工程单价分析表.cll" & _
   "|概算附件附表_建筑工程单价分析表.cllb|"
    Const strReportlist5 As String = _
    "概算附件附表_建筑工程单价分析表.txt" & _
    "|概算附件附表_建筑工程单价分析表_1.cll" & _
    "|概算附件附表_建筑工程单价分析表_1.cllb" & _
    "|概算附件附表_建筑工程单价分析表_1.txt" & _
    "|概算附件附表_施工用水价格计算书.cll" & _
    "|概算附件附表_施工用水价格计算书.cllb" & _
    "|概算附件附表_施工用电价格计算书.cll" & _
    "|概算附件附表_施工用电价格计算书.cllb" & _
    "|概算附件附表_施工用风价格计算书.cll" & _
    "|概算附件附表_施工用风价格计算书.cllb" & _
    "|概算附件附表_混凝土及砂浆配合比计算表.cll" & _
    "|概算附件附表_混凝土及砂浆配合比计算表.cllb" & _
    "|概算附件附表_混凝土及砂浆配合比计算表.txt" & _
    "|概算附件附表_砂石料单价计算表.cll|"
    Const strReportlist6 As String = "概算附件附表_砂石料单价计算表.cllb" & _
    "|概算附件附表_砂石料单价计算表.txt" & _
    "|概算附件附表_砂石料工序单价分析表.cll" & _
    "|概算附件附表_砂石料工序单价分析表.cllb" & _
    "|概算附件附表_砂石料工序单价分析表.txt" & _
    "|概算附件附表_砂石料工序单价分析表_1.cll" & _
    "|概算附件附表_砂石料工序单价分析表_1.cllb" & _
    "|概算附件附表_砂石料工序单价分析表_1.txt" & _
    "|概算附件附表_资金流量计算表.cll" & _
    "|概算附件附表_资金流量计算表.cllb" & _
    "|概算附表_主要工程量汇总表.cll" & _
    "|概算附表_主要工程量汇总表.cllb" & _
    "|概算附表_主要工程量汇总表.txt" & _
    "|概算附表_主要材料量汇总表.cll" & _
    "|概算附表_主要材料量汇总表.cllb|"
    Const strReportlist7 As String = _
    "概算附表_主要材料量汇总表.txt" & _
    "|概算附表_主要材料预算价格汇总表.cll" & _
    "|概算附表_主要材料预算价格汇总表.cllb" & _
    "|概算附表_主要材料预算价格汇总表.txt" & _
    "|概算附表_安装工程单价汇总表.cll" & _
    "|概算附表_安装工程单价汇总表.cllb" & _
    "|概算附表_安装工程单价汇总表.txt" & _
    "|概算附表_工时数量汇总表.cll" & _
    "|概算附表_工时数量汇总表.cllb" & _
    "|概算附表_工时数量汇总表.txt" & _
    "|概算附表_建筑工程单价汇总表.cll" & _
    "|概算附表_建筑工程单价汇总表.cllb" & _
    "|概算附表_建筑工程单价汇总表.txt" & _
    "|概算附表_施工机械台(组)班(时)费计算表.cll" & _
    "|概算附表_施工机械台(组)班(时)费计算表.cllb" & _
    "|概算附表_施工机械台(组)班(时)费计算表.txt|"
    Const strReportlist8 As String = _
    "概算附表_次要材料预算价格汇总表.cll" & _
    "|概算附表_次要材料预算价格汇总表.cllb" & _
    "|概算附表_次要材料预算价格汇总表.txt"


    ''' <summary>
    ''' Full report set for ReportsSl, replaced only when the installed version is at or before
    ''' "2008.04"; like every ReportRemoveSL list it starts with ReportPluginSL.dll, so the plugin
    ''' is rewritten at each step that runs.
    ''' </summary>
    Const ReportRemoveSL As String = _
    "ReportPluginSL.dll" & _
    "|参数表_其他参数输出表.cll" & _
    "|参数表_其他参数输出表.cllb" & _
    "|参数表_其他参数输出表_取费.cll" & _
    "|参数表_其他参数输出表_取费.cllb" & _
    "|参数表_其他参数输出表_补充定额.cll" & _
    "|参数表_其他参数输出表_补充定额.cllb" & _
    "|参数表_其他参数输出表_补充机械.cll" & _
    "|参数表_其他参数输出表_补充机械.cllb" & _
    "|参数表_分部概算参数输出表.cll" & _
    "|参数表_分部概算参数输出表.cllb" & _
    "|概算表_分年度投资表.cll" & _
    "|概算表_分年度投资表.cllb" & _
    "|概算表_分年度投资表.txt" & _
    "|概算表_工程概算总表.cll" & _
    "|概算表_工程概算总表.cllb" & _
    "|概算表_工程概算总表.txt" & _
    "|概算表_建筑工程概算表.cll" & _
    "|概算表_建筑工程概算表.cllb" & _
    "|概算表_建筑工程概算表.txt" & _
    "|概算表_总概算表.cll" & _
    "|概算表_总概算表.cllb" & _
    "|概算表_总概算表.txt" & _
    "|概算表_施工临时工程概算表.cll" & _
    "|概算表_施工临时工程概算表.cllb" & _
    "|概算表_施工临时工程概算表.txt" & _
    "|概算表_机电设备及安装工程概算表.cll" & _
    "|概算表_机电设备及安装工程概算表.cllb" & _
    "|概算表_机电设备及安装工程概算表.txt" & _
    "|概算表_独立费用概算表.cll" & _
    "|概算表_独立费用概算表.cllb" & _
    "|概算表_独立费用概算表.txt" & _
    "|概算表_环境保护工程概算表.cll" & _
    "|概算表_环境保护工程概算表.cllb" & _
    "|概算表_资金流量表.cll" & _
    "|概算表_资金流量表.cllb" & _
    "|概算表_资金流量表.txt" & _
    "|概算表_金属结构设备及装工程概算表.cll" & _
    "|概算表_金属结构设备及装工程概算表.cllb" & _
    "|概算表_金属结构设备及装工程概算表.txt" & _
    "|概算附件附表_主要材料运输费用计算表(样式1).cll" & _
    "|概算附件附表_主要材料运输费用计算表(样式1).cllb" & _
    "|概算附件附表_主要材料运输费用计算表(样式2).cll" & _
    "|概算附件附表_主要材料运输费用计算表(样式2).cllb" & _
    "|概算附件附表_主要设备运杂费率计算表.cll" & _
    "|概算附件附表_主要设备运杂费率计算表.cllb" & _
    "|概算附件附表_人工预算单价表.cll" & _
    "|概算附件附表_人工预算单价表.cllb" & _
    "|概算附件附表_人工预算单价计算表.cll" & _
    "|概算附件附表_人工预算单价计算表.cllb" & _
    "|概算附件附表_人工预算单价计算表.txt" & _
   "|概算附件附表_人材机汇总表.cll" & _
   "|概算附件附表_人材机汇总表.cllb" & _
   "|概算附件附表_人材机汇总表.txt" & _
   "|概算附件附表_各部位素混凝土综合单价计算表.cll" & _
   "|概算附件附表_各部位素混凝土综合单价计算表.cllb" & _
   "|概算附件附表_各部位素混凝土综合单价计算表.txt" & _
   "|概算附件附表_安装工程单价分析表.cll" & _
   "|概算附件附表_安装工程单价分析表.cllb" & _
   "|概算附件附表_安装工程单价分析表.txt" & _
   "|概算附件附表_安装工程单价分析表_1.cll" & _
   "|概算附件附表_安装工程单价分析表_1.cllb" & _
   "|概算附件附表_安装工程单价分析表_1.txt" & _
   "|概算附件附表_建筑工程单价分析表.cll" & _
   "|概算附件附表_建筑工程单价分析表.cllb" & _
   "|概算附件附表_建筑工程单价分析表.txt" & _
   "|概算附件附表_建筑工程单价分析表_1.cll" & _
   "|概算附件附表_建筑工程单价分析表_1.cllb" & _
   "|概算附件附表_建筑工程单价分析表_1.txt" & _
   "|概算附件附表_施工用水价格计算书.cll" & _
   "|概算附件附表_施工用水价格计算书.cllb" & _
   "|概算附件附表_施工用电价格计算书.cll" & _
   "|概算附件附表_施工用电价格计算书.cllb" & _
   "|概算附件附表_施工用风价格计算书.cll" & _
   "|概算附件附表_施工用风价格计算书.cllb" & _
   "|概算附件附表_混凝土及砂浆配合比计算表.cll" & _
   "|概算附件附表_混凝土及砂浆配合比计算表.cllb" & _
   "|概算附件附表_混凝土及砂浆配合比计算表.txt" & _
   "|概算附件附表_砂石料单价计算表.cll" & _
   "|概算附件附表_砂石料单价计算表.cllb" & _
   "|概算附件附表_砂石料单价计算表.txt" & _
   "|概算附件附表_砂石料工序单价分析表.cll" & _
   "|概算附件附表_砂石料工序单价分析表.cllb" & _
   "|概算附件附表_砂石料工序单价分析表.txt" & _
   "|概算附件附表_砂石料工序单价分析表_1.cll" & _
   "|概算附件附表_砂石料工序单价分析表_1.cllb" & _
   "|概算附件附表_砂石料工序单价分析表_1.txt" & _
   "|概算附件附表_资金流量计算表.cll" & _
   "|概算附件附表_资金流量计算表.cllb" & _
   "|概算附表_主要工程量汇总表.cll" & _
   "|概算附表_主要工程量汇总表.cllb" & _
   "|概算附表_主要工程量汇总表.txt" & _
   "|概算附表_主要材料量汇总表.cll" & _
   "|概算附表_主要材料量汇总表.cllb" & _
   "|概算附表_主要材料量汇总表.txt" & _
   "|概算附表_主要材料预算价格汇总表.cll" & _
   "|概算附表_主要材料预算价格汇总表.cllb" & _
   "|概算附表_主要材料预算价格汇总表.txt" & _
   "|概算附表_安装工程单价汇总表.cll" & _
   "|概算附表_安装工程单价汇总表.cllb" & _
   "|概算附表_安装工程单价汇总表.txt" & _
   "|概算附表_工时数量汇总表.cll" & _
   "|概算附表_工时数量汇总表.cllb" & _
   "|概算附表_工时数量汇总表.txt" & _
   "|概算附表_建筑工程单价汇总表.cll" & _
   "|概算附表_建筑工程单价汇总表.cllb" & _
   "|概算附表_建筑工程单价汇总表.txt" & _
   "|概算附表_施工机械台(组)班(时)费计算表.cll" & _
   "|概算附表_施工机械台(组)班(时)费计算表.cllb" & _
   "|概算附表_施工机械台(组)班(时)费计算表.txt" & _
   "|概算附表_次要材料预算价格汇总表.cll" & _
   "|概算附表_次要材料预算价格汇总表.cllb" & _
   "|概算附表_次要材料预算价格汇总表.txt"

    Const ReportRemoveSL200805 As String = _
    "ReportPluginSL.dll" & _
"|概算表_机电设备及安装工程概算表.cll" & _
"|概算表_机电设备及安装工程概算表.cllb" & _
"|概算表_独立费用概算表.cll" & _
"|概算表_独立费用概算表.cllb" & _
"|概算表_金属结构设备及装工程概算表.cll" & _
"|概算表_金属结构设备及装工程概算表.cllb" & _
"|概算附件附表_施工用水价格计算书.cll" & _
"|概算附件附表_施工用水价格计算书.cllb" & _
"|概算附表_主要工程量汇总表.cll" & _
"|概算附表_主要工程量汇总表.cllb" & _
"|概算附表_主要材料量汇总表.cll" & _
"|概算附表_主要材料量汇总表.cllb" & _
"|概算附表_工时数量汇总表.cll" & _
"|概算附表_工时数量汇总表.cllb"

    ''' <summary>
    ''' Steps that only rewrite the plugin DLL still back it up into the Version folder first,
    ''' through the same UpdateReportsSL path.
    ''' </summary>
    Const ReportRemoveSL200806 As String = _
    "ReportPluginSL.dll"

    Const ReportRemoveSL200841 As String = _
        "ReportPluginSL.dll"

    Const ReportRemoveSL200845 As String = _
   "ReportPluginSL.dll" & _
   "|概算附件附表_施工用风价格计算书.cllb" & _
   "|概算附件附表_施工用风价格计算书.cll" & _
   "|概算附件附表_施工用水价格计算书.cll" & _
   "|概算附件附表_施工用水价格计算书.cllb"

    Const ReportRemoveSL201205 As String = _
        "ReportPluginSL.dll" & _
    "|概算附表_方案比选报表(水利).cll" & _
    "|概算附表_方案比选报表(水利).cllb" & _
    "|概算附件附表_砂石料工序单价分析表_2.cll" & _
    "|概算附件附表_砂石料工序单价分析表_2.cllb" & _
    "|概算附件附表_砂石料明细拆解表.cll" & _
    "|概算附件附表_砂石料明细拆解表.cllb" & _
    "|概算附件附表_电水风明细拆解表.cll" & _
    "|概算附件附表_电水风明细拆解表.cllb"

    Const ReportRemoveSL201207 As String = _
        "ReportPluginSL.dll" & _
    "|概算表_机电设备及安装工程概算表.cllb" & _
    "|概算表_机电设备及安装工程概算表.cll" & _
    "|概算表_机电设备及安装工程概算表.txt" & _
    "|概算表_金属结构设备及装工程概算表.cllb" & _
    "|概算表_金属结构设备及装工程概算表.cll" & _
    "|概算表_金属结构设备及装工程概算表.txt" & _
    "|概算表_施工临时工程概算表.cll" & _
    "|概算表_施工临时工程概算表.cllb" & _
    "|概算表_施工临时工程概算表.txt" & _
    "|概算表_建筑工程概算表.cllb" & _
    "|概算表_建筑工程概算表.cll" & _
    "|概算表_建筑工程概算表.txt"

    Const ReportRemoveSL201211 As String = _
        "ReportPluginSL.dll" & _
    "|概算附表_施工机械台(组)班(时)费计算表.cllb" & _
    "|概算附表_施工机械台(组)班(时)费计算表.cll"

    Const ReportRemoveSL201303 As String = _
    "ReportPluginSL.dll"

    Const ReportRemoveSL201306 As String = _
    "ReportPluginSL.dll" & _
   "|概算附件附表_子单价分析表.cllb" & _
   "|概算附件附表_子单价分析表.cll"

    Const ReportRemoveSL201412 As String = _
        "ReportPluginSL.dll" & _
    "|概算附件附表_施工用风价格计算书.cll" & _
    "|概算附件附表_施工用风价格计算书.cllb" & _
    "|概算附件附表_施工用水价格计算书.cll" & _
    "|概算附件附表_施工用水价格计算书.cllb"

    Const ReportRemoveSL201511 As String = _
       "ReportPluginSL.dll" & _
"|概算附表_主要材料量汇总表(1).cll" & _
"|概算附表_主要材料量汇总表(1).cllb" & _
"|概算附表_工时数量汇总表(1).cll" & _
"|概算附表_工时数量汇总表(1).cllb" & _
"|概算附件附表_主要材料预算价格计算表(2).cllb" & _
"|概算附件附表_主要材料预算价格计算表(2).cll" & _
"|概算附件附表_主要材料预算价格计算表(1).cllb" & _
"|概算附件附表_主要材料预算价格计算表(1).cll" & _
"|概算表_工程概算总表(2014).cll" & _
"|概算表_工程概算总表(2014).cllb"

    Const ReportRemoveSL201603 As String = _
       "ReportPluginSL.dll" & _
"|概算附表_安装工程单价汇总表(1).cll" & _
"|概算附表_安装工程单价汇总表(1).cllb" & _
"|概算附表_建筑工程单价汇总表(1).cll" & _
"|概算附表_建筑工程单价汇总表(1).cllb" & _
"|概算附表_安装工程单价汇总表.cll" & _
"|概算附表_安装工程单价汇总表.cllb" & _
"|概算附表_建筑工程单价汇总表.cll" & _
"|概算附表_建筑工程单价汇总表.cllb" & _
"|扉页（插页）01.cll" & _
"|扉页（插页）02.cll" & _
"|扉页（插页）03.cll" & _
"|扉页（插页）04.cll" & _
"|扉页（插页）05.cll" & _
"|扉页（插页）06.cll" & _
"|扉页（插页）07.cll" & _
"|扉页（插页）08.cll" & _
"|扉页（插页）09.cll" & _
"|扉页（插页）10.cll" & _
"|扉页（插页）11.cll" & _
"|扉页（插页）12.cll" & _
"|扉页（插页）13.cll" & _
"|扉页（插页）14.cll" & _
"|扉页（插页）15.cll" & _
"|扉页（插页）16.cll" & _
"|扉页（插页）17.cll" & _
"|扉页（插页）18.cll" & _
"|扉页（插页）19.cll" & _
"|扉页（插页）20.cll" & _
"|概算附表_施工机械台(组)班(时)费计算表(格式1).cllb" & _
"|概算附表_施工机械台(组)班(时)费计算表(格式1).cll"


    ''' <summary>
    ''' List for the final step, which UpdateSpecial runs for any version at or below NowVersion.
    ''' </summary>
    Const ReportRemoveSL201606 As String = _
    "ReportPluginSL.dll"
    ''' <summary>
    ''' Registry key read for both VersionKey and SetupDirKey and written for VersionKey; the Load
    ''' handler and UpdateWaterCost must use the same key.
    ''' </summary>
    Const SubKey As String = "SOFTWARE\WaterGSTalreliaDJ"
    ''' <summary>
    ''' Begins and ends with a backslash so that setupDir &amp; ReportDirSL &amp; name forms a path
    ''' directly, e.g. C:\W becomes C:\W\ReportsSl\ReportPluginSL.dll.
    ''' </summary>
    Const ReportDirSL As String = "\ReportsSl\"
    Const ReportDirSD As String = "\ReportsSd\"
    Const ReportDirSJ As String = "\ReportsSj\"

    ''' <summary>
    ''' Entry point; STAThread is required by Windows Forms, and Application.Run returns only after
    ''' the message loop ends, either because the form closed or because Application.Exit was
    ''' called.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New FormMain)
    End Sub

    ''' <summary>
    ''' 加载窗体时，读取默认最新版本
    ''' </summary>
    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '显示欲升级到的版本

        LabelNewVersion.Text = Resource.Items("VERSION_NEW", NowVersion)
        '显示最近一次的版本
        Dim strVersion As String
        ' ReadReg fills strVersion through its third argument when it returns True; a False result
        ' means no version is recorded, and the form reports that as not installed.
        If Utility.ReadReg(SubKey, VersionKey, strVersion) Then
            LabelOldVersion.Text = Resource.Items("VERSION_NOW", strVersion)
        Else
            LabelOldVersion.Text = Resource.Items("WAR_NOSETUP")
        End If
        ' The bar stays hidden until an update begins.
        ProgBar.Visible = False
    End Sub


    ''' <summary>
    ''' 升级
    ''' </summary>
    Private Sub ButtonBegin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonBegin.Click

        ' Named mutexes are visible across processes; creating them with initiallyOwned False
        ' takes no ownership yet.
        Dim mutexItem As New System.Threading.Mutex(False, "Warter Cost Item")
        Dim mutexFoundationCost As New System.Threading.Mutex(False, "Warter Cost Foundation")

        ' A zero timeout makes WaitOne return at once; False means another process already owns
        ' the mutex, so the update does not start.
        If Not mutexItem.WaitOne(TimeSpan.Zero, False) Then
            Resource.ShowMessage("WAR_EXIT_APP1") '正在运行，请退出概算程序后再启动升级程序。'
            Return
        End If

        If Not mutexFoundationCost.WaitOne(TimeSpan.Zero, False) Then
            Resource.ShowMessage("WAR_EXIT_APP2") '正在运行，请退出概算程序后再启动升级程序。'
            ' The first mutex is already owned at this point, so it must be released before
            ' returning or this process would keep holding it.
            mutexItem.ReleaseMutex()
            mutexItem.Close()
            Return
        End If

        ' Value is reset so a second click starts the bar from zero; ProgressBar.Increment clamps
        ' at Maximum, so the many later increments cannot push it past the end.
        ProgBar.Value = 0
        ProgBar.Visible = True
        ProgBar.Increment(1)

        ' Runs before any install check, so A.dll is written to the system directory even when
        ' UpdateWaterCost later stops; its Boolean result does not affect what follows.
        UpdateA()
        If Not UpdateWaterCost() Then
            ' On success UpdateWaterCost has already filled the bar and called Application.Exit,
            ' so only the failing path hides it.
            ProgBar.Visible = False
        End If

        ' Both mutexes were acquired above, so both are released and closed here whatever
        ' UpdateWaterCost returned.
        mutexItem.ReleaseMutex()
        mutexItem.Close()

        mutexFoundationCost.ReleaseMutex()
        mutexFoundationCost.Close()

    End Sub

    ''' <summary>
    ''' 将所有升级文件移至相应的版本下，并更新到新的升级文件
    ''' </summary>
    Private Function UpdateWaterCost() As Boolean
        ' Backup folders are named "Version" plus the old version text, e.g. install C:\W at
        ' "2016.03" backs up into C:\W\Version2016.03, the same folder UpdateReportsSL uses.
        Const foot As String = "\Version"
        Dim waterCostDir As String = ""
        Dim ver As String = ""
        ' Eighteen names, split once and reused for backup, writing and restore so that all three
        ' loops cover the same files in the same order.
        Dim vers() As String = UpdateList.Split("|"c)

        ' OrElse stops at the first failure, so the File.Exists check runs only when both registry
        ' reads succeeded and waterCostDir holds a value.
        If Not Utility.ReadReg(SubKey, VersionKey, ver) OrElse _
        Not Utility.ReadReg(SubKey, SetupDirKey, waterCostDir) OrElse _
        Not System.IO.File.Exists(waterCostDir & "\" & "WaterCost.Gys.exe") Then
            Resource.ShowMessage("WAR_NOSETUP") '没有安装水利水电工程概算软件
            Return False
        End If

        ProgBar.Increment(1)
        '判断是否需要升级
        If NowVersion < ver Then
            ' Reached only when the stored version sorts after NowVersion as text, e.g. "2016.09"
            ' after "2016.06"; an equal version passes, so the same release can be applied again.
            Resource.ShowMessage("WAR_NOT_NEED")
            Return False
        End If

        ' The values -1 and 0 lead to an OK/Cancel prompt where Cancel stops the update; any other
        ' value is checked further through ADLLList.R.
        Select Case ADLLList.U
            Case -1, 0 '罗克软件未安装或有问题
                '提示是否继续
                If Not Resource.ShowOkCancel("WAR_NEED_ROCKEY") Then
                    Return False
                End If
            Case Else
                ' Case Is clauses are tried in order and every one below 201606 shows the same
                ' dialog, so any R under 201606 needs ShowDlgForFee to return True, while 201606
                ' or higher continues with no dialog.
                Select Case ADLLList.R
                    Case Is < 201211
                        If Not ShowDlgForFee() Then Return False
                    Case Is < 201303
                        If Not ShowDlgForFee() Then Return False
                    Case Is < 201306
                        If Not ShowDlgForFee() Then Return False
                    Case Is < 201412
                        If Not ShowDlgForFee() Then Return False
                    Case Is < 201503
                        If Not ShowDlgForFee() Then Return False
                    Case Is < 201511
                        If Not ShowDlgForFee() Then Return False
                    Case Is < 201603
                        If Not ShowDlgForFee() Then Return False  '为了弹出版本更新信息提示
                    Case Is < 201606
                        If Not ShowDlgForFee() Then Return False  '为了弹出版本更新信息提示
                End Select


        End Select

        ProgBar.Increment(1)

        '先copy到old version目录下，然后升级相应的文件
        Dim i As Integer
        ' Each current file is moved into the backup folder before anything is written; a missing
        ' file throws inside Try and is ignored, so the loop still covers the whole list.
        For i = 0 To vers.Length - 1
            Try
                Dim srcfile As String = waterCostDir & "\" & vers(i)
                ' E.g. A.dll with C:\W and "2016.03" goes to C:\W\Version2016.03\A.dll.
                Dim dstFile As String = waterCostDir & foot & ver & "\" & vers(i)
                Utility.MoveFile(srcfile, dstFile, False)
            Catch ex As Exception
            End Try
            ' Three steps per file over eighteen files, 54 steps in all.
            ProgBar.Increment(3)
        Next

        ' Report steps run after the main files are moved out and before the new ones are written;
        ' a False here skips the writing loop and takes the restore branch.
        Dim bSuc As Boolean = UpdateSpecial(ver, waterCostDir)

        If bSuc Then
            ' With a blank list there is nothing to write, so control jumps straight to the
            ' success path with bSuc still True.
            If vers.Length = 1 And vers(0).Trim = "" Then GoTo ENDJMI

            '修改文件
            For i = 0 To vers.Length - 1
                ProgBar.Increment(10)
                ' Each list name serves both as the name given to WriteFile and as the file name
                ' inside the install directory; the first failure stops the loop with bSuc False.
                If Not Utility.WriteFile(vers(i), waterCostDir & "\" & vers(i)) Then
                    bSuc = False
                    Exit For
                End If
            Next
        End If

ENDJMI:

        If bSuc Then
            ' Repeats the registry write until WriteReg reports success, so the stored version
            ' reads NowVersion before the success message appears.
            Do While (Not Utility.WriteReg(SubKey, VersionKey, NowVersion))
            Loop

            LabelOldVersion.Text = Resource.Items("VERSION_NOW", NowVersion)

            Dim waterVerString As String
            System.Diagnostics.Debug.WriteLine(ProgBar.Value)
            ' The bar is forced full because the summed increments need not match Maximum.
            ProgBar.Value = ProgBar.Maximum
            Resource.ShowMessage("UPDATE_OK")
            waterVerString = NowVersion.Replace(".", "")
            ' ADLLList.W gets the version without its dot, "2016.06" becoming "201606".
            Dim b As Boolean = ADLLList.W(waterVerString)
            ' The updater closes itself after a successful update.
            System.Windows.Forms.Application.Exit()
        Else
            Resource.ShowError("WAR_UPDATE_FAILED")
            '还原
            For i = 0 To vers.Length - 1
                ' Every name in the list is moved back from the backup folder, including names
                ' that were never written, passing True where the backup loop passed False.
                Utility.MoveFile(waterCostDir & foot & ver & "\" & vers(i), waterCostDir & "\" & vers(i), True)
            Next
        End If

        Return bSuc
    End Function

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' Closes the updater without touching any file or registry value.
        System.Windows.Forms.Application.Exit()
    End Sub

    ''' <summary>
    ''' 升级报表等。
    ''' </summary>
    Private Function UpdateSpecial(ByVal old As String, ByVal dir As String) As Boolean
        ' The checks are cumulative: an install at "2012.07" runs every step from
        ' ReportRemoveSL201207 onward, in order. A step that fails skips the steps after it and
        ' False is returned.
        Dim ok As Boolean = True

        '升级报表等
        If old <= "2008.04" Then ok = ok AndAlso UpdateReportsSL(old, dir, ReportRemoveSL)
        ' Version comparisons here are on text, which orders correctly only while every version
        ' keeps a four-digit year, a dot and two digits; "2008.04" and below match both this step
        ' and the one above.
        If old <= "2008.05" Then ok = ok AndAlso UpdateReportsSL(old, dir, ReportRemoveSL200805)
        ' An install at "2008.29" runs this and every later step but not the two above, since
        ' "2008.29" sorts after "2008.05".
        If old <= "2008.29" Then
            ok = ok AndAlso UpdateReportsSL(old, dir, ReportRemoveSL200806) 'ReportPluginSL.dll 最新的
        End If
        If old <= "2008.41" Then
            ok = ok AndAlso UpdateReportsSL(old, dir, ReportRemoveSL200841) 'ReportPluginSL.dll 最新的
        End If
        If old <= "2008.45" Then ok = ok AndAlso UpdateReportsSL(old, dir, ReportRemoveSL200845) 'ReportPluginSL.dll 最新的
        ' The bounds jump from the 2008 steps to "2012.05", so any install after "2008.45" and up
        ' to "2012.05" starts here.
        If old <= "2012.05" Then ok = ok AndAlso UpdateReportsSL(old, dir, ReportRemoveSL201205)
        If old <= "2012.07" Then ok = ok AndAlso UpdateReportsSL(old, dir, ReportRemoveSL201207)
        If old <= "2012.11" Then ok = ok AndAlso UpdateReportsSL(old, dir, ReportRemoveSL201211)
        If old <= "2013.03" Then
            ok = ok AndAlso UpdateReportsSL(old, dir, ReportRemoveSL201303)
        End If
        ' An install at "2013.06" starts here and runs every step below it as well.
        If old <= "2013.06" Then ok = ok AndAlso UpdateReportsSL(old, dir, ReportRemoveSL201306)

        If old <= "2014.12" Then
            ok = ok AndAlso UpdateReportsSL(old, dir, ReportRemoveSL201412)
        End If

        ' An install at "2015.03" sorts after "2014.12", so it skips every earlier step and starts
        ' here.
        If old <= "2015.11" Then
            ok = ok AndAlso UpdateReportsSL(old, dir, ReportRemoveSL201511)
        End If

        If old <= "2016.03" Then
            ok = ok AndAlso UpdateReportsSL(old, dir, ReportRemoveSL201603)
        End If


        ' The caller has already refused any installed version above NowVersion, so this last step
        ' runs unless an earlier step failed.
        If old <= NowVersion Then
            ok = ok AndAlso UpdateReportsSL(old, dir, ReportRemoveSL201606)
        End If

        Return ok

    End Function

    ''' <summary>
    ''' Replaces the files named in updateList inside ReportsSl: moves each current file into the
    ''' Version&lt;old&gt; backup under ReportsSl, writes each name afresh, and if any write fails
    ''' moves the whole list back; only the files of this one list are restored.
    ''' </summary>
    Private Function UpdateReportsSL(ByVal oldVersion As String, ByVal setupDir As String, ByVal updateList As String) As Boolean
        Dim strVersionDir As String
        Dim strReportDir As String
        Dim vers() As String = updateList.Split("|"c)
        Dim i As Integer
        Dim bSuc As Boolean = True


        strReportDir = setupDir & ReportDirSL
        ' E.g. setupDir C:\W and oldVersion "2015.11" give C:\W\Version2015.11\ReportsSl\, beside
        ' the main-file backup made by UpdateWaterCost.
        strVersionDir = setupDir & "\Version" & oldVersion & ReportDirSL

        '首先移动没有的报表到Version目录下

        For i = 0 To vers.Length - 1

            ' Backups are taken for all names before any write, so the restore loop can move each
            ' one back even if the first write fails; the result of MoveFile is not checked.
            Utility.MoveFile(strReportDir & vers(i), strVersionDir & vers(i), False)
            ' Three steps per name per pass, so a list of n names adds 6n steps when all writes
            ' succeed.
            ProgBar.Increment(3)
        Next

        '不一一判断，直接copy到最新的目录下

        For i = 0 To vers.Length - 1
            ' Each name from the list is both what WriteFile is asked for and the file name in
            ' ReportsSl; the loop stops at the first failure.
            bSuc = Utility.WriteFile(vers(i), strReportDir & vers(i))
            ProgBar.Increment(3)
            If Not bSuc Then Exit For

        Next

        If Not bSuc Then
            For i = 0 To vers.Length - 1
                ' Moves back every name in the list, not only those already written, with True as
                ' the third argument as in the main restore.
                Utility.MoveFile(strVersionDir & vers(i), strReportDir & vers(i), True)
            Next
        End If

        Return bSuc
    End Function
    Private Function UpdateReportsSD(ByVal oldVersion As String, ByVal setupDir As String, ByVal updateList As String) As Boolean
        Dim strVersionDir As String
        Dim strReportDir As String
        Dim vers() As String = updateList.Split("|"c)
        Dim i As Integer
        Dim bSuc As Boolean = True


        strReportDir = setupDir & ReportDirSD
        strVersionDir = setupDir & "\Version" & oldVersion & ReportDirSD

        '首先移动没有的报表到Version目录下

        For i = 0 To vers.Length - 1

            Utility.MoveFile(strReportDir & vers(i), strVersionDir & vers(i), False)
            ProgBar.Increment(3)
        Next

        '不一一判断，直接copy到最新的目录下

        For i = 0 To vers.Length - 1
            bSuc = Utility.WriteFile(vers(i), strReportDir & vers(i))
            ProgBar.Increment(3)
            If Not bSuc Then Exit For

        Next

        If Not bSuc Then
            For i = 0 To vers.Length - 1
                Utility.MoveFile(strVersionDir & vers(i), strReportDir & vers(i), True)
            Next
        End If

        Return bSuc

    End Function
    Private Function UpdateReportsSJ(ByVal oldVersion As String, ByVal setupDir As String, ByVal updateList As String) As Boolean
        Dim strVersionDir As String
        Dim strReportDir As String
        Dim vers() As String = updateList.Split("|"c)
        Dim i As Integer
        Dim bSuc As Boolean = True


        strReportDir = setupDir & ReportDirSJ
        strVersionDir = setupDir & "\Version" & oldVersion & ReportDirSJ

        '首先移动没有的报表到Version目录下

        For i = 0 To vers.Length - 1

            Utility.MoveFile(strReportDir & vers(i), strVersionDir & vers(i), False)
            ProgBar.Increment(3)
        Next

        '不一一判断，直接copy到最新的目录下

        For i = 0 To vers.Length - 1
            bSuc = Utility.WriteFile(vers(i), strReportDir & vers(i))
            ProgBar.Increment(3)
            If Not bSuc Then Exit For

        Next

        If Not bSuc Then
            For i = 0 To vers.Length - 1
                Utility.MoveFile(strVersionDir & vers(i), strReportDir & vers(i), True)
            Next
        End If

        Return bSuc

    End Function

    ''' <summary>
    ''' Writes each name in UpdateListA into the Windows system directory; the field holds only
    ''' A.dll and no pipe, so the loop runs once.
    ''' </summary>
    Private Function UpdateA() As Boolean

        Dim strSysDir As String
        Dim vers() As String = UpdateListA.Split("|"c)
        Dim bSuc As Boolean = True
        Dim i As Integer

        ' Environment.SystemDirectory gives the full system folder path without a trailing
        ' backslash, so one is added when the path is built.
        strSysDir = System.Environment.SystemDirectory

        bSuc = True
        For i = 0 To vers.Length - 1
            bSuc = Utility.WriteFile(vers(i), strSysDir & "\" & vers(i))
            If Not bSuc Then Exit For

        Next
        ' True when every write succeeded; the first failure stops the loop and that False is
        ' returned.
        Return bSuc

    End Function

    ''' <summary>
    ''' Shows the modal ForInValidList dialog and returns its CodeRight, so a False result makes
    ''' UpdateWaterCost stop before any file is moved.
    ''' </summary>
    Private Function ShowDlgForFee() As Boolean
        '获取IDs
        Dim strIDs As String = ADLLList.H().ToString
        Dim strRate As String = ADLLList.U().ToString()

        '显示
        Dim newDlg As New ForInValidList()
        ' Ids joins the ADLLList.H and ADLLList.U results with a literal A, e.g. results 123 and 5
        ' give "123A5".
        newDlg.Ids = strIDs & "A" & strRate
        ' The same dotless version text that is later sent to ADLLList.W.
        newDlg.Version = NowVersion.Replace(".", "")
        ' ShowDialog blocks until the dialog closes, so CodeRight is read only after the user has
        ' finished with it.
        newDlg.ShowDialog()

        Return newDlg.CodeRight
    End Function

End Class

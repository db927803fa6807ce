''' <summary>
''' Editing rights of a project page, one bit per page. A page may be edited when
''' PrjModule.UserCanDo (the ABILITY of the user's row in the project's ITEMUSER table) shares a bit
''' with the page's CandoFlag; the enum name is also part of the name of the page's lock table.
''' Each bit is the one ItemUserDlg writes for the column whose caption names the page (项目, 人工,
''' 材运, …), so the rights set there open exactly those pages. The product variants (水利, 水电,
''' 水电报价) name the same page differently, so several names share a value. The owner's
''' ABILITY is Integer.MaxValue, the value of ItemAll and CanAll (the container pages).
''' </summary>
<Flags()> _
Public Enum CanDoEnum As Integer
    CanDoNon = 0

    ItemProperty = 1                     ' 项目
    ManualPrice = 2                      ' 人工
    MaterialPrice = 4                    ' 材料
    AssortPrice = 8                      ' 配合比
    MachinePrice = 16                    ' 机械
    AppendRation = 32                    ' 补定
    FetchFee = 64                        ' 取费
    Foundation = 256                     ' 建单 (建筑工程单价)
    DfsPrice = 2048                      ' 电水风
    StonePrice = 4096                    ' 砂石料
    SBDriveFee = 8192                    ' 设运
    PrjStepFoundation = 16384            ' 建筑
    PrjStepMachineFix = 32768            ' 机电
    PrjStepStllFix = 65536               ' 金结
    PrjStepTempFee = 131072              ' 施工
    PrjStepOhterFee = 262144             ' 独立
    MaterialDriveFee = 524288            ' 材运
    Setup = 1048576                      ' 安单
    Semi = 2097152                       ' 中单
    StoneStepPrice = 4194304             ' 砂单
    PrjMoneyYear = 8388608               ' 分年
    PrjMoneyFlow = 16777216              ' 资金
    PrjMovePepole = 33554432             ' 移民
    PrjAllGYS = 67108864                 ' 总概算
    ItemViewReport = 134217728           ' 报表
    envFee = 268435456                   ' 环境
    CanOMA = 536870912                   ' 征地 (施工及移民费用)

    ' 水电 (SD) names of the 分部 and 总概算 pages
    施工计算_建筑工程 = PrjStepFoundation
    施工计算_机械设备及安装工程 = PrjStepMachineFix
    施工计算_金属结构设备及安装工程 = PrjStepStllFix
    施工计算_临时工程 = PrjStepTempFee
    施工计算_环保工程 = envFee
    canFinalItme = PrjMoneyYear
    canFinalData = PrjMoneyFlow
    canFinalAll = PrjAllGYS

    ' 水电报价 (SJ / BJ) names
    buildFeeCac = PrjStepFoundation
    machineFeeCac = PrjStepMachineFix
    steelFeeCac = PrjStepStllFix
    tempFeeCac = PrjStepTempFee
    CanASP = ItemProperty
    CanVIEW = ItemViewReport
    CanOMC = ItemViewReport
    CanOMD = PrjStepOhterFee

    ItemAll = Integer.MaxValue
    CanAll = Integer.MaxValue
End Enum

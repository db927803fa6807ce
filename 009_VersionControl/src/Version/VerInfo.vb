Imports System.Data.SqlClient
Namespace Version
''' <summary>
''' VerInfo keeps one version number per schema step and one UpdateToNNNNNN batch per step.
''' UpdateVerInfo reads the stored number and runs every later batch, in order, inside one
''' transaction. To add a step, declare a constant and write its UpdateTo method. Then append the
''' call to every Case list, add a Case for the number that was newest until then, and change the
''' number written and returned at the end of UpdateVerInfo.
''' </summary>
Public Class VerInfo
    'PrjAllocate With..
    Private Const Version200606 As Integer = 200606         '06年6月25日，分配数据库版本号，前6位为版本发布日期，后2位表示当月的第几次发布
    ''' <summary>
    ''' Select Case in UpdateVerInfo matches a stored number against these constants exactly. A
    ''' stored number that falls between two constants has no Case of its own, so it ends in Case
    ''' Else with -1 and a rollback.
    ''' </summary>
    Private Const Version200611 As Integer = 200611         '200611;
    ''' <summary>
    ''' A database storing this value skips UpdateTo200701 and starts at UpdateTo200703, because
    ''' each Case lists only the steps whose numbers come after its own.
    ''' </summary>
    Private Const Version200701 As Integer = 200701         '200701;
    Private Const Version200703 As Integer = 200703
    Private Const Version200704 As Integer = 200704
    Private Const Version200706 As Integer = 200706
    Private Const Version200707 As Integer = 200707
    Private Const Version200709 As Integer = 200709
    ''' <summary>
    ''' Apart from Version200711, no constant lies between this value and Version200808. A stored
    ''' number in that range reaches Case Else and gets -1.
    ''' </summary>
    Private Const Version200710 As Integer = 200710       '200710
    ''' <summary>
    ''' Version200711 has no Case in UpdateVerInfo and no UpdateTo method, so a database storing
    ''' 200711 gets -1 and is left unchanged.
    ''' </summary>
    Private Const Version200711 As Integer = 200711
    ''' <summary>
    ''' Case Version200710 goes straight from its own number to UpdateTo200808. No Case list has a
    ''' step between UpdateTo200710 and UpdateTo200808.
    ''' </summary>
    Private Const Version200808 As Integer = 200808
    Private Const Version200809 As Integer = 200809
    Private Const Version200810 As Integer = 200810
    Private Const Version200811 As Integer = 200811
    Private Const Version200812 As Integer = 200812
    Private Const Version200813 As Integer = 200813
    ''' <summary>
    ''' Version200814 has a Case but no UpdateTo200814. A database at 200813 or 200814 runs the same
    ''' chain, starting with UpdateTo200815.
    ''' </summary>
    Private Const Version200814 As Integer = 200814
    Private Const Version200815 As Integer = 200815
    Private Const Version200816 As Integer = 200816
    Private Const Version200817 As Integer = 200817
    Private Const Version200818 As Integer = 200818
    Private Const Version200819 As Integer = 200819
    Private Const Version200820 As Integer = 200820
    Private Const Version200821 As Integer = 200821
    Private Const Version200822 As Integer = 200822
    Private Const Version200823 As Integer = 200823
    Private Const Version200824 As Integer = 200824
    Private Const Version200825 As Integer = 200825
    Private Const Version200826 As Integer = 200826
    Private Const Version200827 As Integer = 200827
    ''' <summary>
    ''' No Version200828 is declared, so a stored 200828 falls to Case Else. Case Version200827 runs
    ''' the empty UpdateTo200829 next and then goes on to UpdateTo200830.
    ''' </summary>
    Private Const Version200829 As Integer = 200829
    Private Const Version200830 As Integer = 200830
    ''' <summary>
    ''' No UpdateTo200831 exists. Case Version200831 runs the same list as Case Version200830,
    ''' starting at UpdateTo200832.
    ''' </summary>
    Private Const Version200831 As Integer = 200831
    Private Const Version200832 As Integer = 200832
    Private Const Version200833 As Integer = 200833
    Private Const Version200834 As Integer = 200834
    Private Const Version200835 As Integer = 200835
    Private Const Version200836 As Integer = 200836
    Private Const Version200837 As Integer = 200837
    Private Const Version200838 As Integer = 200838
    ''' <summary>
    ''' No Version200839 is declared, so a stored 200839 gets -1. Case Version200838 goes straight
    ''' to UpdateTo200840.
    ''' </summary>
    Private Const Version200840 As Integer = 200840
    Private Const Version200841 As Integer = 200841
    Private Const Version200842 As Integer = 200842
    Private Const Version200843 As Integer = 200843
    ''' <summary>
    ''' No UpdateTo200844 exists. Case Version200844 runs the same list as Case Version200843,
    ''' starting at UpdateTo200845.
    ''' </summary>
    Private Const Version200844 As Integer = 200844
    Private Const Version200845 As Integer = 200845
    Private Const Version200846 As Integer = 200846

    ''' <summary>
    ''' No constant lies between Version200846 and this value, so any stored number in that range
    ''' returns -1 and leaves the database as it was.
    ''' </summary>
    Private Const Version201001 As Integer = 201001
    '',Note:加工艺补偿量以后才作数据库升级，以前的直接给数据库人员，并说明原因
    Private Const Version201208 As Integer = 201208
    ''' <summary>
    ''' No Version201209 is declared. Case Version201208 runs UpdateTo201210 next, and a stored
    ''' 201209 ends in Case Else.
    ''' </summary>
    Private Const Version201210 As Integer = 201210
    ''''工地排水费修改，数据库版本提高
    Private Const Version201211 As Integer = 201211
    ''安全文明施工费的定额已经转成2级，需要改2级定额中的合计值----定额
    Private Const Version201303 As Integer = 201303 '工程量清单，让它自己管理。
    Private Const Version201412 As Integer = 201412   ''社保类修改
    Private Const Version201503 As Integer = 201503
    Private Const Version201507 As Integer = 201507 '平均工日单价

    '''''20150927修改，主要是为了社保类的改造。
    Private Const Version201510 As Integer = 201510
    Private Const Version201511 As Integer = 201511

    Private Const Version201603 As Integer = 201603 'SD务工人员，电梯调整问题
    ''' <summary>
    ''' This value goes to GET_VERSION and UPDATE_VERSION, and a positive result always writes it
    ''' back, whether the call upgraded or only reran the current scripts.
    ''' </summary>
    Private Const Version201606 As Integer = 201606

    ''' <summary>
    ''' UpdateVerInfo does not read VersionNewEst. It writes and returns Version201606 directly, so
    ''' changing this constant alone leaves the stored number and the return value unchanged.
    ''' </summary>
    Public Const VersionNewEst As Integer = Version201606 '当前表示最新版本


    ''' <summary>
    ''' Only Case Version201606 calls this, so it runs only when the stored version was already
    ''' current at the start of the call. Every such call runs these scripts again and commits, so
    ''' each script must succeed against objects it has already changed. A database raised to 201606
    ''' by a longer chain reaches these scripts on its next call, not in the same one.
    ''' </summary>
    Public Shared Sub UpdateTo20160601(ByVal tr As SqlClient.SqlTransaction)

        ' The first three keys also run inside UpdateTo201606. On a current database they run once
        ' more here, in this order.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_PR_Report_PricefeeDiff"))
        ' Here the Ration key runs straight after the PricefeeDiff key. Unlike UpdateTo201606, no
        ' drop or create comes before it, so it runs against whatever the previous call left under
        ' that name.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_PR_Report_PricefeeDiff_Ration"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_GS_SemiPrice_SelectToChange"))

        ' The key contains a space and must match the resource entry exactly, space included.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201606_AlterPR_Report_ProjPrice portPrice"))

    End Sub
    ''' <summary>
    ''' This is the last step of every upgrade chain. Its final call runs UpdateTo20160301, so a
    ''' chain from before 201603 runs UpdateTo201603, then these scripts, then the 20160301 scripts.
    ''' </summary>
    Public Shared Sub UpdateTo201606(ByVal tr As SqlClient.SqlTransaction)
        ' The four PriceMaterial keys run as separate commands: the AddMasterGive2016 alter first,
        ' then the insert, select and update keys for the same name. A failure in any of them ends
        ' the call with -1 and rolls back the whole chain.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_ALterPriceMaterial_AddMasterGive2016"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_ALterPriceMaterial_insert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_ALterPriceMaterial_select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_ALterPriceMaterial_update"))
        ' Longer chains run earlier PricefeeDiff keys before this one: the create key in
        ' UpdateTo200827, then the alter key in UpdateTo200832. Both run whenever a Case reaches
        ' them.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_PR_Report_PricefeeDiff"))
        ' Keep these three in this order. The keys name a drop, then a create, then the 20160716
        ' script of the same report object.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20131103Drop_DR_PR_Report_PricefeeDiff_Ration"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20131103_Create_PR_Report_PricefeeDiff_Ration"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_PR_Report_PricefeeDiff_Ration"))
        ' SemiPrice_SelectToChange is the last script of this step itself. The call below then
        ' runs the UpdateTo20160301 scripts on the same transaction, before UpdateVerInfo writes
        ' the version.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_GS_SemiPrice_SelectToChange"))

        '这个其实是下面 20160301升级
        UpdateTo20160301(tr)
    End Sub

    '2016升级
    Public Shared Sub UpdateTo20160301(ByVal tr As SqlClient.SqlTransaction)
        ' Only UpdateTo201606 calls this. It runs at the end of each upgrade chain but not for a
        ' database already at 201606, whose Case calls UpdateTo20160601, and that method does not
        ' call this one. This updatePriceAssort trigger key runs after the
        ' ALTER_TRIGGER_updatePriceAssort key of UpdateTo200809 whenever a chain reaches both.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160303_AlterTrriger_Update_updatePriceAssort"))
        ' This ProjPrice report alter comes after the PR_Report_ProjPrice alter key of
        ' UpdateTo200815 in chains that reach both. The ProjPrice key of UpdateTo20160601 runs
        ' only on a later call, once the stored number is already Version201606.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160303_AlterP_PR_Report_ProjPrice"))
        ' The four PriceMachineDetail keys run in the order SelectAll, SelectAll_limit,
        ' SelectAllSum, SelectAllSumLimit, each as its own command. UpdateTo201210 runs limit keys
        ' of the same family earlier in any chain from 201208 or below.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160525_PR_Report_PriceMachineDetail_SelectAll"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160525_PR_Report_PriceMachineDetail_SelectAll_limit"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160525_PR_Report_PriceMachineDetail_SelectAllSum"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160525_PR_Report_PriceMachineDetail_SelectAllSumLimit"))
    End Sub
    '2016升级
    Public Shared Sub UpdateTo201603(ByVal tr As SqlClient.SqlTransaction)
        ' The column is added first; the later steps in the chain run against the table with this
        ' column in place.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160217_AlterTable_ProjTableComparePar_AddIsendItem"))
        ' This SSL compute alter comes after the ComputSSL key of UpdateTo200836 and the
        ' SSLComputeALL key of UpdateTo200838 in chains that start at 200835 or below. It runs
        ' after the IsendItem column add above it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160301_AlterSSLCompute"))
        ' The MoneyMove trigger alter ends this step. Case Version201511 runs only this step and
        ' UpdateTo201606, so a database at 201511 gets these three scripts, then the 201606
        ' scripts, then the 20160301 scripts.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160303_AlterTrriger_Update_MoneyMove"))
    End Sub

    '2015升级
    Public Shared Sub UpdateTo201511(ByVal tr As SqlClient.SqlTransaction)
        ' The four trigger creates run as separate commands: insert, update and delete for
        ' ItemUser, then UpdateItemName. Case Version201510 starts with this step, and Case
        ' Version201511 skips it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160123_CreateTrigger_InsertItemUser"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160123_CreateTrigger_UpdateItemUser"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160123_CreateTrigger_DeleteItemUser"))
        ' In chains from 200821 or below, UpdateTo200822 has already run the PR_ItemUser procedure
        ' keys long before these trigger creates. A database at 201511 or above never runs these
        ' creates again.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160123_CreateTrigger_UpdateItemName"))
    End Sub

    ''' <summary>
    ''' This is the 201510 step: a single script.
    ''' </summary>
    Public Shared Sub UpdateTo201510(ByVal tr As SqlClient.SqlTransaction)
        ' This SD2013 key is the last MoneyFlow begin-insert key in the chain. UpdateTo200709,
        ' UpdateTo200817 and UpdateTo200846 run begin-insert keys of their own before it whenever
        ' a Case reaches them. Case Version201507 starts with this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20150921_CREATE_GS_MoneyFlow_BegineInsert_SD2013"))
    End Sub
    '截止时间，20150814 更新上次的 务工人员的修改。
    Public Shared Sub UpdateTo201507(ByVal tr As SqlClient.SqlTransaction)
        'SD2013 table 修改
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20150726_PR_Report_totalGys_SD"))

        'ProjTableComparAll 每个项目参与平均工日单价的计算的详细表，不同的标准用不同的表
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201506_Createtable_ProjTableComparShowType"))
        ' The tables are created one command at a time. A failure in any of them ends the whole
        ' call with -1, and the rollback also undoes every earlier step in the chain.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201506_Createtable_ProjTableAnalyseAll"))

        ' Once the ComparShowType and AnalyseAll creates above are done, the Compare,
        ' ComparaColsShow and ComparaPar tables follow in this order. That makes five table
        ' creates in this step after the totalGys_SD report key.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201506_Createtable_ProjTableCompare"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201506_Createtable_ProjTableComparaColsShow"))
        ' A database at 201507 skips this step. Case Version201503 is the Case with the highest
        ' stored number that still runs these creates.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201506_Createtable_ProjTableComparaPar"))

    End Sub
    ''' <summary>
    ''' This is the 201503 step. The ItemSetup alters run before the select and update scripts keyed
    ''' to the same table, and each InsertData key follows its CreateTable key. Keep each of those
    ''' pairs in this order.
    ''' </summary>
    Public Shared Sub UpdateTo201503(ByVal tr As SqlClient.SqlTransaction)

        ' The ItemName500 and Addis2014 alters run before the ITEMSETUP update and select keys,
        ' which run update first, then select. UpdateTo201001 runs its own ITEMSETUP select key
        ' before its update key.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_AlterSetup_ItemName500"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_AlterSetup_Addis2014"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_ITEM_ALTER_TABLE_ITEMSETUP_UPDATE2014"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_ITEM_ALTER_TABLE_ITEMSETUP_SELECT2014"))
        ' The ManualPer2014 create comes before its InsertData. The ManualVal2014 create and
        ' insert that follow keep the same order.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_CreateTable_ManualPer2014"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_InsertData_ManualPer2014"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_CreateTable_ManualVal2014"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_InsertData_ManualVal2014"))

        ' The FetchFeeEgTypeDic create runs before the GS_FSTree insert alter. In chains that
        ' start at 200710 or below, UpdateTo200808 has already run GS_FSTree select and update
        ' keys.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_CreatTable_FetchFeeEgTypeDic")) '创建循环计等于的字典
        '修改Gs_FSTree Insert函数，及排序等于的源码
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_Alter_GS_FSTree_Insert"))

        'SD2013
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_CreateProcedure_PrjSBDriveFee2014"))

    End Sub
    ''' <summary>
    ''' This is the 201412 step.
    ''' </summary>
    Public Shared Sub UpdateTo201412(ByVal tr As SqlClient.SqlTransaction)
        '''''''修改手动费的预制拆分,
        '''删除MainCode=GM00002
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20141220_sd2013ManualPrepare")) '预制
        '''分析的修改。
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20141220_GS_MoneyFLow_ComputeToTopEND_SD"))
    End Sub

    ''' <summary>
    ''' This is the 201303 step. It adds six ItemReport and two ItemSetUp entries, then runs the
    ''' PriceManualStandard create and its prepare script.
    ''' </summary>
    Public Shared Sub UpdateTo201303(ByVal tr As SqlClient.SqlTransaction)

        ' Each ItemReport key is its own command, so a failure in any one ends the call with -1
        ' and rolls back the whole chain, including earlier steps. Case Version201211 starts with
        ' this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemReport_AddIsPrint"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemReport_AddPageSum"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemReport_AddPageBeginID"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemReport_AddexportFilename"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemReport_AddParAdd"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemReport_AddTempDataFile"))
        ' The two ItemSetUp keys follow the ItemReport group. In longer chains the ItemSetup keys
        ' of UpdateTo200704, UpdateTo200808, UpdateTo200837 and UpdateTo201001 have all run by
        ' this point, in that order.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemSetUp_AddisShowAllReport"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemSetUp_AddCounts"))

        ' The create runs before the PrePare script keyed to the same name; keep that order.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20130303_Create_PriceManualStandard"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20130303_PrePare_PriceManualStandard"))


    End Sub

    '' 1 实现工程量清单(增加：增加一个表，插入查询更新增加，一个初始数组)
    '2 人材机格式及
    '3 取价
    '4 演示模式及连接方式：

    Public Shared Sub UpdateTo201211(ByVal tr As SqlClient.SqlTransaction)

        ' The SSL select, update and insert keys run first, one command each. In chains from
        ' 200835 or below, UpdateTo200836 ran SSLTABLE select, insert and update alters much
        ' earlier.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_SSL_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_SSL_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_SSL_insert"))
        ' NotByhand_comput and its OLD variant run as two separate commands, while each IsByhand
        ' pair below is joined into one. In chains from 200842 or below, UpdateTo200843 created
        ' the OLD NotByhand procedure before this step runs.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_GS_MoneyFinal_NotByhand_comput(SD)"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_GS_MoneyFinal_NotByhand_computOLD(SD)"))

        ' Two resource entries are joined with no separator and sent as one command. The first
        ' part must end in whitespace or a line break, or its last token runs into the first token
        ' of the second part. The two parts succeed or fail together.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_GS_MoneyFinal_ISByhand_comput(SD)") + Resource001.Items("20121109_GS_MoneyFinal_ISByhand_comput(SD02)"))
        ' The same joining rule applies to the OLD pair.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_GS_MoneyFinal_ISByhand_computOLD(SD)") + Resource001.Items("20121109_GS_MoneyFinal_ISByhand_computOLD(SD02)"))


        ' The column add runs before the select and update scripts keyed to GS_MoneyFinalPar.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_GS_MoneyFinalPar_AddCol"))
        ' These MoneyFinalPar select and update keys run after the MoneyFinalPar column add,
        ' select and update keys of UpdateTo200841 whenever a chain reaches both steps.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_GS_MoneyFinalPar_Select(SD)"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_GS_MoneyFinalPar_Update(SD)"))

    End Sub

    '' 1 实现工程量清单(增加：增加一个表，插入查询更新增加，一个初始数组)
    '2 人材机格式及
    '3 取价
    '4 演示模式及连接方式：

    Public Shared Sub UpdateTo201210(ByVal tr As SqlClient.SqlTransaction)

        '清单量编号为原要素号

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121021_Exist_PriceMachineDetail_SelectAll_Limit"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121021_Exist_PriceMachineDetail_SelectAllSumManualMaterial_Limit"))

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20120928_PR_Report_PriceMachineDetail_SelectAllSumManualMaterial_Limit"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20120928_PR_Report_PriceMachineDetail_SelectAll_Limit"))
        ' The Semi PriceDetail select runs before the plain one. UpdateTo200826 created the Semi
        ' key and UpdateTo200833 altered it, and both run before this step in chains from 200825
        ' or below.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20120928_GS_ProjRationDetail_SelectPriceDetailSemi"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20120928_GS_ProjRationDetail_SelectPriceDetail"))
        ' ProjTableFixture is the last script of this step. Case Version201208 starts with this
        ' step, and Case Version201210 skips it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121021_PR_Report_ProjTableFixture"))

    End Sub
    ''' <summary>
    ''' This is the 201208 step. The Partable create runs first, then its prepare script, then the
    ''' joined MoneyFlow text.
    ''' </summary>
    Public Shared Sub UpdateTo201208(ByVal tr As SqlClient.SqlTransaction)

        ' Case Version201001 starts with this step, so a database at 201001 runs the Partable
        ' create, its prepare script and the joined MoneyFlow text before UpdateTo201210.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20120812_Create_Partable"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20120812_Prepare_Partabledata")) '然后准备数据：
        '然后是安徽的分析。
        Dim allsql As String
        ' The four parts are joined with no separator and run as one command. Each part must end
        ' where the next can start, and a failure in any part fails the whole command.
        allsql = Resource001.Items("20120812_MoneyFlow_SD01") + Resource001.Items("20120812_MoneyFlow_SD02") + Resource001.Items("20120812_MoneyFlow_SD03") + Resource001.Items("20120812_MoneyFlow_SD04")
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, allsql) '''最后下调综合系数，建工程的时候默认为1，这是为了首层导出之后的分析报表的合法化，1.14错误，如果再新建项目，报表是选择到系数是1.14的
        '''''但是这个值是在首层里面的，不对的，
    End Sub


    ''' <summary>
    ''' From this step on, methods read their scripts from Resource001. Steps up to 200846 read from
    ''' Resource. A key has to be added to the store that its method reads.
    ''' </summary>
    Public Shared Sub UpdateTo201001(ByVal tr As SqlClient.SqlTransaction)

        ' Manual_Default_Load runs first, then the ITEMSETUP alter with its select and update
        ' keys, then five Dependfee creates, each as its own command. Case Version200846 starts
        ' with this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_GS_Manual_Default_Load"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_ALTER_TABLE_ITEMSETUP"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_ALTER_TABLE_ITEMSETUP_SELECT"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_ALTER_TABLE_ITEMSETUP_UPDATE"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_CREATE_GS_Dependfee_GetConstructManageFee"))

        ' The last four Dependfee creates run after GetConstructManageFee. None of them is joined
        ' to another key, so each passes or fails alone, and any failure is turned into -1 by the
        ' Catch in UpdateVerInfo.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_CREATE_GS_Dependfee_GetMachineBB"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_CREATE_GS_Dependfee_GetEnginerBB"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_CREATE_GS_Dependfee_GetTechFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_CREATE_GS_Dependfee_GetSeviceBB"))

    End Sub

    '这个是项目的第15次改变，是描述安徽还是北京的。
    Public Shared Sub UpdateTo200846(ByVal tr As SqlClient.SqlTransaction)
        ' Going by their keys, the ProjMoneyFlowSetUP update and select scripts that follow work
        ' on the table created here, so the create stays first. Case Version200845 starts with
        ' this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081202_Create_TABLE_ProjMoneyFlowSetUP")) '1 创建表
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081202_Create_ProjMoneyFlowSetUP_UPDATE")) '2 创建更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081202_Create_ProjMoneyFlowSetUP_SELECT")) '3 创建查询
        ' The delete-by-levels function and the two trigger alters run between the
        ' ProjMoneyFlowSetUP scripts and the begin-insert alter at the end of this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081202_Create_DeleteProjMoneyFlowByLevels(SD)")) '4 创建删除函数
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081202_ALTER_Trriger_UPDATE_Table(SD)")) '5 创建预算员过程表的更新--原表更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081202_ALTER_Trriger_UPDATE_TableYear(SD)")) '6 创建年度过程表的更新--原表更新
        ' UpdateTo201510 runs the SD2013 begin-insert key after this one in every chain that
        ' reaches this step. In longer chains, UpdateTo200709 and UpdateTo200817 run their
        ' begin-insert keys before it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081202_Alter_Gs_MoneyFlow_Begin_insert(SD)")) '7 修改初始化的数据
    End Sub

    ''' <summary>
    ''' This is the 200845 step.
    ''' </summary>
    Public Shared Sub UpdateTo200845(ByVal tr As SqlClient.SqlTransaction)
        ' This NotMoneyFlowFixture alter follows the NotMoneyFlowFixture create of UpdateTo200843.
        ' A database at 200843 or 200844 starts its chain here, so it must already hold that
        ' create.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081201_ALTER_NotMoneyFlowFixture(SD)")) '1 首层的函数更新,和 业务方法
        ' The GetZeroOrNumBack function key runs as its own command before the joined
        ' ComputeOneToFour text. In longer chains, UpdateTo200818 and UpdateTo200830 ran the
        ' GetZeroOrNum and Numback function keys earlier.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081201_ALTER_FUN_GetZeroOrNumBack")) '添加函数 GetZeroORNumBack  

        '2 已下的存储过程更新

        'Gs_MoneyFlow_ComputeOneToFour_2_SD.prc Gs_MoneyFlow_ComputeOneToTwo_2_SD.prc Gs_MoneyFlow_ComputeOneToTwo_3_SD.prc Gs_MoneyFlow_ComputeOneToTwo_SD.prc
        '2008年6月25日以后，不要调这个存储过程了，（1 分差），同时修改phone的连接方式。
        'Gs_MoneyFlow_ComputeOneToFour_3_SD,Gs_MoneyFlow_ComputeOneToTwo_4_SD,Gs_MoneyFlow_ComputeOneToTwo_3_SD,Gs_MoneyFlow_ComputeOneNew_SD,Gs_MoneyFlow_ComputeOneToFour_1_SD, Gs_MoneyFlow_ComputeAll1SD,Gs_MoneyFlow_ComputeAll1LD,Gs_MoneyFlow_ComputeAll1ID,()
        '其他线用6.24的，
        '6.24日以后
        Dim allsql As String
        ' Three ComputeOneToFour parts are joined with no separator into one command, so they pass
        ' or fail as one. The same parts appear with other keys in UpdateTo200818 and
        ' UpdateTo200830, and those steps run earlier in the chain.
        allsql = Resource.Items("20081130_Alter_GS_MoneyFlow_ComputeOneToFour_1_SD") + Resource.Items("20081130_Alter_GS_MoneyFlow_ComputeOneToFour_2_SD") + Resource.Items("20081130_Alter_GS_MoneyFlow_ComputeOneToFour_3_SD")
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, allsql)

    End Sub
    ''' <summary>
    ''' This is the 200843 step.
    ''' </summary>
    Public Shared Sub UpdateTo200843(ByVal tr As SqlClient.SqlTransaction)
        '更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081117_Alter_DFS_SELECT_Machine")) '1 机械费中不用连接方式不更新的更新---查询
        ''''2 首层的字表示4 用无法计算的方式求首层
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081130_Create_NotMoneyFlowFixture(SD)"))
        ' The PriceManulPara memo alter runs between the fixture create and the two OLD procedure
        ' commands. UpdateTo201211 later runs NotByhand and IsByhand OLD keys of its own in every
        ' chain that reaches this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081130_Alter_PriceManulPara_AddMemo(SD)"))
        '''''''存储过程
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081201_Create_GS_MoneyFinal_NotByhand_comput_OLD(SD)")) '22  不手动，不邻村投价的存储过程
        ' The SD01 and SD02 parts are joined with no separator and run as one command.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081201_Create_Gs_MoneyFinal_IsByHand_Comput_OLD(SD01)") + Resource.Items("20081201_Create_Gs_MoneyFinal_IsByHand_Comput_OLD(SD02)")) '''--29  手动的老存储过程

    End Sub
    ''' <summary>
    ''' This is the 200842 step.
    ''' </summary>
    Public Shared Sub UpdateTo200842(ByVal tr As SqlClient.SqlTransaction)

        ' This step repeats the pattern of UpdateTo200835 with other keys: NotByhand alone, then
        ' the IsByhand 01 and 02 parts as one command. UpdateTo201211 runs the same pattern again
        ' later in the chain.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080822_Alter_GS_MoneyFinal_NotByhand_comput(SD)")) '更新20 不手动的情况  
        ' The 01 and 02 parts are joined with no separator and run as one command.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080822_Alter_GS_MoneyFinal_IsByhand_comput(SD)01") + Resource.Items("20080822_Alter_GS_MoneyFinal_IsByhand_comput(SD)02")) '29 手动的更新

    End Sub
    ''' <summary>
    ''' This is the 200841 step. Each column add runs before the select and update scripts keyed to
    ''' the same table.
    ''' </summary>
    Public Shared Sub UpdateTo200841(ByVal tr As SqlClient.SqlTransaction)
        ' Case Version200840 starts with this step. The MoneyFinalPar column add runs first,
        ' before the max function and the MoneyFinalPar select and update keys.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080822_ALTER_Table_MoneyFinalPar_ADDCol")) '命令
        ' A chain runs this create only when the stored version is 200840 or lower. Once an
        ' upgrade commits, the stored number is past it, so a later call does not run it again.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080822_CREATE_MAXFunction")) '函数max

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080822_ALTER_Table_MoneyFinalPar_SELECT")) '命令

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080822_ALTER_Table_MoneyFinalPar_Update")) '命令

        ' The MoneyFinal column is added before the PrjMoneyFinal select script that follows.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080821_Alter_Table_MoneyFinal_Pars")) '添加一列
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080821_Alter_PrjMoneyFinal_SELECT(SD)")) '更新查询

        ' This is the third TotalGys_2007 key in a long chain. UpdateTo200834 runs the Create key
        ' and UpdateTo200835 runs the first ALTER key before it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080822_ALTER_TotalGys_2007")) '更新查询
    End Sub
    ''' <summary>
    ''' This is the 200840 step: the PrjMoneyFinal tree update, then the moneyYear trigger.
    ''' </summary>
    Public Shared Sub UpdateTo200840(ByVal tr As SqlClient.SqlTransaction)
        '1 首层的组织更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080821_Update_PrjMoneyFinal_(Tree)")) '更新查询
        '2 数据库连接,更新触发器
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080821_Update_moneyYear_Trriger")) '命令
    End Sub
    ''' <summary>
    ''' This is the 200838 step. The SSL table alter runs before the two SSL scripts.
    ''' </summary>
    Public Shared Sub UpdateTo200838(ByVal tr As SqlClient.SqlTransaction)
        'SSLTABLE的更新字段对应的更新,SSLCOMPUTE的
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200810_Alter_Table(SSL Price Limit)"))
        ' The StonePriceInEgineerPrice function alter runs between the SSL table alter and
        ' SSLComputeALL. Case Version200837 starts with this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200810_Alter_GS_Get_StonePriceInEgineerPrice"))
        ' SSLComputeALL follows the ComputSSL alter of UpdateTo200836 in chains from 200835 or
        ' below. UpdateTo201603 runs the AlterSSLCompute key after both.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200810_Alter_SSLComputeALL"))

    End Sub

    ''' <summary>
    ''' This is the 200837 step.
    ''' </summary>
    Public Shared Sub UpdateTo200837(ByVal tr As SqlClient.SqlTransaction)

        ' String.Format puts the name of the database that the transaction's connection is on in
        ' place of {0}. Any other brace in this script must be written as {{ or }}. Otherwise
        ' String.Format throws FormatException, the call returns -1, and the whole upgrade rolls
        ' back.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, String.Format(Resource.Items("20080910_Alter_ItemSetUp(With{0})"), tr.Connection.Database))
        ' Only the ItemSetUp key above goes through String.Format; this key and the next two are
        ' sent as stored. For example, on a connection whose Database is Demo, each {0} in that
        ' script becomes Demo, and a brace written as {{ becomes a single {.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080910_Create_ItemCompare")) ''比较表-----项目的报表要比较
        ' The DFSPar update runs after the ItemCompare create. Case Version200836 starts with this
        ' step, which makes it the shortest chain that contains the String.Format call.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080813_AlterDFSPar_Update")) ''更新语句，把各价差只除以一个
        '2 修改程序结构
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080908_ALTER_Select_Detail_Semi(SSL)")) ''选择石子

    End Sub
    ''' <summary>
    ''' This is the 200836 step. The SSLTABLE alter runs before its select, insert and update
    ''' scripts.
    ''' </summary>
    Public Shared Sub UpdateTo200836(ByVal tr As SqlClient.SqlTransaction)

        ' Case Version200835 starts with this step. UpdateTo201211 runs SSL select, update and
        ' insert keys of its own much later, in every chain that reaches this one.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080908_ALTER_SSLTABLE")) '更新石子信息

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080908_ALTER_SSLTABLE_SELECT")) '更新石子信息

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080908_ALTER_SSLTABLE_INSERT")) '更新石子信息

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080908_ALTER_SSLTABLE_UPDATE")) '更新石子信息

        ' The Price trigger alter and ComputSSL follow the four SSLTABLE scripts. UpdateTo200838
        ' then alters SSLComputeALL later in the same chain.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080908_ALTER_Price_Trigger")) '更新石子信息
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080908_ALTER_ComputSSL")) '更新石子信息 
    End Sub
    ''' <summary>
    ''' This is the 200835 step.
    ''' </summary>
    Public Shared Sub UpdateTo200835(ByVal tr As SqlClient.SqlTransaction)
        ' OtherFeeSmallorder runs first. In longer chains, UpdateTo200709 ran the Smallorder
        ' column add and the smallorder update keys long before this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080820_GS_MoneyFinal_OtherFeeSmallorder"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080820_Alter_GS_MoneyFinal_NotByhand_comput(SD)")) '--不手动
        ' The 01 and 02 parts are joined with no separator and run as one command.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080820_Alter_GS_MoneyFinal_IsByhand_comput(SD)01") + Resource.Items("20080820_Alter_GS_MoneyFinal_IsByhand_comput(SD)02")) '手动
        ' The PrjMoneyFinal select alter follows both procedure commands. UpdateTo200841 runs
        ' another PrjMoneyFinal select key later in every chain that reaches this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080820_Alter_PrjMoneyFinal_SELECT(SD)"))
        ' This ALTER key for TotalGys_2007 follows the Create key of UpdateTo200834. Case
        ' Version200834 starts at this step, so a database at 200834 must already hold that
        ' create.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080819_ALTER_TotalGys_2007")) ''用替换的SQLSERVER函数

    End Sub

    ''' <summary>
    ''' This is the 200834 step.
    ''' </summary>
    Public Shared Sub UpdateTo200834(ByVal tr As SqlClient.SqlTransaction)

        '1 修改生产商，用自己插入基价的，不用别人插入的。20元处 的小数点保留0位
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080825_ALTER_PROCEDURE_GS_StepGys_Update")) '更新
        ' The StepGys keys run as three commands in the order update, insert, select. Case
        ' Version200833 starts with this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_ALTER_PROCEDURE_GS_StepGys_Insert")) '更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080825_Alter_PROCEDURE_GS_StepGys_Select")) '更新
        '2 修改表更新的问题
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080819_Alter_ProjTable_Price"))
        ' The PrjMoneyFinalPar table alter runs before its select and update scripts.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080819_Alter_PrjMoneyFinalPar_TABLE"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080819_Alter_PrjMoneyFinalPar_SELECT")) '更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080819_Alter_PrjMoneyFinalPar_UPDATE")) '更新
        ' The totalGys_SD report key runs here. UpdateTo201507 runs another totalGys_SD key at the
        ' start of its step, later in every chain that reaches this one.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080319_PR_Report_totalGys_SD"))

        ' UpdateTo200835 and UpdateTo200841 each alter TotalGys_2007 after this create, so this
        ' step must stay ahead of both in every Case list that contains it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080819_Create_TotalGys_2007")) ''新修建一个  TotalGys  2007的用于计算3.4.5级的   

        ''2008.20更新 

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080819_Alter_PrjMoneyFinalPar_D_P"))
    End Sub
    ''' <summary>
    ''' This is the 200832 step. Every chain calls it before UpdateTo200833, even though
    ''' UpdateTo200833 is written below it.
    ''' </summary>
    Public Shared Sub UpdateTo200832(ByVal tr As SqlClient.SqlTransaction)
        '1 TABLEPRO,ADD 差价额的DIF--02
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080701_Alter_Table_ProjPrice_ADD_DiffPrice")) '更新
        ' The SelectPriceDetail alter follows the ProjPrice DiffPrice column add. In chains that
        ' reach them, UpdateTo200823 runs a SelectPriceDetail key before this one and
        ' UpdateTo201210 runs one after it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080701_Alter_GS_ProjRationDetail_SelectPriceDetail")) '更新 
        '''''''''''这个存储过程中添加了增加的列   20080430.以后的
        '2 Pr_ProjPrice表修改-----加上了个差价字段
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080701_Alter_PR_Report_PricefeeDiff")) '存储过程
    End Sub
    ''' <summary>
    ''' Its one key alters the Semi PriceDetail select that UpdateTo200826 creates. Case
    ''' Version200832 starts here, so a database at 200832 relies on that create having run in an
    ''' earlier upgrade.
    ''' </summary>
    Public Shared Sub UpdateTo200833(ByVal tr As SqlClient.SqlTransaction)
        '''机械已经取费的合并
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080701_Alter_GS_ProjRationDetail_SelectPriceDetailsemi")) '更新

    End Sub

    ''' <summary>
    ''' This is the 200830 step.
    ''' </summary>
    Public Shared Sub UpdateTo200830(ByVal tr As SqlClient.SqlTransaction)
        '1 首层的函数更新   ,更新GetZeroOrNum函数，，'更新业务需要
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080804_Alter_Function_Numback")) '更新

        '2 已下的存储过程更新

        'Gs_MoneyFlow_ComputeOneToFour_2_SD.prc Gs_MoneyFlow_ComputeOneToTwo_2_SD.prc Gs_MoneyFlow_ComputeOneToTwo_3_SD.prc Gs_MoneyFlow_ComputeOneToTwo_SD.prc ''''查询五级问题，''保存8.5日，更新需要
        '2008年6月25日以后，不要调这个存储过程了，（1 分差），同时修改phone的连接方式。
        'Gs_MoneyFlow_ComputeOneToFour_3_SD,Gs_MoneyFlow_ComputeOneToTwo_4_SD,Gs_MoneyFlow_ComputeOneToTwo_3_SD,Gs_MoneyFlow_ComputeOneNew_SD,Gs_MoneyFlow_ComputeOneToFour_1_SD, Gs_MoneyFlow_ComputeAll1SD,Gs_MoneyFlow_ComputeAll1LD,Gs_MoneyFlow_ComputeAll1ID,()
        '其他线用6.24的，，，Gs_MoneyFlow_ComputeOneToFour_1_SD,GS_MoneyFlow_ComputeOneToFour_2_SD
        '更新首层邻近地区,和，

        '6.24日以后
        Dim allsql As String = Resource.Items("20080313_GS_MoneyFLow_ComputeOneToFour_1_SD") + Resource.Items("20080314_Alter_GS_MoneyFlow_ComputeOneToFour_2_SD") + Resource.Items("20080804_Gs_MoneyFlow_onetoFour_3SD")
        ' The three parts are joined with no separator and sent as one command. The first two keys
        ' are the same as in UpdateTo200818; only the third differs.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, allsql)
    End Sub
    ''' <summary>
    ''' This step carries no scripts. Chains from before 200829 still call it, so removing the
    ''' method means removing every one of those calls as well.
    ''' </summary>
    Public Shared Sub UpdateTo200829(ByVal tr As SqlClient.SqlTransaction)

    End Sub
    ''' <summary>
    ''' This is the 200827 step: a single script.
    ''' </summary>
    Public Shared Sub UpdateTo200827(ByVal tr As SqlClient.SqlTransaction)
        ' UpdateTo200832 later alters PR_Report_PricefeeDiff, and UpdateTo201606 and
        ' UpdateTo20160601 run further PricefeeDiff keys. Case Version200826 starts with this
        ' step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080619_Create_PR_Report_PricefeeDiff")) ''【2008年6月19日】创建一个查询价格差---精确到原材料价格差，不算各机械的费用只和
    End Sub
    ''' <summary>
    ''' This is the 200826 step.
    ''' </summary>
    Public Shared Sub UpdateTo200826(ByVal tr As SqlClient.SqlTransaction)

        '增加一个极限项，最小的基价
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080610_AlterPrice_addLimitPrice")) ''添加一列。
        '增加存储过程[GS_ProjRationDetail_SelectPriceDetailSemi]
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080610_Create_GS_ProjRationDetail_SelectPriceDetailSemi")) ''添加一列。
        '更新触发器 
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080610_Alter_tr_updateProjPrice"))
    End Sub

    ''' <summary>
    ''' This is the 200825 step.
    ''' </summary>
    Public Shared Sub UpdateTo200825(ByVal tr As SqlClient.SqlTransaction)
        ' The SemiFeeWrong key, the GsFeeWrong key and the treecode trigger run as three separate
        ' commands. Case Version200824 starts with this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080509_Gs_Get_SemiFeeWrong_Fetchfee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080509_Gs_Get_GsFeeWrong_Fetchfee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080509_Triger_Alter_table_treecode(SD)"))

    End Sub
    ''' <summary>
    ''' This is the 200824 step.
    ''' </summary>
    Public Shared Sub UpdateTo200824(ByVal tr As SqlClient.SqlTransaction)
        '1 函数的更新，（迁移退伙的时候）
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_AlterTable_MoneyFinalPar(SD)")) '更新
        ' The MoneyFinalInfor select and update keys follow the MoneyFinalPar alter. In longer
        ' chains, UpdateTo200709 ran FinalInfor update and select keys after its own column add.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_GS_MoneyFinalInfor_Select(SD)")) '更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_GS_MoneyFinalInfor_Update(SD)")) '更新
        '''''建立第3个字，，用于计算余额的情况

        '2 存储过程的改造----（Gs_MoneyFinal_Compute_Before_SD.prc,Gs_MoneyFinal_IsByhand_comput(SD).prc,Gs_MoneyFinal_NotByhand_comput(SD).prc）
        ''项目业务化，修改身份。returnvalue--Text，return （Numback(), MidPar,0,numback())
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_GS_MoneyFinal_Compute_Before_SD"))
        ' IsByhand and NotByhand run here as whole scripts, one command each. UpdateTo200835,
        ' UpdateTo200842 and UpdateTo201211 later send IsByhand as two joined parts instead.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_GS_MoneyFinal_IsByhand_comput(SD)"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_GS_MoneyFinal_NotByhand_comput(SD)"))
    End Sub
    ''' <summary>
    ''' This is the 200823 step: four report scripts, run one command each.
    ''' </summary>
    Public Shared Sub UpdateTo200823(ByVal tr As SqlClient.SqlTransaction)
        'sele sy +sygysre-har  仅仅人工的相加。

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080324_GS_ProjRationDetail_SelectPriceDetail"))
        '--3级分析中的问题都是差价分析  选择级差数量为零
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080324_PR_Report_SumGlj")) ''直角坐标系 --- 添加了左连接的内容
        '''RISEDATA ,，相加机械的时候由于加入了一个  修改为直角坐标系的情况。--gs_projnum表和projnum表的相互转换，
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080324_PR_Report_SumProjPriceOnePrice")) ''有的是0，有的是123，计算出值，，用临时表赋值
        ' In chains from 200710 or below, UpdateTo200808 ran update keys for TableSumGLj, SumGlj
        ' and SumProjPriceOnePrice, so this step's keys for the same reports run after those. Case
        ' Version200822 starts with this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080324_PR_Report_TableSumGLj")) ''    点是P.MACHINEID 添加机械的村砌和工程量清单的情况。。 GS_ProjRationDetail_SelectPriceDetail'''''''以前的直角坐标核对机械和原材料的价格。。

    End Sub

    ''' <summary>
    ''' This is the 200822 step: five PR_ItemUser scripts, one command each.
    ''' </summary>
    Public Shared Sub UpdateTo200822(ByVal tr As SqlClient.SqlTransaction)
        '1 最边缘的裁剪，将直角坐标系修改为阳台的

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080322_Create_PR_ItemUser_SelectAll")) ''这个是用来代替reactcoutn的selectAll的，最近三步
        ' SelectAllAdd, Update, Delete and Insert follow SelectAll, each as its own command. Case
        ' Version200821 starts here, so a database at 200822 or above never runs these creates
        ' again.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080322_Create_PR_ItemUser_SelectAllAdd")) ''添加,为维修户代表，
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080322_Create_PR_ItemUser_Update")) ''更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080322_Create_PR_ItemUser_Delete")) ''删
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080322_Create_PR_ItemUser_Insert")) ''增加；


    End Sub
    ''' <summary>
    ''' This is the 200821 step: a single script.
    ''' </summary>
    Public Shared Sub UpdateTo200821(ByVal tr As SqlClient.SqlTransaction)
        ' Case Version200820 starts with this step; a database at 200821 skips it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080314_GS_MoneyFinal_Select_SD")) ''选择基层单位时，不合理。单元名称连接非
    End Sub
    ''' <summary>
    ''' This is the 200820 step: a single script.
    ''' </summary>
    Public Shared Sub UpdateTo200820(ByVal tr As SqlClient.SqlTransaction)
        ' Case Version200819 starts with this single RationPrice table alter.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080318_AlterTable_RationPrice")) ''outputexcelSmall的时候，生成4列，，加个
    End Sub
    ''' <summary>
    ''' This is the 200819 step: a single script.
    ''' </summary>
    Public Shared Sub UpdateTo200819(ByVal tr As SqlClient.SqlTransaction)
        ' Case Version200818 starts with this single projPrice insert key.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080314_Gs_projPrice_Insert")) ''到 下级单位取用人材机用量，每个的系数的计算问题，在线路工程里面不出现m3的情况---左下角
    End Sub
    ''' <summary>
    ''' This is the 200818 step.
    ''' </summary>
    Public Shared Sub UpdateTo200818(ByVal tr As SqlClient.SqlTransaction)
        '1 首层的函数更新   ,更新GetZeroOrNum函数，，
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080314_AlterFunction_FUN_GetZeroOrNum")) '更新

        '2 已下的存储过程更新

        'Gs_MoneyFlow_ComputeOneToFour_2_SD.prc Gs_MoneyFlow_ComputeOneToTwo_2_SD.prc Gs_MoneyFlow_ComputeOneToTwo_3_SD.prc Gs_MoneyFlow_ComputeOneToTwo_SD.prc ''''查询五级问题，''保存8.5日，更新需要
        '2008年6月25日以后，不要调这个存储过程了，（1 分差），同时修改phone的连接方式。
        'Gs_MoneyFlow_ComputeOneToFour_3_SD,Gs_MoneyFlow_ComputeOneToTwo_4_SD,Gs_MoneyFlow_ComputeOneToTwo_3_SD,Gs_MoneyFlow_ComputeOneNew_SD,Gs_MoneyFlow_ComputeOneToFour_1_SD, Gs_MoneyFlow_ComputeAll1SD,Gs_MoneyFlow_ComputeAll1LD,Gs_MoneyFlow_ComputeAll1ID,()
        '其他线用6.24的，，，Gs_MoneyFlow_ComputeOneToFour_1_SD,GS_MoneyFlow_ComputeOneToFour_2_SD
        '更新首层邻近地区,和，

        '6.24日以后
        Dim allsql As String = Resource.Items("20080313_GS_MoneyFLow_ComputeOneToFour_1_SD") + Resource.Items("20080314_Alter_GS_MoneyFlow_ComputeOneToFour_2_SD") + Resource.Items("20080313_GS_MoneyFLow_ComputeOneToFour_3_SD")
        ' The three parts are joined with no separator and run as one command. The trigger script
        ' below runs after them.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, allsql)
        '更新TABLE--MONEYYEAR的触发器，创建了运算的方法的时候。
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080314_Trriger_UPDATE_TableYear_SD"))


    End Sub
    ''' <summary>
    ''' This is the 200817 step.
    ''' </summary>
    Public Shared Sub UpdateTo200817(ByVal tr As SqlClient.SqlTransaction)

        ' TableYear_End, the PeopleMove begin-insert and the MoneyYearInfor select run before the
        ' PeopleMove delete, one command each. Case Version200816 starts with this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080313_Gs_Compute_TableYear_End_SD")) '新函数的创建  
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080313_GS_MoneyFlow_BegineInsert_SD_(PeopleMove)")) '新函数的创建  
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080313_GS_MoneyYearInfor_Select_SD_(peopleMove2)")) '新函数的创建  

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080313_Delete_PeopleMove_SD_CashFlow")) '新函数的创建  


        ' The Group select runs before the three procedure keys. UpdateTo200709 ran IsByhand and
        ' NotByhand alters earlier, and UpdateTo200824 runs its own keys for both later, in every
        ' chain that reaches this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080313_GS_MoneyFinal_Group_SELECT_SD"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("2008031_GS_MoneyFinal_IsByhand_comput_SD")) '已包括 下面 RETURN 0--正确，
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("2008031_GS_MoneyFinal_NotByhand_comput_SD"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("2008031_GS_MoneyFinal_NotByhand_Other_SD"))

        ' Compute_Before ends this step. UpdateTo200824 runs another Compute_Before key later in
        ' the chain.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080313_GS_MoneyFinal_Compute_Before_SD")) '新函数的创建  

    End Sub
    ''' <summary>
    ''' This is the 200816 step: a single script.
    ''' </summary>
    Public Shared Sub UpdateTo200816(ByVal tr As SqlClient.SqlTransaction)
        ''更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081215_Alter_GS_InsertRationDetail_Replaced")) '更新01 加工艺的替换

    End Sub
    ''' <summary>
    ''' This is the 200815 step. Databases at 200813 or 200814 both start here.
    ''' </summary>
    Public Shared Sub UpdateTo200815(ByVal tr As SqlClient.SqlTransaction)
        ''更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081020_Alter_PR_Report_ProjPrice")) '更新01
        ' The otherOuptput alter follows the ProjPrice report alter, and each runs as its own
        ' command.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081026_alter_PR_otherOuptput")) '更新01
        ' In longer chains this InsertRationDetail_Append key comes after the Append key of
        ' UpdateTo200808. UpdateTo200816 then runs the Replaced variant in the next step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081203_alter_GS_InsertRationDetail_Append")) '更新04 备注与备注分类以及排序的问题

    End Sub
    ''' <summary>
    ''' This is the 200813 step: a single script.
    ''' </summary>
    Public Shared Sub UpdateTo200813(ByVal tr As SqlClient.SqlTransaction)
        ' Case Version200812 starts with this step. A database at 200813 or 200814 skips it and
        ' starts at UpdateTo200815.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080922_Alter_PR_Report_AssortDetail_SelectALL")) '--分包取费变为2级，独立出来所需要而做的调整
    End Sub
    ''' <summary>
    ''' This is the 200812 step: a single script.
    ''' </summary>
    Public Shared Sub UpdateTo200812(ByVal tr As SqlClient.SqlTransaction)
        '程序建立一个过程
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080919_CREATE_PROCEDURE_PR_GET_ALL_Table_Paras")) '--分包取费变为2级，独立出来所需要而做的调整
    End Sub
    ''' <summary>
    ''' This is the 200811 step.
    ''' </summary>
    Public Shared Sub UpdateTo200811(ByVal tr As SqlClient.SqlTransaction)
        '第一项手动，手动的调整。
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080827_ALTER_TABLE_COLUMN_ManualParaSD")) ''修改手动参数
        ' This runs after the ManualParaSD column script above it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080827_ALTER_GS_ManualPara_Update_SD")) ''修改手动参数 

        ' The DriveFee table alter runs before the three MaterialDriveFee scripts that follow.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080827_ALTER_Table_DriveFee")) ''增加一列

        ' UpdateTo200706 ran MaterialDriveFee update, select and insert keys after its own code
        ' alter. Here the update, insert and To0 keys follow the DriveFee table alter.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080827_Alter_GS_MaterialDriveFee_update")) ''增加一列
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080827_Alter_GS_MaterialDriveFee_insert")) ''增加一列
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080827_Alter_GS_MaterialDriveFee_To0")) ''增加一列

        '第二项：MoneyYear 表名称修改问题
    End Sub

    ''' <summary>
    ''' This is the 200810 step. The procedures and views run one command each, in this order.
    ''' </summary>
    Public Shared Sub UpdateTo200810(ByVal tr As SqlClient.SqlTransaction)
        '完成的函数，

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_CREATE_PROCEDURE_PR_GET_ALL_AppendRation")) '--定额上的函数是主材定额上的，没有修改的。
        ' Each procedure and view runs as its own command. Case Version200809 starts with this
        ' step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_Create_PROCEDURE_PR_GET_ALL_Machine"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_CREATE_VIEW view_FoundationRation")) '--VIEW更新 
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_CREATE_VIEW view_FoundationRationDetail")) '--VIEW更新
        ' UpdateTo200812 runs another PR_GET_ALL_Table_Paras create key later in every chain that
        ' reaches this step, so that key runs after this one.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_CREATE_PROCEDURE_PR_GET_ALL_Table_Paras")) '--更新 ，主材定额上的。。，，，
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_CREATE_PROCEDURE_PR_GET_ALL_FetchFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_CREATE_PROCEDURE_PR_GET_ALL_OTHER_Paras_SD"))

    End Sub
    ''' <summary>
    ''' This is the 200809 step.
    ''' </summary>
    Public Shared Sub UpdateTo200809(ByVal tr As SqlClient.SqlTransaction)
        ''完期材料库。1 安徽材料期改变
        ''Creat_table_PriceMachineFirstFee-- Alter_table_PriceMachineFirstFee
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080817_Create_MachineChange_Done"))
        ' The PrepareDataNew script follows the MachineChange_Done script above it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080817_Create_MachineChange_PrepareDataNew"))

        '2 创建一机，二次，期间，帮备费可以手动修改的Creat_GS_PriceMachineFirstFee_Update,Create_GS_PriceMachineFirstFee_delete,,Create_GS_PriceMachineFirstFee_Select
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080817_Create_MachineMainUpdate"))
        ' MachineMainSelect and Machine_SelectNoused follow MachineMainUpdate. Case Version200808
        ' starts with this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080817_Create_MachineMainSelect"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080817_Create_Machine_SelectNoused"))

        '实现报表的完成的，原型化，用于修改调整材料用量，
        ''3 更新触发器 ，更新机械期间的方法 ，Alter_trigger_UpdatePriceMachineFirstFe
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080825_Alter_Machine_UpdatePriceMachineFirstFee"))

        ' The ProjTable column add runs before the two PriceAssort triggers and the AssortAmount
        ' procedure.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080825_ALTER_TABLE_ProjTable_ADD_Asortcode"))
        ' The updatePriceAssort trigger altered here is altered again by a key in
        ' UpdateTo20160301, which runs at the end of every chain that reaches this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080825_ALTER_TRIGGER_updatePriceAssort"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080825_Alter_TRIGGER_DelPriceAssort"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080825_Create_PROCEDURE_GS_Get_AssortAmount")) ''-弹出人工费

    End Sub

    ''' <summary>
    ''' This is the 200808 step, the longest single batch. Any failing script here fails the whole
    ''' upgrade.
    ''' </summary>
    Public Shared Sub UpdateTo200808(ByVal tr As SqlClient.SqlTransaction)

        '首先是修改材料价的问题
        ''Step1 插入，每个材料的插入是唯一固定的计算公式，， Delete From PricePerCalFormula,,insert into PricePerCalFormula( ,),OracleCodes
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Allways_20080805_InsertData_PricePerCalFormula")) '具体的代码
        ' Case Version200710 starts with this step. UpdateMachine_GG runs right after the
        ' PricePerCalFormula data key, and the two run as separate commands.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Allways_20080805_UpdateMachine_GG")) ''更新表Proj_Machine_prcie_Users

        '''截止到6.2上午
        '''人工的取消安徽的几个人工价差价差的，北京的人工好调。
        ''Step2 粗糙性的修改安徽的 ，2008年1月1日之后调整，。
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_Update_AssortTree_Data_CHTNZNew"))
        ' The material data insert follows the AssortTree data update. A failure in either ends
        ' the call with -1, which also undoes every schema change made earlier in this call.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080807_INSERT_Material_data"))             ''插入多个数据库------------修改的收到程序完善了的
        ''Step3 包括程序修改：Price_WriteBack里面的ComputeAll1----天怎么写的不吻合的。
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("alter_GS_Material_Select"))  '查询
        ' The alter_GS_Material_Select key above also runs in UpdateTo200706, so chains from
        ' 200704 or below send that key twice; the run here comes later.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_trigger_update_PMDFS")) '更新存储过程
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_gs_assortUpdate")) '更新存储过程 
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_Material_Insert")) '插入


        ' The PriceMaterialDFS memo column add runs before the DTree and FSTree select and update
        ' alters that follow it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Add_PriceMaterialDFS_memo"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Alter_GS_DTree_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070802_Alter_GS_FSTree_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070802_Alter_GS_FSTree_update"))
        ' The DTree update runs after the FSTree pair, not next to the DTree select.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Alter_GS_DTree_Update"))

        ''创建calculationformula未完成表
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Create_PriceMaterialDFSBaseD"))
        ' The PriceMaterialDFSBaseD update, delete, insert, select and function scripts follow the
        ' table create just above. Keep them after it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Create_PriceMaterialDFSBaseD_update")) '更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Create_PriceMaterialDFSBaseD_delete")) '更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Create_PriceMaterialDFSBaseD_insert")) '更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070802_Create_PriceMaterialDFSBaseD_select")) '更新(选择)
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Create_PriceMaterialDFSBaseD_founction")) '更新(选择)
        ''创建运输费的功能
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070802_Create_Gs_PrjDFSBaseD_ComputeAll"))

        ''创建期间的数量
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080803_CreateGS_PriceMachineFirstFee_insert")) '更新
        ' The trigger script follows the PriceMachineFirstFee insert script that comes before it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080803_Alter_trigger_UpdatePriceMachineFirstFee")) '更新，，触发器
        ' PriceComputeFault follows the PriceMachineFirstFee trigger alter. UpdateTo200809 alters
        ' that trigger again in the next step of the chain.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080803_Create_Producer_PriceComputeFault"))
        '''''选择的内容有问题--- 补充与主材，计算与补充材料同样界面不同的资源.

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080803_Alter_PriceSelect_smallorder"))

        ''所有的内容完成。
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080803_Alter_GS_ProjPrice_Update"))
        ''更新机械的选择问题---这里担心人工。：-
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080804_Alter_GS_ProjPrice_Select_forList"))

        ''程序需要添加人工的选择，，
        ''更新程序实现：
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080804_Alter_GS_InsertRationDetail_Append")) ''更新插入  ，添加主材的处理
        ' The AppendRation select alter follows the InsertRationDetail_Append alter.
        ' UpdateTo200815 runs another Append key later in every chain that reaches this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080804_Alter_GS_AppendRation_Select"))
        ''tablecopy-------------------------------


        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080804_Create_TT_UPDATE_Append_Price_detail"))
        ' The TT UPDATE trigger for Append_Price_detail comes before the new AppendRationDetail
        ' SelectAll. The insert and delete triggers for Append_Price_detail follow it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080804_create_GS_AppendRationDetail_SelectAllnew"))

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080805_Create_TT_insert_Append_Price_detail"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080805_Create_TT_del_Append_Price_detail"))
        ' The PriceRationName update trigger closes this group of trigger creates.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_CREATE_TTUPDATE_PriceRationName"))

        ''修改价差信息-----只创建item与uer可以改变的，用定价—主材料/补充材料/单价
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_AlterItemsetup"))
        ' The select and update scripts follow the Itemsetup alter above them.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_AlterItemsetup_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200808006_AlterItemsetup_Updatenew"))

        ' The PriceGysAdd alter runs after the Itemsetup group and before the report updates.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_AlterPrice_AllCol_PriceGysAdd"))
        '合一份的汇总报表，

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_Alter_GS_ProjRationDetail_SelectPriceDetailNew"))

        ' The three report updates run in the order SumProjPriceOnePrice, TableSumGLj, SumGlj.
        ' UpdateTo200823 runs its own keys for the same three reports later in the chain.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080807_UPDATE_PR_Report_SumProjPriceOnePrice"))

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080807_update_PR_Report_TableSumGLj"))

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080807_update_PR_Report_SumGlj")) ''价格分析

        ' The ColbultNumber create runs before the select and update scripts keyed to the same
        ' name.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_CREATE_ColbultNumber_MachineDetail"))  '''已完成 。新建关联关系，，，插入修改
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_ALTER_P_MachineDetail_ColbultNumberSelect"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_ALTER_P_MachineDetail_ColbultNumberUpdate"))

        ' The MachineSelectAllMachineUsed report alter follows the ColbultNumber group.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_ALTER_PR_Report_PriceMachineSelectAllMachineUsed"))

        ' The two TT Assort trigger alters end this step. UpdateTo200809 alters the PriceAssort
        ' triggers in the next step of the chain.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_ALter_TT_AssortMain_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_ALTER_TT_ASSORT_Detail_update"))


    End Sub

    Public Shared Sub UpdateTo200606(ByVal tr As SqlClient.SqlTransaction)
    End Sub

    ''' <summary>
    ''' This is the 200703 step. By their keys, the drop runs before the create of the same
    ''' function, so the create starts without an existing function of that name.
    ''' </summary>
    Public Shared Sub UpdateTo200703(ByVal tr As SqlClient.SqlTransaction)
        ' Case Version200701 starts with this step; a database at 200703 skips it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Drop_function_ChangeHight"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("CREAT_function_ChangeHight"))
        '合价保留两位小数，单位用价*量*100/100保留小数，单位保留一位

    End Sub

    ''' <summary>
    ''' This step carries no scripts. A database at 200606 still calls it first, on its way to
    ''' UpdateTo200701.
    ''' </summary>
    Public Shared Sub UpdateTo200611(ByVal tr As SqlClient.SqlTransaction)
    End Sub
    ''' <summary>
    ''' This is the 200710 step.
    ''' </summary>
    Public Shared Sub UpdateTo200710(ByVal tr As SqlClient.SqlTransaction)
        '1 建立一机费的更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_table_PriceMachineFirstFee"))
        ' This is the table alter that follows the table create; the procedures and trigger keyed
        ' to the table come after it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_table_PriceMachineFirstFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_GS_PriceMachineFirstFee_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Create_GS_PriceMachineFirstFee_delete"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Create_GS_PriceMachineFirstFee_Select"))
        ' UpdateTo200808 and UpdateTo200809 alter this trigger later in every chain that runs this
        ' step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Create_trigger_UpdatePriceMachineFirstFee"))

        '1 建立办公费的更新内容。
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_table_PriceTableComputeOfficeFee"))
        ' The select and update scripts follow the office-fee table create above them.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_PriceTableComputeOfficeFee_select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_PriceTableComputeOfficeFee_update"))

        '更新触发器
        'PricePercent语句更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ALTER_GS_Assort_SelectToPrice"))

    End Sub

    ''' <summary>
    ''' This is the 200701 step: two compute-price scripts.
    ''' </summary>
    Public Shared Sub UpdateTo200701(ByVal tr As SqlClient.SqlTransaction)

        ' The DFS compute runs before the plain machine compute. Only Case Version200606 and Case
        ' Version200611 reach this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_GS_Machine_DFS_ComputeAllPrice"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_GS_Machine_ComputeAllPrice"))

        '3 更新，，运输内容



    End Sub
    ''' <summary>
    ''' This is the 200704 step: a single script whose key reads ItemSetup200611.
    ''' </summary>
    Public Shared Sub UpdateTo200704(ByVal tr As SqlClient.SqlTransaction)
        ' Case Version200703 starts with this single key.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ItemSetup200611"))
    End Sub
    ''' <summary>
    ''' This is the 200706 step.
    ''' </summary>
    Public Shared Sub UpdateTo200706(ByVal tr As SqlClient.SqlTransaction)

        ' The MaterialDriveCode alter runs before the three MaterialDriveFee scripts that follow.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_MaterialDriveCode"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MaterialDriveFee_update")) '更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MaterialDriveFee_Select")) '更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MaterialDriveFee_Insert")) '更新


        ''程序上完成的运输费用代码没有在系统中已经完成的，有咋处理的。--trriger

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("update trigger item"))
        ' The item update trigger, the DFS insert trigger, the DFS data update and the DFS delete
        ' trigger run as four commands, in this order.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("TRIGGER insertPriceMaterialDFS"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("updatedataDFS"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("TRIGGER DelPriceMaterialDFS"))

        ''变换计算结果，馈出信息在GS_notice表中--
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("alter_GS_Material_Select"))

        ' InsertPricediff runs here. UpdateTo200707 runs Alter_insertPricediff as the last script
        ' of its step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("InsertPricediff"))

        ' The FixtureMain create and the Moneyyear delete trigger alter close this step. Case
        ' Version200704 starts with this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("CREATE_GS_MoneyYear_FixtureMain_Fix"))  ''创建首层的表

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ALTER_TRIGGER_Delete_Moneyyear"))  ''创建首层的表

    End Sub
    ''' <summary>
    ''' This is the 200707 step.
    ''' </summary>
    Public Shared Sub UpdateTo200707(ByVal tr As SqlClient.SqlTransaction)
        '放大单价保留位数后改变与放大后的改变 ----年度
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_PriceAssort_Numeric_3")) '放大后的改变 ----年度
        ' Alter_GS_DFS_selectMachine runs here and again just before the ComputeDFS group below,
        ' with the same key both times. Case Version200706 starts with this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_DFS_selectMachine")) '选择XM算法，ONE价的ALGO字段 ----年度

        ' The PriceAssort table alter runs before the GS_Assort select, insert and import scripts.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_Table_PriceAssort")) '更新单据
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_Assort_Select")) '更新单据
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_Assort_Insert")) '更新单据
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_Assort_ImportFromBase")) '更新单据
        ' The GetIsNodeForAssort function create runs after the four Assort keys and before the
        ' first ComputeAllPrice run.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_FUN_GetIsNodeForAssort")) '更新单据


        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_Gs_Assort_ComputeAllPrice")) '更新单据

        ''选择时候只需要计算选择的参数,Create_Gs_Price_seleteForlist 选择时候只需要计算选择的参数
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Create_Gs_Price_seleteForlist")) '更新单据
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_AssortDetail_Select")) '选择明细的时候，使用1
        ' UpdateTo200709 runs the SD variant of this MoneyYear insert key in the next step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MoneyYear_insert")) ''初始化工程的时候，建立newp行小数点位数保留的问题

        ''提出来的代码:GS_ComputeDFS_D;GS_ComputeDFS_F;GS_ComputeDFS_S特程序
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_DFS_selectMachine")) '这个传的值运行是价差，用 SourcetotPrice不是，不是PricefeeDiff  -----年度
        ' ComputeDFS D, F and S run in that order, after the second selectMachine run and before
        ' the second ComputeAllPrice run.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_ComputeDFS_D")) '更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_ComputeDFS_F")) '更新
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_ComputeDFS_S")) '更新

        ' Alter_Gs_Assort_ComputeAllPrice also ran earlier in this method. This second run comes
        ' after the ComputeDFS scripts.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_Gs_Assort_ComputeAllPrice")) '更新

        '添加取费后差额的改变： 增加一个函数，用于改变价信息中的PriceChange字段，更新PriceChange字段  --- 激动人心
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Create_PriceRationChange"))

        '需要更新到价，使其不改变。
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_insertPricediff"))

    End Sub
    ''' <summary>
    ''' This is the 200709 step.
    ''' </summary>
    Public Shared Sub UpdateTo200709(ByVal tr As SqlClient.SqlTransaction)
        '放大单价保留位数后改变与放大后的改变
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_UpdateUnitYuanOrP"))
        ' Case Version200707 starts with this step. UpdatePercentToZero and the SD MoneyYear
        ' insert follow the unit alter.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MoneyYear_UpdatePercentToZero(SD)"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MoneyYear_insert(SD)")) '在编辑的方式改变的时候，建立一个程序，连接的方式改变的时候，保留位数改变
        ' The column add runs before the FinalInfor update and select scripts.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Add_finalinfor_colum(SD)"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MoneyFinalInfor_Update(SD)"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MoneyFinalInfor_Select(SD)"))

        '''''建立一个存储过程到底是基层单位和全部

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Add_final_columSmallorder(SD)"))
        ' This runs after the Smallorder column add above it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MoneyFinal_Select(SD)"))
        ' The smallorder update follows the MoneyFinal select alter. UpdateTo200817,
        ' UpdateTo200824, UpdateTo200835 and UpdateTo200842 run their own keys for the IsByhand
        ' and NotByhand procedures later in the chain.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Update_GS_MoneyFinal_smallorder(SD)")) '''''每个Moneyfinal中的值，而不是insert中的值，，需要找一个更加的理由，一会儿在找。
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MoneyFinal_IsByhand_comput(SD)"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MoneyFinal_notByhand_comput(SD)")) ''查询改变之间的值，用于在查询事实上的备注

        ' Any exception from this one script is discarded, and the step goes on to the _OK script.
        ' Everywhere else in the chain, an error from any script ends the call with -1.
        Try
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_Itemsetup_totalfee_P"))
        Catch ex As Exception
        End Try

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_Itemsetup_totalfee_OK"))
        ' The allFee insert trigger is created after both totalfee keys, whether or not the _P key
        ' succeeded.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_trigger_insert_allFee"))
        ''这里直接嵌入一个代码但是实际效果可以不改，

        ''''''最后一个需要加函数的，他需要在保存价源计算库上加上，cursor	='FORWARD_ONLY_CURSOR'--异命了sd独立的计算，不影响xm的计算了。
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MoneyFlow_BegineInsert(SD)"))

    End Sub
    ''' <summary>
    ''' This runs every step after the stored version in one transaction and writes Version201606 on
    ''' success. It returns Version201606 after an upgrade, 1 when the database was already at
    ''' 201606, and -1 for an unknown version or any exception from a step. conn must be open, with
    ''' no transaction of its own.
    ''' </summary>
    Public Shared Function UpdateVerInfo(ByVal conn As SqlClient.SqlConnection) As Integer
        ' The Select or the Catch overwrites this 0 on every path that reaches the If, so the
        ' value returned is Version201606, 1 or -1.
        Dim updateVer As Integer = 0
        ' BeginTransaction runs before the Try. A closed connection, or one already in a
        ' transaction, throws to the caller instead of returning -1.
        Dim tr As SqlTransaction = conn.BeginTransaction
        ' Every step in this Try shares tr. An exception from any step jumps straight to the
        ' Catch, so the calls after it in the same Case do not run.
        Try
            ' The version is read inside the same transaction that later rewrites it.
            Dim strver As String = Resource.Items("GET_VERSION", Version201606, Version201606)
            ' Convert.ToInt32 gives 0 for Nothing, which falls to Case Else. DBNull or non-numeric
            ' text throws, which is caught and turned into -1.
            Dim curver As Integer = Convert.ToInt32(SqlHelp.ExecuteScalar(tr, CommandType.Text, strver))
            ' Each Case lists every later step in order, and the lists overlap. Adding or removing
            ' a step means editing every Case that reaches it. For example, a database at 201503
            ' runs 201507, 201510, 201511, 201603 and 201606 (which ends with 20160301); then
            ' 201606 is written and returned.
            Select Case curver

                ' This is the longest chain: every step from 200611 through 201606.
                Case Version200606
                    '这些更新应该放入一个事物里，避免执行一半的时候出异常了，
                    UpdateTo200611(tr)
                    ' After the empty UpdateTo200611, this is the first step of the longest chain
                    ' that sends any script.
                    UpdateTo200701(tr)
                    UpdateTo200703(tr)
                    UpdateTo200704(tr)
                    UpdateTo200706(tr)
                    UpdateTo200707(tr)
                    UpdateTo200709(tr)
                    UpdateTo200710(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)

                    ' Each Case other than Case Else sets a positive value like this one. A Case
                    ' that left updateVer at 0 would skip UPDATE_VERSION and roll back everything
                    ' its steps did.
                    updateVer = Version201606
                ' A stored Version200611 skips the empty UpdateTo200611 and runs 53 steps, from
                ' UpdateTo200701 through UpdateTo201606. That first call is the only difference
                ' from the list above.
                Case Version200611
                    UpdateTo200701(tr)
                    UpdateTo200703(tr)
                    UpdateTo200704(tr)
                    UpdateTo200706(tr)
                    UpdateTo200707(tr)
                    UpdateTo200709(tr)
                    UpdateTo200710(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200701 starts at UpdateTo200703, the drop-and-create pair, and
                ' runs 52 steps before Version201606 is written.
                Case Version200701
                    UpdateTo200703(tr)
                    UpdateTo200704(tr)
                    UpdateTo200706(tr)
                    UpdateTo200707(tr)
                    UpdateTo200709(tr)
                    UpdateTo200710(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200703 starts at UpdateTo200704, whose single key is
                ' ItemSetup200611, and runs 51 steps.
                Case Version200703
                    UpdateTo200704(tr)
                    UpdateTo200706(tr)
                    UpdateTo200707(tr)
                    UpdateTo200709(tr)
                    UpdateTo200710(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200704 starts at UpdateTo200706 and runs 50 steps, so it sends
                ' alter_GS_Material_Select twice: once there and once in UpdateTo200808.
                Case Version200704
                    UpdateTo200706(tr)
                    UpdateTo200707(tr)
                    UpdateTo200709(tr)
                    UpdateTo200710(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200706 starts at UpdateTo200707 and runs 49 steps. The
                ' selectMachine and ComputeAllPrice keys each run twice inside that first step.
                Case Version200706
                    UpdateTo200707(tr)
                    UpdateTo200709(tr)
                    UpdateTo200710(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200707 starts at UpdateTo200709 and runs 48 steps.
                ' UpdateTo200709 is the only step whose script exception is caught and discarded.
                Case Version200707
                    UpdateTo200709(tr)
                    UpdateTo200710(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200709 starts at UpdateTo200710, which creates the
                ' PriceMachineFirstFee table that UpdateTo200808 and UpdateTo200809 work on later.
                ' The chain runs 47 steps.
                Case Version200709
                    UpdateTo200710(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200710 jumps to UpdateTo200808, the longest batch, and runs 46
                ' steps.
                Case Version200710

                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200808 skips the long UpdateTo200808 batch, starts at
                ' UpdateTo200809 and runs 45 steps.
                Case Version200808
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200809 starts at UpdateTo200810, the procedure and view creates,
                ' and runs 44 steps.
                Case Version200809
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200810 starts at UpdateTo200811 and runs 43 steps. It gets only
                ' the PR_GET_ALL_Table_Paras key of UpdateTo200812, not the one in UpdateTo200810.
                Case Version200810
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200811 starts at UpdateTo200812 and runs 42 steps before
                ' Version201606 is written and returned.
                Case Version200811
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200812 starts at UpdateTo200813 and runs 41 steps.
                Case Version200812
                    UpdateTo200813(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200813 starts at UpdateTo200815 and runs 40 steps. The list is
                ' the same as for Case Version200814 below.
                Case Version200813
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200814 runs the same 40 steps as Version200813, starting at
                ' UpdateTo200815.
                Case Version200814
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200815 starts at UpdateTo200816, the Replaced key, and runs 39
                ' steps.
                Case Version200815
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200816 starts at UpdateTo200817 and runs 38 steps.
                Case Version200816

                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200817 starts at UpdateTo200818, which joins three
                ' ComputeOneToFour parts into one command, and runs 37 steps.
                Case Version200817

                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200818 starts at UpdateTo200819 and runs 36 steps.
                Case Version200818
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200819 starts at UpdateTo200820 and runs 35 steps.
                Case Version200819

                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200820 starts at UpdateTo200821 and runs 34 steps.
                Case Version200820
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200821 starts at UpdateTo200822, the PR_ItemUser creates, and
                ' runs 33 steps.
                Case Version200821
                    UpdateTo200822(tr)
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200822 starts at UpdateTo200823 and runs 32 steps.
                Case Version200822
                    UpdateTo200823(tr)
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200823 starts at UpdateTo200824 and runs 31 steps.
                Case Version200823
                    UpdateTo200824(tr)
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                    '此时的升级正式合并到一起反馈给客户，用客户的数据库以此为标准建立测试的部分。
                Case Version200824
                    ' A stored Version200824 starts here, at UpdateTo200825, and runs 30 steps.
                    UpdateTo200825(tr)
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200825 starts at UpdateTo200826 and runs 29 steps.
                Case Version200825
                    UpdateTo200826(tr)
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200826 starts at UpdateTo200827, the PricefeeDiff create, and
                ' runs 28 steps.
                Case Version200826
                    UpdateTo200827(tr)
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200827 starts at the empty UpdateTo200829 and runs 27 steps, 26
                ' of which send scripts.
                Case Version200827
                    UpdateTo200829(tr)
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200829 starts at UpdateTo200830 and runs 26 steps.
                Case Version200829
                    UpdateTo200830(tr)
                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)

                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version200830 starts at UpdateTo200832 and runs 25 steps. The list is
                ' the same as for Case Version200831 below.
                Case Version200830

                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' This is the same list as Case Version200830, because no UpdateTo200831 exists.
                Case Version200831

                    UpdateTo200832(tr)
                    UpdateTo200833(tr)

                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                    '此时的升级正式合并到一起反馈给客户，用客户的数据库以此为标准建立测试的部分。
                Case Version200832
                    '1 TABLEPRO,ADD 差价额的DIF--02
                    UpdateTo200833(tr)

                    ' A stored Version200832 runs UpdateTo200833 above and then these steps, 24 in
                    ' all.
                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200833 starts at UpdateTo200834, which creates TotalGys_2007,
                ' and runs 23 steps.
                Case Version200833
                    UpdateTo200834(tr)
                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200834 starts at UpdateTo200835 and runs 22 steps. Its first
                ' TotalGys_2007 key is therefore an ALTER.
                Case Version200834

                    UpdateTo200835(tr)
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200835 starts at UpdateTo200836, the SSLTABLE step, and runs 21
                ' steps.
                Case Version200835
                    UpdateTo200836(tr)
                    UpdateTo200837(tr)
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200836 starts at UpdateTo200837, the step with the String.Format
                ' key, and runs 20 steps.
                Case Version200836
                    UpdateTo200837(tr)

                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200837 starts at UpdateTo200838 and runs 19 steps.
                Case Version200837
                    UpdateTo200838(tr)
                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)

                    updateVer = Version201606


                ' A stored Version200838 starts at UpdateTo200840 and runs 18 steps.
                Case Version200838

                    UpdateTo200840(tr)
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                    '此时的升级正式合并到一起反馈给客户，用客户的数据库以此为标准建立测试的部分。
                Case Version200840
                    ' A stored Version200840 starts here, at UpdateTo200841, and runs 17 steps.
                    UpdateTo200841(tr)
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                    '此时的升级正式合并到一起反馈给客户，用客户的数据库以此为标准建立测试的部分。
                Case Version200841
                    ' A stored Version200841 starts here, at UpdateTo200842, and runs 16 steps.
                    UpdateTo200842(tr)
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                    '此时的升级正式合并到一起反馈给客户，用客户的数据库以此为标准建立测试的部分。
                Case Version200842

                    ' A stored Version200842 starts here, at UpdateTo200843, and runs 15 steps.
                    UpdateTo200843(tr)
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                    '此时的升级正式合并到一起反馈给客户，用客户的数据库以此为标准建立测试的部分。
                Case Version200843

                    ' A stored Version200843 starts here, at UpdateTo200845, and runs 14 steps.
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' This is the same list as Case Version200843, because no UpdateTo200844 exists.
                Case Version200844
                    UpdateTo200845(tr)
                    UpdateTo200846(tr)
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200845 starts at UpdateTo200846 and runs 13 steps. That is the
                ' last step that reads Resource.
                Case Version200845
                    UpdateTo200846(tr)

                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version200846 starts at UpdateTo201001, the first step that reads
                ' Resource001, and runs 12 steps.
                Case Version200846
                    UpdateTo201001(tr)
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version201001 starts at UpdateTo201208 and runs 11 steps.
                Case Version201001
                    UpdateTo201208(tr)
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version201208 starts at UpdateTo201210 and runs 10 steps.
                Case Version201208
                    UpdateTo201210(tr)

                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version201210 starts at UpdateTo201211 and runs 9 steps.
                Case Version201210
                    UpdateTo201211(tr)
                    UpdateTo201303(tr)
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version201211 starts at UpdateTo201303, the ItemReport step, and runs 8
                ' steps.
                Case Version201211
                    UpdateTo201303(tr)

                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version201303 starts at UpdateTo201412 and runs 7 steps.
                Case Version201303
                    UpdateTo201412(tr)
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606


                ' A stored Version201412 starts at UpdateTo201503 and runs 6 steps.
                Case Version201412
                    UpdateTo201503(tr)
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version201503 runs 5 steps, from UpdateTo201507 to UpdateTo201606.
                Case Version201503
                    UpdateTo201507(tr)
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version201507 starts at UpdateTo201510, a single key, and runs 4 steps.
                Case Version201507
                    UpdateTo201510(tr)
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version201510 starts at UpdateTo201511, the ItemUser triggers, and runs
                ' 3 steps.
                Case Version201510
                    UpdateTo201511(tr)
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606
                ' A stored Version201511 runs 2 steps, UpdateTo201603 and UpdateTo201606.
                Case Version201511
                    UpdateTo201603(tr)
                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' A stored Version201603 runs UpdateTo201606 alone, which ends with the
                ' UpdateTo20160301 scripts, and then Version201606 is written.
                Case Version201603

                    UpdateTo201606(tr)
                    updateVer = Version201606

                ' The database is already current. Only the 20160601 scripts run, and they run on
                ' every call.
                Case Version201606
                    UpdateTo20160601(tr)
                    ' The value 1 lets the caller tell a rerun of the current scripts from an
                    ' upgrade. It is still above zero, so UPDATE_VERSION and Commit still follow.
                    updateVer = 1
                ' This covers stored values with no Case here, including anything newer than
                ' 201606. Nothing runs, and the transaction is rolled back.
                Case Else
                    updateVer = -1
            End Select

        Catch ex As Exception
            ' The exception is not passed on. The rollback below also undoes every step that had
            ' already succeeded in this call.
            updateVer = -1
        End Try
        ' Only a positive result writes the version and commits. Both 1 and Version201606 write
        ' Version201606.
        If updateVer > 0 Then
            ' UPDATE_VERSION and Commit sit outside the Try. An exception from either goes to the
            ' caller instead of becoming -1.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_VERSION", Version201606))
            tr.Commit()
        Else
            ' The rollback undoes every script run in this call, and the stored version keeps its
            ' old value.
            tr.Rollback()
        End If
        Return updateVer
    End Function     '分配数据库的结构，这个增加一个后面增加一个数字表示版本
End Class
End Namespace

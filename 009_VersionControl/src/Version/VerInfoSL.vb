Imports System.Data.SQLClient
Namespace Version
    ''' <summary>
    ''' This class holds every schema step for the estimate database and every data step for the
    ''' foundation database, plus the two drivers that chain them. Steps are Public Shared and take
    ''' the caller's transaction, so none of them commits on its own.
    ''' </summary>
    Public Class VerInfoSL

        ''' <summary>
        ''' These are the recorded estimate versions that UpdateVerInfo can start from. Only values
        ''' with a Case there are upgraded. Gaps in the numbering, such as 200712 to 200807, are not
        ''' recognised and end as -1.
        ''' </summary>
        Private Const Version200606 As Int32 = 200606
        ''' <summary>
        ''' Each constant from here through Version200710 is a Case label in UpdateVerInfo, and its
        ''' case starts with the next step method that exists. For example, Version200704 starts at
        ''' UpdateTo200706, because no UpdateTo200705 is defined.
        ''' </summary>
        Private Const Version200611 As Int32 = 200611
        Private Const Version200701 As Int32 = 200701
        Private Const Version200703 As Int32 = 200703
        Private Const Version200704 As Int32 = 200704
        Private Const Version200705 As Int32 = 200705
        Private Const Version200706 As Int32 = 200706
        Private Const Version200707 As Int32 = 200707
        Private Const Version200708 As Int32 = 200708
        Private Const Version200709 As Int32 = 200709
        ''' <summary>
        ''' 200710 is the last 2007 value with a case. Its chain makes 44 step calls, beginning at
        ''' UpdateTo200808 and ending at UpdateTo201606.
        ''' </summary>
        Private Const Version200710 As Int32 = 200710
        ''' <summary>
        ''' Version200711 has a constant but no Case in UpdateVerInfo, so a database recording
        ''' 200711 gets -1.
        ''' </summary>
        Private Const Version200711 As Int32 = 200711


        ''' <summary>
        ''' In the 2008 series, values 200814, 200831 and 200844 have no UpdateTo method of their
        ''' own. Their cases run the same chain as the value just below them.
        ''' </summary>
        Private Const Version200808 As Int32 = 200808
        Private Const Version200809 As Int32 = 200809
        Private Const Version200810 As Int32 = 200810
        Private Const Version200811 As Int32 = 200811
        Private Const Version200812 As Int32 = 200812
        Private Const Version200813 As Int32 = 200813
        Private Const Version200814 As Int32 = 200814
        Private Const Version200815 As Int32 = 200815
        Private Const Version200816 As Int32 = 200816
        Private Const Version200817 As Int32 = 200817
        Private Const Version200818 As Int32 = 200818
        Private Const Version200819 As Int32 = 200819
        Private Const Version200820 As Int32 = 200820
        Private Const Version200821 As Int32 = 200821
        Private Const Version200822 As Int32 = 200822
        Private Const Version200823 As Int32 = 200823
        Private Const Version200824 As Int32 = 200824
        Private Const Version200825 As Int32 = 200825
        Private Const Version200826 As Int32 = 200826
        Private Const Version200827 As Int32 = 200827
        Private Const Version200828 As Int32 = 200828
        Private Const Version200829 As Int32 = 200829
        Private Const Version200830 As Int32 = 200830
        Private Const Version200831 As Int32 = 200831
        Private Const Version200832 As Int32 = 200832
        Private Const Version200833 As Int32 = 200833
        Private Const Version200834 As Int32 = 200834
        ''' <summary>
        ''' The 2008 constants run without a gap from 200808 to 200834. Above that, only 200837,
        ''' 200838, 200841, 200843, 200844, 200845 and 200846 exist. A database recording 200836,
        ''' 200839, 200840 or 200842 therefore reaches Case Else in UpdateVerInfo and gets -1.
        ''' </summary>
        Private Const Version200837 As Int32 = 200837
        Private Const Version200838 As Int32 = 200838
        Private Const Version200841 As Int32 = 200841
        Private Const Version200843 As Int32 = 200843
        Private Const Version200844 As Int32 = 200844
        Private Const Version200845 As Int32 = 200845

        ''' <summary>
        ''' 200846 is the highest 2008 value. Its case makes 13 calls, from UpdateTo201001 through
        ''' UpdateTo201606.
        ''' </summary>
        Private Const Version200846 As Int32 = 200846

        ''' <summary>
        ''' From 201001 the chain jumps straight to UpdateTo201210.
        ''' </summary>
        Private Const Version201001 As Int32 = 201001


        ''' <summary>
        ''' From here on, each constant shares its number with a step method. Its case begins with
        ''' the method that follows it in this list; for example, Version201306 begins at
        ''' UpdateTo201311 and Version201510 at UpdateTo201511.
        ''' </summary>
        Private Const Version201210 As Int32 = 201210
        Private Const Version201211 As Int32 = 201211
        Private Const Version201303 As Int32 = 201303
        Private Const Version201306 As Int32 = 201306
        Private Const Version201311 As Int32 = 201311
        Private Const Version201412 As Int32 = 201412
        Private Const Version201503 As Int32 = 201503
        Private Const Version201507 As Int32 = 201507
        Private Const Version201510 As Int32 = 201510
        Private Const Version201511 As Int32 = 201511
        ''' <summary>
        ''' A database recorded at 201603 needs just one call, UpdateTo201606. That call still runs
        ''' the six UpdateTo20160301 scripts, because UpdateTo201606 calls that method itself.
        ''' </summary>
        Private Const Version201603 As Int32 = 201603
        Private Const Version201606 As Int32 = 201606

        ''' <summary>
        ''' This is the target written by UPDATE_VERSION and the value returned after an upgrade. It
        ''' equals Version201606, which makes Case Version201606 the "already current" branch.
        ''' </summary>
        Public Const VersionNewEstSD As Int32 = 201606

        ''' <summary>
        ''' This is passed to GET_VERSION alongside VersionNewEstSD. Keep the two equal to
        ''' Version201606 unless a new step and case are added together.
        ''' </summary>
        Public Const VersionNewEst As Int32 = 201606

        ''' <summary>
        ''' These are foundation versions as stored in Options.FVer. They are strings because FVer
        ''' is compared as text in UpdateFoundation.
        ''' </summary>
        Private Const FoundationVer200701 = "200701"
        ''' <summary>
        ''' FVer values 200701, 200801 and 200804 have constants here but no case in
        ''' UpdateFoundation. A base holding one of them reaches Case Else, runs no step and keeps
        ''' the FVer it had.
        ''' </summary>
        Private Const FoundationVer200801 = "200801"
        Private Const FoundationVer200802 = "200802"
        Private Const FoundationVer200803 = "200803"
        Private Const FoundationVer200804 = "200804"
        Private Const FoundationVer200805 = "200805"
        ''' <summary>
        ''' The 200805 case and the 201001 case both start with UpdateFTo201001, so a base recorded
        ''' at either runs the same nine foundation steps in the same order.
        ''' </summary>
        Private Const FoundationVer201001 = "201001"
        ''' <summary>
        ''' A base at 201105 starts with UpdateFTo201211 and makes seven calls, so neither 20110502
        ''' nor 20110514 script of UpdateFTo201105 runs again for it.
        ''' </summary>
        Private Const FoundationVer201105 = "201105"
        Private Const FoundationVer201211 = "201211"
        Private Const FoundationVer201303 = "201303"
        Private Const FoundationVer201306 = "201306"
        Private Const FoundationVer201503 = "201503"
        ''' <summary>
        ''' A base at 201503 and a base at 201510 run the same three steps, UpdateFTo201510,
        ''' UpdateFTo201603 and UpdateFTo201606. The 201510 case differs from the 201503 case only
        ''' in its label.
        ''' </summary>
        Private Const FoundationVer201510 = "201510"
        ''' <summary>
        ''' This has the same text as FoundationVerNew, and the Select in UpdateFoundation uses
        ''' FoundationVerNew as the label for it. A base whose FVer reads 201606 therefore returns
        ''' before any foundation step runs.
        ''' </summary>
        Private Const FoundationVer201606 = "201606"
        ''' <summary>
        ''' This value is written to FVer after every foundation run that does not return early.
        ''' When a step is added, this value, the new case and the calls in every earlier case must
        ''' change together.
        ''' </summary>
        Private Const FoundationVerNew As String = "201606"

#Region " 招标版修改的 "

#Region "201606"
        ''' <summary>
        ''' This is not part of any upgrade chain. It is called only when the recorded version
        ''' already equals VersionNewEstSD, so its scripts rerun on every such call.
        ''' </summary>
        Public Shared Sub UpdateTo20160601(ByVal tr As SqlTransaction)
            ' Three of these four keys also run near the end of UpdateTo201606: the PricefeeDiff
            ' script, the PricefeeDiff_Ration script and the SemiPrice script. A database upgraded
            ' in an earlier call and then opened again runs those three a second time here.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_PR_Report_PricefeeDiff"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_PR_Report_PricefeeDiff_Ration"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_GS_SemiPrice_SelectToChange"))
            ' This is the one key here that no upgrade-chain step runs. Its text is reached only
            ' through the already-current branch of UpdateVerInfo. The key contains a space and is
            ' used exactly as written.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201606_AlterPR_Report_ProjPrice portPrice"))
        End Sub
#End Region

#Region "201606"
        ''' <summary>
        ''' This is the final step of every upgrade chain. It runs the 20160716 scripts and then the
        ''' 20160301 scripts through UpdateTo20160301.
        ''' </summary>
        Public Shared Sub UpdateTo201606(ByVal tr As SqlTransaction)
            ' AddMasterGive2016 is the first of the four PriceMaterial scripts. The insert, select
            ' and update scripts follow in that order on the same transaction, so each one is sent
            ' after the one before it has returned.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_ALterPriceMaterial_AddMasterGive2016"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_ALterPriceMaterial_insert"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_ALterPriceMaterial_select"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_ALterPriceMaterial_update"))
            ' Chains from a database recorded at 200826 or earlier have already run
            ' 20080619_Create_PR_Report_PricefeeDiff in UpdateTo200827 and
            ' 20080701_Alter_PR_Report_PricefeeDiff in UpdateTo200832 by the time this 20160716
            ' script runs.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_PR_Report_PricefeeDiff"))
            ' UpdateTo201311 runs the same drop-then-create pair. On databases recorded before
            ' 201311 the pair therefore runs twice in one transaction, and in both places the drop
            ' stays ahead of the create.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20131103Drop_DR_PR_Report_PricefeeDiff_Ration"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20131103_Create_PR_Report_PricefeeDiff_Ration"))
            '上面的可以合并一起的
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_PR_Report_PricefeeDiff_Ration"))
            ' This is the last script in this method before the 20160301 scripts. The next call,
            ' UpdateTo20160301, is reached only from here, so every chain that includes 201606
            ' also runs those six scripts.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160716_GS_SemiPrice_SelectToChange"))
            '以上都是有关半自动批调整页面
            UpdateTo20160301(tr)

        End Sub
#End Region

#Region " 20160301 "
        ''' <summary>
        ''' This is called only from UpdateTo201606, never directly from a case in UpdateVerInfo.
        ''' </summary>
        Public Shared Sub UpdateTo20160301(ByVal tr As SqlTransaction)
            ' This trigger script runs first among the six, ahead of the ProjPrice report script
            ' and the four PriceMachineDetail scripts. An exception from it skips all five.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160303_AlterTrriger_Update_updatePriceAssort"))
            ' The ProjPrice report key here follows 20081020_Alter_PR_Report_ProjPrice from
            ' UpdateTo200815 in chains from a database recorded at 200814 or earlier.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160303_AlterP_PR_Report_ProjPrice"))
            ' The four 20160525 PriceMachineDetail scripts run in this order: SelectAll,
            ' SelectAll_limit, SelectAllSum, SelectAllSumLimit. Chains from a database recorded at
            ' 201001 or earlier have already run the 20120928 SelectAll_Limit and
            ' SelectAllSumManualMaterial_Limit scripts in UpdateTo201210 by this point.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160525_PR_Report_PriceMachineDetail_SelectAll"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160525_PR_Report_PriceMachineDetail_SelectAll_limit"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160525_PR_Report_PriceMachineDetail_SelectAllSum"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160525_PR_Report_PriceMachineDetail_SelectAllSumLimit"))
        End Sub

#End Region

#Region "201603"

        ''' <summary>
        ''' In chains from a database recorded at 201503 or earlier, its one script runs after the
        ''' five 201506 table scripts of UpdateTo201507. In every chain that includes it,
        ''' UpdateTo201606 is the very next call.
        ''' </summary>
        Public Shared Sub UpdateTo201603(ByVal tr As SqlTransaction)
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160217_AlterTable_ProjTableComparePar_AddIsendItem"))
        End Sub
#End Region

#Region "201511"

        ''' <summary>
        ''' This step only creates triggers. Every statement shares tr, so a failure here rolls back
        ''' every earlier step in the same chain.
        ''' </summary>
        Public Shared Sub UpdateTo201511(ByVal tr As SqlTransaction)


            ' In chains from a database recorded at 200821 or earlier, the five 20080322 ItemUser
            ' scripts of UpdateTo200822 run long before these four 20160123 trigger scripts. A
            ' database recorded at 200822 or later gets only the triggers.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160123_CreateTrigger_InsertItemUser"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160123_CreateTrigger_UpdateItemUser"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160123_CreateTrigger_DeleteItemUser"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20160123_CreateTrigger_UpdateItemName"))
        End Sub
#End Region

#Region "201510"

        ''' <summary>
        ''' This step runs between 201507 and 201511 in every chain.
        ''' </summary>
        Public Shared Sub UpdateTo201510(ByVal tr As SqlTransaction)

            ' The two 20150828 keys with an _FD suffix come first and the 20151002 trigger script
            ' comes last. A database recorded at 201510 or later skips all three, because its case
            ' starts at UpdateTo201511 or later.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20150828_GS_MoneyYear_insert_FD"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20150828_GS_MoneyFinal_Select_FD"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20151002_ALTER_TRIGGER_Update_moneyYear"))
        End Sub
#End Region


#Region "201507"

        ''' <summary>
        ''' The five table scripts run in this fixed order within the chain's transaction.
        ''' </summary>
        Public Shared Sub UpdateTo201507(ByVal tr As SqlTransaction)
            ' No other step runs any of these five keys. A database recorded at 201507 or later
            ' skips all five, since its case starts at UpdateTo201510 or later.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201506_Createtable_ProjTableComparShowType"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201506_Createtable_ProjTableAnalyseAll"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201506_Createtable_ProjTableCompare"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201506_Createtable_ProjTableComparaColsShow"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201506_Createtable_ProjTableComparaPar"))
        End Sub
#End Region

#Region "201503"

        ''' <summary>
        ''' The ItemSetup column scripts come before the 2014 table and data scripts. Each create is
        ''' followed by its insert, so each table exists before it is filled.
        ''' </summary>
        Public Shared Sub UpdateTo201503(ByVal tr As SqlTransaction)


            ' The ItemName column script comes first among the ItemSetup scripts in this step.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_AlterSetup_ItemName500"))

            ' Addis2014 runs after ItemName500 and before the UPDATE2014 and SELECT2014 scripts.
            ' In chains from a database recorded at 200846 or earlier, these follow the four
            ' 20100611 ITEMSETUP and Manual scripts that UpdateTo201001 ran earlier in the same
            ' transaction.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_AlterSetup_Addis2014"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_ITEM_ALTER_TABLE_ITEMSETUP_UPDATE2014"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_ITEM_ALTER_TABLE_ITEMSETUP_SELECT2014"))

            ' Each table-create script runs right before its data insert.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_CreateTable_ManualPer2014"))
            ' Each data insert follows its table create directly, so within one chain the insert
            ' is always sent after the create has returned without error.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_InsertData_ManualPer2014"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_CreateTable_ManualVal2014"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_InsertData_ManualVal2014"))

            ' This estimate-side dictionary script has a foundation counterpart,
            ' F_201503_CreatTable_FetchFeeEgTypeDic in UpdateFTo201503. The two are run by
            ' different drivers: this one by UpdateVerInfo, that one by UpdateFoundation.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_CreatTable_FetchFeeEgTypeDic"))

            ' In chains from a database recorded at 200710 or earlier, this GS_FSTree insert
            ' script follows the 20070802 FSTree select and update scripts that UpdateTo200808
            ' runs.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_Alter_GS_FSTree_Insert"))

            ' The PrjSBDriveFee2014 procedure script is the last of the ten commands in this step.
            ' It comes after every table and data script above it.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201503_CreateProcedure_PrjSBDriveFee2014"))
        End Sub
#End Region


#Region "201412"

        ''' <summary>
        ''' This is the only script for 201412.
        ''' </summary>
        Public Shared Sub UpdateTo201412(ByVal tr As SqlTransaction)
            ' An exception from this single script still undoes the UpdateTo201303 and
            ' UpdateTo201306 work earlier in the chain. rtn becomes -1 and tr is rolled back, so
            ' the recorded version stays where it was.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20141220_GS_MoneyFLow_ComputeToTopEND_SL"))
        End Sub
#End Region

#Region "201311"

        ''' <summary>
        ''' The drop runs before the create so the create starts without the object, the same as in
        ''' UpdateTo201606.
        ''' </summary>
        Public Shared Sub UpdateTo201311(ByVal tr As SqlTransaction)
            ' This select script runs before the drop-and-create pair. A database recorded at
            ' 201311 or later skips the whole step, so for it the pair runs only inside
            ' UpdateTo201606.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20131103_Alter_GS_ProjRationDetail_SelectRationDetail"))

            ' The drop stays ahead of the create on the next line.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20131103Drop_DR_PR_Report_PricefeeDiff_Ration"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20131103_Create_PR_Report_PricefeeDiff_Ration"))
        End Sub
#End Region

#Region "201306"

        ''' <summary>
        ''' This step runs after 201303 and before 201311 in every chain.
        ''' </summary>
        Public Shared Sub UpdateTo201306(ByVal tr As SqlTransaction)
            ' The EngneerType column script comes first, and then the _Exist key runs before the
            ' plain FeePart key. The foundation side has a matching column key,
            ' F_20130306_ItemFetchFeeSort_AddEngneerType, run by UpdateFTo201306.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20130306_ItemFetchFeeSort_AddEngneerType"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20130306_PR_ItemFetchFee_InsertFoundation_FeePart_Exist"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20130306_PR_ItemFetchFee_InsertFoundation_FeePart"))
        End Sub
#End Region

#Region "201303"

        ''' <summary>
        ''' The ItemReport and ItemSetUp column scripts come before the PriceManualStandard create
        ''' and prepare pair.
        ''' </summary>
        Public Shared Sub UpdateTo201303(ByVal tr As SqlTransaction)
            ' Six ItemReport scripts and two ItemSetUp scripts come before the PriceManualStandard
            ' pair, ten commands in all. A database recorded at 201303 or later skips every one of
            ' them.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemReport_AddIsPrint"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemReport_AddPageSum"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemReport_AddPageBeginID"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemReport_AddexportFilename"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemReport_AddParAdd"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemReport_AddTempDataFile"))

            ' In chains from a database recorded at 201210 or earlier, these ItemSetUp keys run
            ' after the 20121109 MoneyFinalPar scripts of UpdateTo201211. They come before the
            ' 201503 ItemSetup scripts of UpdateTo201503.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemSetUp_AddisShowAllReport"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("ItemSetUp_AddCounts"))

            ' The create comes before the prepare, because the prepare script works on what the
            ' create makes.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20130303_Create_PriceManualStandard"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20130303_PrePare_PriceManualStandard"))

        End Sub
#End Region

#Region "201211"
        '20121109 修改内容时间，调试，sl,add（存储过程，视图）
        Public Shared Sub UpdateTo201211(ByVal tr As SqlTransaction)
            ' The three SSL scripts come first, then the four compute scripts, then the
            ' MoneyFinalPar column and its select and update.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_SSL_Select"))
            ' In chains from a database recorded at 200834 or earlier, these three 20121109 SSL
            ' keys follow the 20080908 SSLTABLE scripts of UpdateTo200837 and UpdateTo200838.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_SSL_Update"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_SSL_insert"))

            ' Of the four compute keys, the two NotByhand ones come before the two ISByhand ones,
            ' each plain key before its OLD key. In chains from a database recorded at 200841 or
            ' earlier, the OLD keys follow the 20081201 OLD scripts of UpdateTo200843.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_GS_MoneyFinal_NotByhand_comput(SL)"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_GS_MoneyFinal_NotByhand_computOLD(SL)"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_GS_MoneyFinal_ISByhand_comput(SL)"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_GS_MoneyFinal_ISByhand_computOLD(SL)"))

            ' The column script runs before the select and update scripts of the same table.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_GS_MoneyFinalPar_AddCol"))
            ' In chains from a database recorded at 200823 or earlier,
            ' 20080420_AlterTable_MoneyFinalPar in UpdateTo200824 has already run. The AddCol
            ' script above and these select and update scripts come after it.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_GS_MoneyFinalPar_Select(SL)"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121109_GS_MoneyFinalPar_Update(SL)"))

        End Sub
#End Region

#Region "201210"
        '201210 创投
        Public Shared Sub UpdateTo201210(ByVal tr As SqlTransaction)

            '新增加，对于PriceMachineDetail添加的限制
            '一、备注：PriceMachineDetail和ModelName关联的存储过程，创投已经添加限制
            '   20121021添加
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121021_Exist_PriceMachineDetail_SelectAll_Limit"))
            ' The two existence scripts run before the 20120928 scripts that follow in this
            ' method.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121021_Exist_PriceMachineDetail_SelectAllSumManualMaterial_Limit"))
            '二、
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20120928_PR_Report_PriceMachineDetail_SelectAllSumManualMaterial_Limit"))
            ' The two Limit report scripts are sent before the ProjRationDetail scripts, so an
            ' exception in either one means neither ProjRationDetail script nor the fixture script
            ' runs.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20120928_PR_Report_PriceMachineDetail_SelectAll_Limit"))
            ' SelectPriceDetailSemi here is the last of three Semi keys in a full chain. It comes
            ' after the 20080610 create in UpdateTo200826 and the 20080701 alter in
            ' UpdateTo200833.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20120928_GS_ProjRationDetail_SelectPriceDetailSemi"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20120928_GS_ProjRationDetail_SelectPriceDetail"))

            ' The ProjTableFixture report script closes this step. A database recorded at 201210
            ' or later skips every script in it, because its case starts at UpdateTo201211 or
            ' later.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20121021_PR_Report_ProjTableFixture"))
        End Sub

#End Region


#Region "201001"
#Region "20100820"

        ''' <summary>
        ''' This is the only step between 200846 and 201210.
        ''' </summary>
        Public Shared Sub UpdateTo201001(ByVal tr As SqlTransaction)

            ' These nine 20100611 scripts make up the whole 201001 step. The Manual default load
            ' runs first, then the three ITEMSETUP scripts, then five Dependfee creates.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_GS_Manual_Default_Load"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_ALTER_TABLE_ITEMSETUP"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_ALTER_TABLE_ITEMSETUP_SELECT"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_ALTER_TABLE_ITEMSETUP_UPDATE"))
            ' The five Dependfee scripts run in the order GetConstructManageFee, GetMachineBB,
            ' GetEnginerBB, GetTechFee, GetSeviceBB. No later step in any chain runs a Dependfee
            ' key.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_CREATE_GS_Dependfee_GetConstructManageFee"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_CREATE_GS_Dependfee_GetMachineBB"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_CREATE_GS_Dependfee_GetEnginerBB"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_CREATE_GS_Dependfee_GetTechFee"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_ITEM_CREATE_GS_Dependfee_GetSeviceBB"))
        End Sub

#End Region
#End Region

#Region "200846"
        ''' <summary>
        ''' The table create runs before the scripts named for it.
        ''' </summary>
        Public Shared Sub UpdateTo200846(ByVal tr As SqlTransaction)
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081202_Create_TABLE_ProjMoneyFlowSetUP"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081202_Create_ProjMoneyFlowSetUP_UPDATE(SL)"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081202_Create_ProjMoneyFlowSetUP_SELECT(SL)"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081202_Create_DeleteProjMoneyFlowByLevels(SL)"))
            ' In chains from a database recorded at 200816 or earlier, these two 20081202 trigger
            ' alters run after 20080313_Trriger_UPDATE_TableYear_SL from UpdateTo200817.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081202_ALTER_Trriger_UPDATE_Table(SL)"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081202_ALTER_Trriger_UPDATE_TableYear(SL)"))
            ' This is the last script of UpdateTo200846, the highest step that reads its text from
            ' Resource. From UpdateTo201001 on, every estimate step reads Resource001 instead.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081202_ALTER_GS_MoneyFlow_BegineInsert(SL)"))
        End Sub
#End Region

#Region "200845"
        ''' <summary>
        ''' The first two scripts run separately. The three-part text after them runs as one
        ''' command.
        ''' </summary>
        Public Shared Sub UpdateTo200845(ByVal tr As SqlTransaction)
            ' In chains from a database recorded at 200841 or earlier, this NotMoneyFlowFixture
            ' alter follows 20081130_Create_NotMoneyFlowFixture(SL) from UpdateTo200843. A
            ' database recorded at 200843 or 200844 runs this alter without that create in its
            ' chain.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081201_ALTER_NotMoneyFlowFixture(SL)"))
            ' In chains from a database recorded at 200829 or earlier, the GetZeroOrNumBack
            ' function script runs after 20080804_Alter_Function_Numback from UpdateTo200830.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081201_ALTER_FUN_GetZeroOrNumBack"))
            ' The three resource texts are joined with no separator and run as one command. Each
            ' part must therefore end where the next can follow directly, for example on a
            ' newline, and the three must stay in this order.
            Dim str As String = ""
            str += Resource.Items("20081130_Alter_GS_MoneyFlow_ComputeOneToFour_1_SL")
            str += Resource.Items("20081130_Alter_GS_MoneyFlow_ComputeOneToFour_2_SL")
            str += Resource.Items("20081130_Alter_GS_MoneyFlow_ComputeOneToFour_3_SL")
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, str)
        End Sub
#End Region

#Region "200843"
        ''' <summary>
        ''' This step runs between 200841 and 200845. There is no 200842 or 200844 step.
        ''' </summary>
        Public Shared Sub UpdateTo200843(ByVal tr As SqlTransaction)
            ' The four scripts run in key-date order from 20081117 to 20081201. A database
            ' recorded at 200841 begins its chain here, and one recorded at 200843 or 200844 skips
            ' the step.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081117_Alter_DFS_SELECT_Machine"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081130_Create_NotMoneyFlowFixture(SL)"))
            ' These two OLD compute creates come before the 20121109 computOLD scripts of
            ' UpdateTo201211 in every chain that includes both steps.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081201_Create_GS_MoneyFinal_NotByhand_comput_OLD(SL)"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081201_Create_Gs_MoneyFinal_IsByHand_Comput_OLD(SL)"))
        End Sub
#End Region


#Region "200841"
        ''' <summary>
        ''' This step holds the two MoneyFinal compute scripts only.
        ''' </summary>
        Public Shared Sub UpdateTo200841(ByVal tr As SqlTransaction)
            ' A database recorded at 200838 starts its chain with these two 20080822 compute
            ' scripts. One recorded at 200841 or later skips both, and the next MoneyFinal compute
            ' keys it meets are in UpdateTo201211.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080822_Alter_GS_MoneyFinal_NotByhand_comput(SL)"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080822_Alter_GS_MoneyFinal_IsByhand_comput(SL)"))

        End Sub
#End Region

#Region "200838"
        ''' <summary>
        ''' sql语句
        ''' </summary>
        ''' <param name="tr"></param>
        ''' <remarks></remarks>
        Public Shared Sub UpdateTo200838(ByVal tr As SqlTransaction)
            ' The table script runs before the SSL select, insert and update scripts, and before
            ' the compute scripts.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200810_Alter_Table(SSL Price Limit)"))
            ' The SSLTABLE select, insert and update scripts run even for a database recorded at
            ' 200837, whose chain does not include the 20080908_ALTER_SSLTABLE script of
            ' UpdateTo200837.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080908_ALTER_SSLTABLE_SELECT"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080908_ALTER_SSLTABLE_INSERT"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080908_ALTER_SSLTABLE_UPDATE"))

            ' In chains from a database recorded at 200707 or earlier, this SSLComputeALL script
            ' follows Alter_GS_SSL_computeAll(SL) from UpdateTo200708. The stone price function
            ' script after it is the last command of the step.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200810_Alter_SSLComputeALL"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200810_Alter_GS_Get_StonePriceInEgineerPrice"))


        End Sub

#End Region

#Region "200837"
        ''' <summary>
        ''' sql语句
        ''' </summary>
        ''' <param name="tr"></param>
        ''' <remarks></remarks>
        Public Shared Sub UpdateTo200837(ByVal tr As SqlTransaction)
            ' The SSL table script here is the one that UpdateTo200838 continues.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080908_ALTER_SSLTABLE"))
            ' The script text fetched by this key holds a {0} placeholder, which String.Format
            ' fills with the connected database name. Any other brace in that script must be
            ' doubled ({{ or }}), or String.Format throws FormatException and the whole upgrade
            ' returns -1.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, String.Format(Resource.Items("20080910_Alter_ItemSetUp(With{0})"), tr.Connection.Database))
            ' ItemCompare is created after the formatted ItemSetUp script, so a FormatException on
            ' the line above stops the step before this create is sent. The DFSPar update then
            ' closes the step.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080910_Create_ItemCompare"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080813_AlterDFSPar_Update"))

        End Sub
#End Region

#Region "200834"
        ''' <summary>
        ''' sql语句
        ''' </summary>
        ''' <param name="tr"></param>
        ''' <remarks></remarks>
        Public Shared Sub UpdateTo200834(ByVal tr As SqlTransaction)
            ' Update, insert and select scripts for GS_StepGys, followed by the ProjTable_Price
            ' script.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080825_ALTER_PROCEDURE_GS_StepGys_Update"))
            ' The insert key is dated 20080826 while the update and select keys are dated
            ' 20080825, yet the update runs first. The order is the call order written here, not
            ' the key dates.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_ALTER_PROCEDURE_GS_StepGys_Insert"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080825_Alter_PROCEDURE_GS_StepGys_Select"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080819_Alter_ProjTable_Price"))
            ' In chains from a database recorded at 200823 or earlier, this IsByhand compute
            ' script runs after the 20080420 one from UpdateTo200824. In every chain from 200838
            ' or earlier, it runs before the 20080822 one in UpdateTo200841.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080819_Alter_GS_MoneyFinal_IsByhand_comput(SL)"))

        End Sub
#End Region

#Region "200832"

        ''' <summary>
        ''' Every chain calls this before UpdateTo200833, though it appears after it in the file.
        ''' </summary>
        Public Shared Sub UpdateTo200832(ByVal tr As SqlTransaction)
            ' The ProjPrice column script comes first, then the SelectPriceDetail and PricefeeDiff
            ' scripts. In chains from a database recorded at 200826 or earlier, the PricefeeDiff
            ' script follows the 20080619 create from UpdateTo200827.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080701_Alter_Table_ProjPrice_ADD_DiffPrice"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080701_Alter_GS_ProjRationDetail_SelectPriceDetail"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080701_Alter_PR_Report_PricefeeDiff"))

        End Sub
#End Region

#Region "200833"

        ''' <summary>
        ''' This runs after UpdateTo200832 in every chain.
        ''' </summary>
        Public Shared Sub UpdateTo200833(ByVal tr As SqlTransaction)
            ' In chains from a database recorded at 200825 or earlier, its one script follows the
            ' 20080610 SelectPriceDetailSemi create of UpdateTo200826. In every chain it precedes
            ' the 20120928 Semi script of UpdateTo201210.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080701_Alter_GS_ProjRationDetail_SelectPriceDetailsemi"))
        End Sub
#End Region

#Region "200830"
        ''' <summary>
        ''' The function script comes before the three-part compute text, and the trigger script
        ''' comes after it.
        ''' </summary>
        Public Shared Sub UpdateTo200830(ByVal tr As SqlTransaction)
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080804_Alter_Function_Numback"))
            ' The three parts are joined with no separator into one command text, as in
            ' UpdateTo200845. Part 3 here is a different key from the one used in UpdateTo200818.
            Dim str As String = Resource.Items("20080313_GS_MoneyFLow_ComputeOneToFour_1_SL") + Resource.Items("20080314_Alter_GS_MoneyFlow_ComputeOneToFour_2_SL") + Resource.Items("20080804_Gs_MoneyFlow_onetoFour_3SL")

            ' Parts 1 and 2 are the same keys that UpdateTo200818 joins. A chain from a database
            ' recorded at 200817 or earlier therefore sends those two texts twice, each time
            ' joined to a different third part.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, str)
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080703_Alter_GS_Trriger_UpdateTable"))
        End Sub
#End Region

#Region "200829"
        ''' <summary>
        ''' Runs no script. A database at 200828 goes straight on to the 200830 scripts.
        ''' </summary>
        Public Shared Sub UpdateTo200829(ByVal tr As SqlTransaction)

        End Sub
#End Region

#Region "200828"
        ''' <summary>
        ''' One report script. A database recorded at 200827 or earlier runs it, then the empty
        ''' UpdateTo200829, then UpdateTo200830.
        ''' </summary>
        Public Shared Sub UpdateTo200828(ByVal tr As SqlTransaction)
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080624_ALTER_PR_Report_SelGLj"))
        End Sub
#End Region

#Region "200826"
        ''' <summary>
        ''' Every chain calls this before UpdateTo200827, though it appears after it in the file.
        ''' </summary>
        Public Shared Sub UpdateTo200826(ByVal tr As SqlTransaction)
            ' The LimitPrice column script comes first, then the SelectPriceDetailSemi create and
            ' the tr_updateProjPrice trigger alter. A database recorded at 200826 skips all three
            ' and starts at UpdateTo200827.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080610_AlterPrice_addLimitPrice"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080610_Create_GS_ProjRationDetail_SelectPriceDetailSemi"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080610_Alter_tr_updateProjPrice"))
        End Sub
#End Region

#Region "200827"
        ''' <summary>
        ''' This runs after UpdateTo200826 in every chain.
        ''' </summary>
        Public Shared Sub UpdateTo200827(ByVal tr As SqlTransaction)
            ' This create is the first of three PR_Report_PricefeeDiff scripts in a full chain.
            ' The 20080701 alter in UpdateTo200832 and the 20160716 script in UpdateTo201606
            ' follow it.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080619_Create_PR_Report_PricefeeDiff"))
        End Sub
#End Region

#Region "200825"
        ''' <summary>
        ''' Three 20080509 scripts: two FetchFee scripts, then the treecode trigger alter. A
        ''' database recorded at 200824 or earlier runs this step straight after UpdateTo200824.
        ''' </summary>
        Public Shared Sub UpdateTo200825(ByVal tr As SqlTransaction)
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080509_Gs_Get_SemiFeeWrong_Fetchfee"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080509_Gs_Get_GsFeeWrong_Fetchfee"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080509_Triger_Alter_table_treecode(SL)"))
        End Sub
#End Region

#Region "200824"
        ''' <summary>
        ''' The table script comes before the select, update and compute scripts.
        ''' </summary>
        Public Shared Sub UpdateTo200824(ByVal tr As SqlTransaction)
            ' Here the Compute_Before_SL script runs before the IsByhand and NotByhand compute
            ' scripts. In UpdateTo200817 the older Compute_Before_SL key runs after its IsByhand
            ' script instead.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_AlterTable_MoneyFinalPar"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_GS_MoneyFinalInfor_Select(SL)"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_GS_MoneyFinalInfor_Update(SL)"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_GS_MoneyFinal_Compute_Before_SL"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_GS_MoneyFinal_IsByhand_comput(SL)"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_GS_MoneyFinal_NotByhand_comput(SL)"))

        End Sub
#End Region

#Region "200823"
        ''' <summary>
        ''' Four 20080324 scripts, a SelectPriceDetail script and three report scripts. In chains
        ''' from a database recorded at 200710 or earlier, the three reports were already run once
        ''' under 20080807 keys in UpdateTo200808, and these run after them.
        ''' </summary>
        Public Shared Sub UpdateTo200823(ByVal tr As SqlTransaction)
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080324_GS_ProjRationDetail_SelectPriceDetail"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080324_PR_Report_SumGlj"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080324_PR_Report_SumProjPriceOnePrice"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080324_PR_Report_TableSumGLj"))
        End Sub
#End Region

#Region "200822"
        ''' <summary>
        ''' These five scripts form the ItemUser procedure set.
        ''' </summary>
        Public Shared Sub UpdateTo200822(ByVal tr As SqlTransaction)
            ' The five ItemUser scripts run in the order SelectAll, SelectAllAdd, Update, Delete,
            ' Insert. A database recorded at 200822 or later skips all five.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080322_Create_PR_ItemUser_SelectAll"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080322_Create_PR_ItemUser_SelectAllAdd"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080322_Create_PR_ItemUser_Update"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080322_Create_PR_ItemUser_Delete"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080322_Create_PR_ItemUser_Insert"))
        End Sub
#End Region

#Region "200821"
        ''' <summary>
        ''' Two scripts: a MoneyFinal select and the totalGys report. In chains from a database
        ''' recorded at 200706 or earlier, the report key follows Alter_PR_Report_totalGys_SL from
        ''' UpdateTo200707.
        ''' </summary>
        Public Shared Sub UpdateTo200821(ByVal tr As SqlTransaction)
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080314_GS_MoneyFinal_Select_SL"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080319_PR_Report_totalGys_SL"))
        End Sub
#End Region

#Region "200820"
        ''' <summary>
        ''' This step holds a single RationPrice table script.
        ''' </summary>
        Public Shared Sub UpdateTo200820(ByVal tr As SqlTransaction)
            ' This single script is the only difference between the chain of a database recorded
            ' at 200819 and that of one recorded at 200820.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080318_AlterTable_RationPrice"))

        End Sub
#End Region
#End Region

#Region "Foundation"

#Region "201606"
        ''' <summary>
        ''' This is the final foundation step in every chain, and the only one whose scripts come
        ''' from Resource001 under a 201606 key.
        ''' </summary>
        Public Shared Sub UpdateFTo201606(ByVal tr As SqlTransaction)

            ' No row check or existence test guards this script, so it is sent every time a
            ' foundation chain reaches its last step.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("201606_AddFoundationData"))

        End Sub



#End Region
#Region "201603"
        ''' <summary>
        ''' Every case of UpdateFoundation below 201603 runs this, after UpdateFTo201510.
        ''' </summary>
        Public Shared Sub UpdateFTo201603(ByVal tr As SqlTransaction)
            ' This is the third F_Alter_PRFoundationRationSelect key in a full foundation chain.
            ' It comes after the plain one in UpdateFTo201303 and the _90021 one in
            ' UpdateFTo201510.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("F_Alter_PRFoundationRationSelect_90023_90022"))
            ' The MatchColWith table script runs on every pass through this step, including the
            ' rerun from a base at 201510. Only the seed inserts below are guarded.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("FCreateTable_MatchColWith"))
            Dim inte As Integer
            ' The table must exist before this select, which is why FCreateTable_MatchColWith runs
            ' on the line above. The DataSet only serves to count rows and is disposed at the end
            ' of the Using block.
            Using ds As DataSet = SqlHelp.ExecuteDataset(tr, CommandType.Text, "select * from MatchColWith")
                ' Only the row count leaves the Using block. An exception from this select goes to
                ' UpdateFoundation's Catch, which rolls back every foundation script run so far
                ' and rethrows.
                inte = ds.Tables(0).Rows.Count
            End Using
            ' The seed scripts run only when MatchColWith has no rows. A rerun against a table
            ' that already holds rows adds no duplicates. Rows.Count is never negative, so "<= 0"
            ' means "= 0".
            If inte <= 0 Then
                ' The four seed scripts run in order, 01 to 04, as separate commands. If any of
                ' them throws, the rollback in UpdateFoundation also undoes the ones that already
                ' ran.
                SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("FINsertData_MatchColWith01"))
                SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("FINsertData_MatchColWith02"))
                SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("FINsertData_MatchColWith03"))
                SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("FINsertData_MatchColWith04"))
            End If
        End Sub
#End Region
#Region "201510"
        ''' <summary>
        ''' A base at 201510 runs this again before 201603, as well as every chain from older bases.
        ''' </summary>
        Public Shared Sub UpdateFTo201510(ByVal tr As SqlTransaction)
            ' In every chain from a base at 201211 or earlier, this _90021 script sits between the
            ' plain F_Alter_PRFoundationRationSelect of UpdateFTo201303 and the _90023_90022
            ' script of UpdateFTo201603.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("F_Alter_PRFoundationRationSelect_90021"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("F_Alter_PRFoundation500_FeeSort1"))
            ' In chains from a base at 201001 or earlier, this SJ prepare script follows whichever
            ' of the SL or SLOld prepare scripts UpdateFTo201001 picked earlier in the same
            ' transaction.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("F_Alter_PR_GljManual_Statand_Prepare_SJ"))
        End Sub

#End Region

#Region "201503"
        ''' <summary>
        ''' The FetchFeeSort column script comes first. The 2014 SB drive fee create runs before its
        ''' data insert.
        ''' </summary>
        Public Shared Sub UpdateFTo201503(ByVal tr As SqlTransaction)

            ' In chains from a base at 201303 or earlier, the EgType column script on FetchFeeSort
            ' runs after the F_20130306 EngneerType script of UpdateFTo201306.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("F_201503_Alter_tableFetchFeeSort_ADD_EgType"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("F_201503_CreatTable_FetchFeeEgTypeDic"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("F_201503_ClearDFSPars_Detailchar10"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("F_201503_CREATE_PrjSBDriveFee2014"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("F_201503_INSERTDATA_PrjSBDriveFee2014"))

        End Sub
#End Region

#Region "201306"
        ''' <summary>
        ''' This is the only foundation script for 201306.
        ''' </summary>
        Public Shared Sub UpdateFTo201306(ByVal tr As SqlTransaction)
            ' A base at 201303 begins its chain here. A base at 201306 or later skips this step.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("F_20130306_ItemFetchFeeSort_AddEngneerType"))
        End Sub
#End Region

#Region "201303"
        ''' <summary>
        ''' This step runs after UpdateFTo201211 in every chain that includes it.
        ''' </summary>
        Public Shared Sub UpdateFTo201303(ByVal tr As SqlTransaction)
            ' In chains from a base at 201105 or earlier, this script follows UpdateFTo201211, so
            ' the guarded create there, when it runs, comes before this script.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("F_Alter_PRFoundationRationSelect"))
            ' F_Update_F_KYJ runs after the select script. A base recorded at 201303 or later
            ' never reaches it, because its case starts at UpdateFTo201306 or later.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("F_Update_F_KYJ"))
        End Sub
#End Region

#Region "201211"
        ''' <summary>
        ''' This runs in chains from a base at 201105 or earlier. A base recorded at 201211 or later
        ''' skips it and goes straight on to UpdateFTo201303 or a later step.
        ''' </summary>
        Public Shared Sub UpdateFTo201211(ByVal tr As SqlTransaction)
            Dim int As Integer = 0
            ' The existence query runs inside tr, so it sees any object created earlier in the
            ' same chain.
            Using ds As DataSet = SqlHelp.ExecuteDataset(tr, CommandType.Text, Resource001.Items("F_Exist_PRFoundationRationSelect"))
                ' Only the count is kept, and the DataSet is disposed before the If below reads
                ' it.
                int = ds.Tables(0).Rows.Count()
            End Using
            ' The create script runs only when the existence query returns no rows. Rerunning this
            ' step against a base that already has the object changes nothing.
            If int <= 0 Then
                SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("F_Create_PRFoundationRationSelect"))
            End If
        End Sub
#End Region
#Region " 2011-05"

        ''' <summary>
        ''' The OnItemNewd script runs before the merge script.
        ''' </summary>
        Public Shared Sub UpdateFTo201105(ByVal tr As SqlTransaction)
            ' Both scripts run in chains from an empty FVer or from a base at 200802, 200803,
            ' 200805 or 201001. A base recorded at 201105 skips this step.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20110502_F_PR_OnItemNewd"))
            ''20110514合并数据，按照名称名称相同，料类相同，价格相同
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20110514_F_Update_table2007self_itemUpdateNo1"))

        End Sub
#End Region

#Region "201001"
#Region "20100820"
        ''' <summary>
        ''' One of two alternative scripts is chosen from the current data. The choice is made again
        ''' each time this step runs.
        ''' </summary>
        Public Shared Sub UpdateFTo201001(ByVal tr As SqlTransaction)
            ' A row whose rationsort is NULL does not satisfy "<> 5" in SQL, so such rows do not
            ' count. An empty table, or one with only rationsort 5 rows, gets the "Old" script.
            If SqlHelp.ExecuteDataset(tr, CommandType.Text, "SELECT top 1 * FROM PriceManualAppend where rationsort<>5").Tables(0).Rows.Count >= 1 Then
                ' top 1 caps the count at one, so this test asks only whether any row with a
                ' rationsort other than 5 exists.
                SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_F_PR_GljManual_Statand_Prepare_SL"))
            Else
                SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource001.Items("20100611_F_PR_GljManual_Statand_Prepare_SLOld"))
            End If
        End Sub
#End Region
#End Region

#Region "200802"
        ''' <summary>
        ''' Runs no script. An empty FVer chain starts here, so work begins with UpdateFTo200803.
        ''' </summary>
        Public Shared Sub UpdateFTo200802(ByVal tr As SqlTransaction)


        End Sub
#End Region

#Region "200803"
        ''' <summary>
        ''' This runs after UpdateFTo200802 and before UpdateFTo200805 in the chains below.
        ''' </summary>
        Public Shared Sub UpdateFTo200803(ByVal tr As SqlTransaction)
            ' This GljReplace script is the first one that actually runs for an empty FVer or a
            ' base at 200802. A base at 200803 or later skips it.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_20080319_PR_GljReplace_Update"))
        End Sub
#End Region

#Region "200804"
        Public Shared Sub UpdateFTo200804(ByVal tr As SqlTransaction)
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F200803_Update_DFS_m3ph2m3pmin"))
        End Sub
#End Region

#Region "200805"
        ''' <summary>
        ''' This is the last 2008 foundation step in every chain before UpdateFTo201001.
        ''' </summary>
        Public Shared Sub UpdateFTo200805(ByVal tr As SqlTransaction)

            ' This is the last foundation script in a chain that reads its text from Resource.
            ' Every later foundation step reads Resource001.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_20081117_Alter_OpenItems"))
        End Sub
#End Region

#Region "200819"
        ''' <summary>
        ''' Despite sitting in the Foundation region, this is an estimate step called from
        ''' UpdateVerInfo, not from UpdateFoundation.
        ''' </summary>
        Public Shared Sub UpdateTo200819(ByVal tr As SqlTransaction)
            ' This runs in chains from a database recorded at 200818 or earlier. It sits between
            ' the three-part compute text of UpdateTo200818 and the RationPrice script of
            ' UpdateTo200820.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080314_Gs_projPrice_Insert"))
        End Sub
#End Region

#Region "200818"
        ''' <summary>
        ''' This is an estimate step. The function script runs before the three-part compute text.
        ''' </summary>
        Public Shared Sub UpdateTo200818(ByVal tr As SqlTransaction)
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080314_AlterFunction_FUN_GetZeroOrNum"))
            ' The three parts are joined with no separator into one command text and run in a
            ' single ExecuteNonQuery.
            Dim str As String = Resource.Items("20080313_GS_MoneyFLow_ComputeOneToFour_1_SL") + Resource.Items("20080314_Alter_GS_MoneyFlow_ComputeOneToFour_2_SL") + Resource.Items("Alter_GS_MoneyFlow_ComputeOneToFour_3")
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, str)
        End Sub
#End Region

#Region "200817"
        ''' <summary>
        ''' This is an estimate step with five scripts run in order within the chain's transaction.
        ''' </summary>
        Public Shared Sub UpdateTo200817(ByVal tr As SqlTransaction)
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080313_Gs_Compute_TableYear_End_SL"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("2008031_GS_MoneyFinal_NotByhand_Other_SL_CREATE"))
            ' This 2008031 IsByhand compute is the earliest of five IsByhand compute keys in a
            ' full chain. The 20080420, 20080819, 20080822 and 20121109 keys follow in
            ' UpdateTo200824, UpdateTo200834, UpdateTo200841 and UpdateTo201211.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("2008031_GS_MoneyFinal_IsByhand_comput_SL"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080313_GS_MoneyFinal_Compute_Before_SL"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080313_Trriger_UPDATE_TableYear_SL"))
        End Sub
#End Region

#Region "200816"
        ''' <summary>
        ''' This is an estimate step. Its script date does not follow the step number, because order
        ''' is set only by the chains in UpdateVerInfo.
        ''' </summary>
        Public Shared Sub UpdateTo200816(ByVal tr As SqlTransaction)
            ' Replaced is the only InsertRationDetail key of its kind here. A database recorded at
            ' 200815 starts its chain with this step.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081215_Alter_GS_InsertRationDetail_Replaced"))
        End Sub
#End Region
#Region "200815"
        ''' <summary>
        ''' This is an estimate step run between 200813 and 200816. There is no 200814 step.
        ''' </summary>
        Public Shared Sub UpdateTo200815(ByVal tr As SqlTransaction)
            ' In every chain that includes this step, the ProjPrice report key is followed later
            ' in the same transaction by 20160303_AlterP_PR_Report_ProjPrice, which UpdateTo201606
            ' reaches through UpdateTo20160301.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081020_Alter_PR_Report_ProjPrice"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081026_alter_PR_otherOuptput"))

            ' In chains from a database recorded at 200710 or earlier, this 20081203 Append script
            ' follows 20080804_Alter_GS_InsertRationDetail_Append from UpdateTo200808.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081203_alter_GS_InsertRationDetail_Append"))

        End Sub
#End Region

#Region "200813"
        ''' <summary>
        ''' This is an estimate step with one script.
        ''' </summary>
        Public Shared Sub UpdateTo200813(ByVal tr As SqlTransaction)
            ' This runs in chains from a database recorded at 200812 or earlier. In those from
            ' 200706 or earlier, it follows Alter_GS_AssortDetail_Select from UpdateTo200707.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080922_Alter_PR_Report_AssortDetail_SelectALL"))
        End Sub
#End Region


#Region "200812"
        ''' <summary>
        ''' This is an estimate step with one script, run after 200811.
        ''' </summary>
        Public Shared Sub UpdateTo200812(ByVal tr As SqlTransaction)
            ' In chains from a database recorded at 200809 or earlier, this 20080919 Table_Paras
            ' key runs after the 20080826 Table_Paras key of UpdateTo200810. A database at 200810
            ' or 200811 gets only this one.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080919_CREATE_PROCEDURE_PR_GET_ALL_Table_Paras"))
        End Sub
#End Region

#Region "200811"
        ''' <summary>
        ''' The DriveFee table script comes before the three procedure scripts that follow it.
        ''' </summary>
        Public Shared Sub UpdateTo200811(ByVal tr As SqlTransaction)
            ' In chains from a database recorded at 200705 or earlier, the three 20080827
            ' MaterialDriveFee scripts follow the MaterialDriveFee scripts and
            ' Drop_3_Procedures_Above of UpdateTo200706.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080827_ALTER_Table_DriveFee"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080827_Alter_GS_MaterialDriveFee_update"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080827_Alter_GS_MaterialDriveFee_insert"))
            ' The To0 script closes the step. A database recorded at 200811 or later skips all
            ' four scripts.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080827_Alter_GS_MaterialDriveFee_To0"))

        End Sub
#End Region

#Region "200810"
        ''' <summary>
        ''' The procedure and view scripts run in this order within one transaction.
        ''' </summary>
        Public Shared Sub UpdateTo200810(ByVal tr As SqlTransaction)
            ' Two procedure scripts, two view scripts, then three more procedure scripts run in
            ' that order. A database recorded at 200809 or earlier runs them; one recorded at
            ' 200810 or later does not.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_CREATE_PROCEDURE_PR_GET_ALL_AppendRation"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_Create_PROCEDURE_PR_GET_ALL_Machine"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_CREATE_VIEW view_FoundationRation"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_CREATE_VIEW view_FoundationRationDetail"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_CREATE_PROCEDURE_PR_GET_ALL_Table_Paras"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_CREATE_PROCEDURE_PR_GET_ALL_FetchFee"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080826_CREATE_PROCEDURE_PR_GET_ALL_OTHER_Paras_SL"))
        End Sub
#End Region

#Region "200809"
        ''' <summary>
        ''' The MachineChange, MachineMain and Machine scripts come first, then the ProjTable
        ''' column, then the triggers and procedure.
        ''' </summary>
        Public Shared Sub UpdateTo200809(ByVal tr As SqlTransaction)
            ' The step sends ten commands in the groups described above. A database recorded at
            ' 200809 or later skips all ten.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080817_Create_MachineChange_Done"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080817_Create_MachineChange_PrepareDataNew"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080817_Create_MachineMainUpdate"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080817_Create_MachineMainSelect"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080817_Create_Machine_SelectNoused"))
            ' In chains from a database recorded at 200709 or earlier, this script follows the
            ' PriceMachineFirstFee scripts of UpdateTo200710 and UpdateTo200808. A database at
            ' 200710 gets only the UpdateTo200808 ones before it.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080825_Alter_Machine_UpdatePriceMachineFirstFee"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080825_ALTER_TABLE_ProjTable_ADD_Asortcode"))

            ' In chains from a database recorded at 200808 or earlier, this updatePriceAssort
            ' trigger script is later followed by 20160303_AlterTrriger_Update_updatePriceAssort,
            ' which every chain reaches through UpdateTo201606.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080825_ALTER_TRIGGER_updatePriceAssort"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080825_Alter_TRIGGER_DelPriceAssort"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080825_Create_PROCEDURE_GS_Get_AssortAmount"))
        End Sub
#End Region

#Region "200808"
        ''' <summary>
        ''' This is the first step after 200710 in every chain that reaches it. There is no step
        ''' from 200711 to 200807.
        ''' </summary>
        Public Shared Sub UpdateTo200808(ByVal tr As SqlTransaction)
            ' At 47 commands this is the largest step. The two Allways_20080805 scripts open it,
            ' and a database recorded at 200808 or later skips all of them.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Allways_20080805_InsertData_PricePerCalFormula"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Allways_20080805_UpdateMachine_GG"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_Update_AssortTree_Data_CHTNZNew"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080807_INSERT_Material_data"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("alter_GS_Material_Select"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_trigger_update_PMDFS"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_gs_assortUpdate"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_Material_Insert"))

            ' These 20070801 and 20070802 keys are reached only through UpdateTo200808. A database
            ' recorded at 200709 or 200710 still runs them, even though their dates are older than
            ' its recorded version.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Add_PriceMaterialDFS_memo"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Alter_GS_DTree_Select"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070802_Alter_GS_FSTree_Select"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070802_Alter_GS_FSTree_update"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Alter_GS_DTree_Update"))
            ' The PriceMaterialDFSBaseD table script comes before its update, delete, insert,
            ' select and founction scripts, which follow it in that order.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Create_PriceMaterialDFSBaseD"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Create_PriceMaterialDFSBaseD_update"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Create_PriceMaterialDFSBaseD_delete"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Create_PriceMaterialDFSBaseD_insert"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070802_Create_PriceMaterialDFSBaseD_select"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070801_Create_PriceMaterialDFSBaseD_founction"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20070802_Create_Gs_PrjDFSBaseD_ComputeAll"))
            ' In chains from a database recorded at 200709 or earlier, this insert script runs
            ' after the six PriceMachineFirstFee scripts of UpdateTo200710. A database at 200710
            ' runs it without them in its chain.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080803_CreateGS_PriceMachineFirstFee_insert"))

            ' This trigger alter follows Create_trigger_UpdatePriceMachineFirstFee from
            ' UpdateTo200710 in chains from a database recorded at 200709 or earlier.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080803_Alter_trigger_UpdatePriceMachineFirstFee"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080803_Create_Producer_PriceComputeFault"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080803_Alter_PriceSelect_smallorder"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080803_Alter_GS_ProjPrice_Update"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080804_Alter_GS_ProjPrice_Select_forList"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080804_Alter_GS_InsertRationDetail_Append"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080804_Alter_GS_AppendRation_Select"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080804_Create_TT_UPDATE_Append_Price_detail"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080804_create_GS_AppendRationDetail_SelectAllnew"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080805_Create_TT_insert_Append_Price_detail"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080805_Create_TT_del_Append_Price_detail"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_CREATE_TTUPDATE_PriceRationName"))

            ' In chains from a database recorded at 200710 or earlier, these four column scripts
            ' run before the formatted 20080910 ItemSetUp script of UpdateTo200837. This includes
            ' the key spelled 200808006_AlterItemsetup_Updatenew.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_AlterItemsetup"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_AlterItemsetup_Select"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200808006_AlterItemsetup_Updatenew"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_AlterPrice_AllCol_PriceGysAdd"))

            ' SelectPriceDetailNew is the first of four SelectPriceDetail keys in a full chain.
            ' The 20080324, 20080701 and 20120928 keys follow in UpdateTo200823, UpdateTo200832
            ' and UpdateTo201210.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_Alter_GS_ProjRationDetail_SelectPriceDetailNew"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080807_UPDATE_PR_Report_SumProjPriceOnePrice"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080807_update_PR_Report_TableSumGLj"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080807_update_PR_Report_SumGlj"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_CREATE_ColbultNumber_MachineDetail"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_ALTER_P_MachineDetail_ColbultNumberSelect"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_ALTER_P_MachineDetail_ColbultNumberUpdate"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_ALTER_PR_Report_PriceMachineSelectAllMachineUsed"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_ALter_TT_AssortMain_Update"))

            ' The AssortMain and ASSORT_Detail trigger scripts end the step. In the same chains,
            ' the assort trigger scripts of UpdateTo200809 come next.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080806_ALTER_TT_ASSORT_Detail_update"))

        End Sub
#End Region

#Region "200710"
        ''' <summary>
        ''' Each table-create script runs before its alter and procedure scripts.
        ''' </summary>
        Public Shared Sub UpdateTo200710(ByVal tr As SqlTransaction)
            '20090615增加
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_table_PriceMachineFirstFee"))
            ' This alter follows the create of the same table on the line above.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_table_PriceMachineFirstFee"))
            ' The step sends 11 commands in two groups: six PriceMachineFirstFee scripts, then
            ' five PriceTableComputeOfficeFee and lookup scripts. A database recorded at 200710
            ' skips them all.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_GS_PriceMachineFirstFee_Update"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Create_GS_PriceMachineFirstFee_delete"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Create_GS_PriceMachineFirstFee_Select"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Create_trigger_UpdatePriceMachineFirstFee"))
            '20090625增加
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_table_PriceTableComputeOfficeFee"))
            ' The OfficeFee select and update scripts follow their table script directly. No later
            ' step runs a key with that name.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_PriceTableComputeOfficeFee_select"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_PriceTableComputeOfficeFee_update"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("alter_GS_Material_Select_For_InsertDialog"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ALTER_GS_Assort_SelectToPrice"))

        End Sub
#End Region
#Region "200611"
        ''' <summary>
        ''' Runs no script. A database at 200606 goes straight on to UpdateTo200701.
        ''' </summary>
        Public Shared Sub UpdateTo200611(ByVal tr As SqlTransaction)

        End Sub
#End Region
#Region "200701"
        ''' <summary>
        ''' The two machine price scripts run in this order.
        ''' </summary>
        Public Shared Sub UpdateTo200701(ByVal tr As SqlTransaction)
            ' The DFS machine compute runs before the plain machine compute. For a database
            ' recorded at 200606 or 200611, this step is the first one in its chain that sends any
            ' script.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_GS_Machine_DFS_ComputeAllPrice"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_GS_Machine_ComputeAllPrice"))

        End Sub
#End Region
#Region "200703"
        ''' <summary>
        ''' The drop runs before the create of the same function.
        ''' </summary>
        Public Shared Sub UpdateTo200703(ByVal tr As SqlTransaction)
            ' Nothing in this step catches an exception from either script. A failure ends the
            ' chain, UpdateVerInfo returns -1, and the database keeps its recorded version.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Drop_function_ChangeHight"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("CREAT_function_ChangeHight"))

        End Sub
#End Region
#Region "200704"
        ''' <summary>
        ''' The PriceMaterialComp create script runs twice in this step.
        ''' </summary>
        Public Shared Sub UpdateTo200704(ByVal tr As SqlTransaction)
            ' Create_PriceMaterialComp is the first and fourth of nine commands here, with the
            ' drop and delete scripts between them. The select, update and insert scripts follow
            ' the second run.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Create_PriceMaterialComp"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("drop_GS_MaterialComp_DSUI"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_GS_MaterialComp_Delete"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Create_PriceMaterialComp"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_GS_MaterialComp_Select"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_GS_MaterialComp_Update"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_GS_MaterialComp_Insert"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alert_GS_Material_Compute"))
            ' Create_GS_SBDrivefeeTable runs again in UpdateTo200706 after
            ' Drop_GS_000SBDrivefee_Selecttbl. Chains from a database recorded at 200703 or
            ' earlier therefore send it twice, this run first.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Create_GS_SBDrivefeeTable"))
        End Sub
#End Region
#Region "200706"
        ''' <summary>
        ''' The MaterialDrive procedure scripts come first, then the triggers, then the three-part
        ''' compute text, then the rest.
        ''' </summary>
        Public Shared Sub UpdateTo200706(ByVal tr As SqlTransaction)
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_MaterialDriveCode"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MaterialDriveFee_update"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MaterialDriveFee_Select"))
            ' Drop_3_Procedures_Above runs after the three procedure scripts above it, so it must
            ' stay after them.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MaterialDriveFee_Insert"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Drop_3_Procedures_Above"))
            '20061228仅更新触发器
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("update trigger item"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("TRIGGER insertPriceMaterialDFS"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("updatedataDFS"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("TRIGGER DelPriceMaterialDFS"))
            ' alter_GS_Material_Select runs again under the same key in UpdateTo200808. Chains
            ' from a database recorded at 200705 or earlier send it twice, this one first.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("alter_GS_Material_Select"))
            '20070115合并调试
            Dim s As String = ""
            ' These three parts build one command text. s is replaced rather than appended to on
            ' the first line, and the other two are added with no separator.
            s = Resource.Items("Alter_GS_MoneyFlow_ComputeOneToFour_1")
            s += Resource.Items("Alter_GS_MoneyFlow_ComputeOneToFour_2")
            ' Part 3 uses the key Alter_GS_MoneyFlow_ComputeOneToFour_3. UpdateTo200818 also uses
            ' that key, after two different first and second parts.
            s += Resource.Items("Alter_GS_MoneyFlow_ComputeOneToFour_3")
            ' A full chain sends four joined compute texts: this one, the ones in UpdateTo200818
            ' and UpdateTo200830, and one built from 20081130 keys in UpdateTo200845.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, s)

            ' The next step, UpdateTo200707, runs Alter_insertPricediff. Every chain that includes
            ' this step runs the two back to back in that order.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("InsertPricediff"))

            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("alter_GS_MoneyYear_insert_SL"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Drop_GS_000SBDrivefee_Selecttbl"))
            ' This is the second run of Create_GS_SBDrivefeeTable for chains from a database
            ' recorded at 200703 or earlier. The drop just before it runs first.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Create_GS_SBDrivefeeTable"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ALTER_TRIGGER_Delete_Moneyyear"))
            ' This is the last of the step's 17 commands. A database recorded at 200706 or later
            ' runs none of them.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("GS_MoneyFlow_clearData_SL"))

        End Sub
#End Region
#Region "200707"
        ''' <summary>
        ''' Some scripts in this step run twice, in the order listed.
        ''' </summary>
        Public Shared Sub UpdateTo200707(ByVal tr As SqlTransaction)
            ' This step sends 18 commands. Alter_GS_DFS_selectMachine is the 2nd and the 11th, and
            ' Alter_Gs_Assort_ComputeAllPrice is the 8th and the 15th, so each second run comes
            ' after the scripts between.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_PriceAssort_Numeric_3"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_DFS_selectMachine"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_Table_PriceAssort"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_Assort_Select"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_Assort_Insert"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_Assort_ImportFromBase"))
            ' The GetIsNodeForAssort function script runs right before the first run of
            ' Alter_Gs_Assort_ComputeAllPrice.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_FUN_GetIsNodeForAssort"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_Gs_Assort_ComputeAllPrice"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Create_Gs_Price_seleteForlist"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_AssortDetail_Select"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_DFS_selectMachine"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_ComputeDFS_D"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_ComputeDFS_F"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_ComputeDFS_S"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_Gs_Assort_ComputeAllPrice"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Create_PriceRationChange"))
            ' This follows InsertPricediff from UpdateTo200706 in chains from a database recorded
            ' at 200705 or earlier.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_insertPricediff"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_PR_Report_totalGys_SL"))
        End Sub


#End Region
#Region "200708"
        ''' <summary>
        ''' This step holds two scripts and runs between 200707 and 200709.
        ''' </summary>
        Public Shared Sub UpdateTo200708(ByVal tr As SqlTransaction)
            ' The UnitYuanOrP script comes before the SSL compute script. A database recorded at
            ' 200708 or later skips both.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_UpdateUnitYuanOrP"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_SSL_computeAll(SL)"))
        End Sub
#End Region
#Region "200709"
        ''' <summary>
        ''' The column script runs before the select, update and insert scripts of the same table.
        ''' </summary>
        Public Shared Sub UpdateTo200709(ByVal tr As SqlTransaction)
            ' The MoneyYearInfor column script comes first. The Try-wrapped totalfee_P script is
            ' the sixth of eight commands.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Add_GS_MoneyYearInfor_colum(SL)"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MoneyYearInfor_Select(SL)"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MoneyYearInfor_Update(SL)"))
            ' This is the middle of three MoneyYear insert keys in a full chain:
            ' alter_GS_MoneyYear_insert_SL in UpdateTo200706 comes before it, and
            ' 20150828_GS_MoneyYear_insert_FD in UpdateTo201510 comes after.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MoneyYear_insert(SL)"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_MoneyYear_UpdatePercentToZero(SL)"))
            '20070821
            Try
                ' This one script has its own Try with an empty Catch, so a failure here does not
                ' end the chain. The two scripts after it still run, and the step counts as done.
                SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_Itemsetup_totalfee_P"))
            Catch ex As Exception

            End Try
            ' This runs whether or not the script above succeeded.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Alter_GS_Itemsetup_totalfee_OK"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("Creat_trigger_insert_allFee"))


        End Sub

#End Region

#Region "Public Func"

        ''' <summary>
        ''' sql语句
        ''' </summary>
        ''' <param name="conn"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function UpdateVerInfo(ByVal conn As SqlConnection) As Int32
            ' Every path below overwrites this 0, so 0 is never returned.
            Dim rtn As Int32 = 0
            ' BeginTransaction needs conn to be open already. The caller owns conn and this method
            ' does not close it.
            Dim tr As SqlTransaction = conn.BeginTransaction()
            ' BeginTransaction sits above this Try. An exception from it, such as one caused by a
            ' closed conn, reaches the caller directly instead of becoming -1.
            Try
                ' Both target constants are handed to the GET_VERSION lookup along with its key.
                ' The query text itself lives in the resource, not here.
                Dim sql As String = Resource.Items("GET_VERSION", VersionNewEstSD, VersionNewEst)
                ' Convert.ToInt32 turns Nothing into 0, which falls to Case Else. It throws on
                ' DBNull or non-numeric text, which the Catch turns into -1. Either way, a missing
                ' or NULL version ends as -1.
                Dim ver As Int32 = Convert.ToInt32(SqlHelp.ExecuteScalar(tr, CommandType.Text, sql))
                ' Each case lists every step after the recorded version, in ascending order, and
                ' ends at 201606. For example, a database recorded at 201503 runs 201507, 201510,
                ' 201511, 201603 and 201606 (which also runs the 20160301 scripts), then records
                ' 201606 and returns 201606.
                Select Case ver
                    ' This chain begins with UpdateTo200611, which runs no script.
                    Case Version200606
                        UpdateTo200611(tr)
                        UpdateTo200701(tr)
                        UpdateTo200703(tr)
                        UpdateTo200704(tr)
                        UpdateTo200706(tr)
                        UpdateTo200707(tr)
                        UpdateTo200708(tr)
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        ' UpdateTo201606 also calls UpdateTo20160301, so the 53 calls listed in
                        ' this case run 54 step methods in all.
                        UpdateTo201606(tr)
                        ' rtn is set only after every call above has returned normally. An
                        ' exception from any step jumps to the Catch, so this line never runs for
                        ' a failed chain.
                        rtn = VersionNewEstSD

                    ' UpdateTo200611 runs nothing, so the 52 calls here send exactly the same
                    ' scripts as the 53 calls of the 200606 case.
                    Case Version200611
                        UpdateTo200701(tr)
                        UpdateTo200703(tr)
                        UpdateTo200704(tr)
                        UpdateTo200706(tr)
                        UpdateTo200707(tr)
                        UpdateTo200708(tr)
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 51 calls, starting with the drop-and-create pair of UpdateTo200703.
                    Case Version200701
                        UpdateTo200703(tr)
                        UpdateTo200704(tr)
                        UpdateTo200706(tr)
                        UpdateTo200707(tr)
                        UpdateTo200708(tr)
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 50 calls, starting at UpdateTo200704, the first of the two steps that send
                    ' Create_GS_SBDrivefeeTable.
                    Case Version200703
                        UpdateTo200704(tr)
                        UpdateTo200706(tr)
                        UpdateTo200707(tr)
                        UpdateTo200708(tr)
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 49 calls. UpdateTo200706's 17 commands are the first to run.
                    Case Version200704
                        UpdateTo200706(tr)
                        UpdateTo200707(tr)
                        UpdateTo200708(tr)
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD


                    ' There is no UpdateTo200705, so this chain matches the one for 200704.
                    Case Version200705
                        UpdateTo200706(tr)
                        UpdateTo200707(tr)
                        UpdateTo200708(tr)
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 48 calls, starting at UpdateTo200707, so none of UpdateTo200706's 17
                    ' commands run.
                    Case Version200706
                        UpdateTo200707(tr)
                        UpdateTo200708(tr)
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 47 calls, starting with the two scripts of UpdateTo200708.
                    Case Version200707
                        UpdateTo200708(tr)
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 46 calls. UpdateTo200709's Try-wrapped script runs first among the guarded
                    ' ones.
                    Case Version200708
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD


                    ' 45 calls. UpdateTo200710 is the only 2007 step left.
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' This starts at UpdateTo200808, since there is no step from 200711 to 200807.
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 43 calls. The 47 scripts of UpdateTo200808 are skipped.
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 42 calls, starting with the view and procedure scripts of UpdateTo200810.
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD


                    ' 41 calls, starting with the DriveFee scripts of UpdateTo200811.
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD


                    ' 40 calls, starting at UpdateTo200812.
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)

                        UpdateTo201001(tr)
                        UpdateTo201210(tr)
                        UpdateTo201211(tr)

                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD


                    ' 39 calls. It goes from UpdateTo200813 straight to UpdateTo200815.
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)

                        UpdateTo201001(tr)
                        UpdateTo201210(tr)
                        UpdateTo201211(tr)

                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD


                    ' 38 calls, the same list as the 200814 case below.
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)

                        UpdateTo201001(tr)
                        UpdateTo201210(tr)
                        UpdateTo201211(tr)

                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD


                    ' There is no UpdateTo200814, so this chain matches the one for 200813.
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)


                        UpdateTo201210(tr)
                        UpdateTo201211(tr)

                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD


                    ' 37 calls, starting with the one Replaced script of UpdateTo200816.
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)


                        UpdateTo201001(tr)
                        UpdateTo201210(tr)
                        UpdateTo201211(tr)

                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD


                    ' 36 calls, starting with the five scripts of UpdateTo200817.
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD


                    ' 35 calls. UpdateTo200818's joined compute text is the first command sent.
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 34 calls, starting with the single script of UpdateTo200819.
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
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 33 calls, starting with UpdateTo200820's one RationPrice script.
                    Case Version200819
                        UpdateTo200820(tr)
                        UpdateTo200821(tr)
                        UpdateTo200822(tr)
                        UpdateTo200823(tr)
                        UpdateTo200824(tr)
                        UpdateTo200825(tr)
                        UpdateTo200826(tr)
                        UpdateTo200827(tr)
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 32 calls, starting at UpdateTo200821.
                    Case Version200820
                        UpdateTo200821(tr)
                        UpdateTo200822(tr)
                        UpdateTo200823(tr)
                        UpdateTo200824(tr)
                        UpdateTo200825(tr)
                        UpdateTo200826(tr)
                        UpdateTo200827(tr)
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 31 calls, starting with the five ItemUser scripts of UpdateTo200822.
                    Case Version200821
                        UpdateTo200822(tr)
                        UpdateTo200823(tr)
                        UpdateTo200824(tr)
                        UpdateTo200825(tr)
                        UpdateTo200826(tr)
                        UpdateTo200827(tr)
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 30 calls, starting with the four 20080324 scripts of UpdateTo200823.
                    Case Version200822
                        UpdateTo200823(tr)
                        UpdateTo200824(tr)
                        UpdateTo200825(tr)
                        UpdateTo200826(tr)
                        UpdateTo200827(tr)
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 29 calls, starting with the MoneyFinalPar scripts of UpdateTo200824.
                    Case Version200823
                        UpdateTo200824(tr)
                        UpdateTo200825(tr)
                        UpdateTo200826(tr)
                        UpdateTo200827(tr)
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 28 calls, starting with the three 20080509 scripts of UpdateTo200825.
                    Case Version200824
                        UpdateTo200825(tr)
                        UpdateTo200826(tr)
                        UpdateTo200827(tr)
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 27 calls, starting at UpdateTo200826.
                    Case Version200825
                        UpdateTo200826(tr)
                        UpdateTo200827(tr)
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)

                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)

                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 26 calls, starting with the PricefeeDiff create of UpdateTo200827.
                    Case Version200826
                        UpdateTo200827(tr)

                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 25 calls, starting with UpdateTo200828 and then the empty UpdateTo200829.
                    Case Version200827
                        UpdateTo200828(tr)
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)

                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 24 calls. The first one, UpdateTo200829, sends nothing.
                    Case Version200828
                        UpdateTo200829(tr)
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 23 calls, starting with the three commands of UpdateTo200830.
                    Case Version200829
                        UpdateTo200830(tr)
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 22 calls, the same list as the 200831 case.
                    Case Version200830
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' There is no UpdateTo200831, so this chain matches the one for 200830.
                    Case Version200831
                        UpdateTo200832(tr)
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 21 calls, starting with the one Semi script of UpdateTo200833.
                    Case Version200832
                        UpdateTo200833(tr)
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD


                    ' 20 calls, starting with the GS_StepGys scripts of UpdateTo200834.
                    Case Version200833
                        UpdateTo200834(tr)
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' This skips straight to UpdateTo200837, because there is no 200835 or 200836
                    ' step.
                    Case Version200834
                        UpdateTo200837(tr)
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)
                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 18 calls, starting with the SSLTABLE scripts of UpdateTo200838.
                    Case Version200837
                        UpdateTo200838(tr)
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 17 calls, starting with the two compute scripts of UpdateTo200841.
                    Case Version200838
                        UpdateTo200841(tr)
                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' This starts at UpdateTo200843, since there is no 200842 step.
                    Case Version200841

                        UpdateTo200843(tr)
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 15 calls, the same list as the 200844 case.
                    Case Version200843
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' There is no UpdateTo200844, so this chain matches the one for 200843.
                    Case Version200844
                        UpdateTo200845(tr)
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)

                        UpdateTo201210(tr)
                        UpdateTo201211(tr)
                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 14 calls, starting with the ProjMoneyFlowSetUP scripts of UpdateTo200846.
                    Case Version200845
                        UpdateTo200846(tr)
                        UpdateTo201001(tr)
                        UpdateTo201210(tr)
                        UpdateTo201211(tr)

                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 13 calls, all of them steps that read Resource001, except that
                    ' UPDATE_VERSION afterwards still reads Resource.
                    Case Version200846
                        UpdateTo201001(tr)
                        UpdateTo201210(tr)
                        UpdateTo201211(tr)

                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' This starts at UpdateTo201210, the step that follows 201001.
                    Case Version201001
                        UpdateTo201210(tr)
                        UpdateTo201211(tr)

                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)

                        rtn = VersionNewEstSD
                    ' A database at 201210 starts at UpdateTo201211.
                    Case Version201210

                        UpdateTo201211(tr)

                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)

                        rtn = VersionNewEstSD
                    ' 10 calls, starting with the ten commands of UpdateTo201303.
                    Case Version201211

                        UpdateTo201303(tr)
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)

                        rtn = VersionNewEstSD

                    ' 9 calls, starting with the three 20130306 scripts of UpdateTo201306.
                    Case Version201303
                        UpdateTo201306(tr)


                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' A database at 201306 starts at UpdateTo201311.
                    Case Version201306

                        UpdateTo201311(tr)
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)

                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD


                    ' A database at 201311 starts at UpdateTo201412.
                    Case Version201311
                        UpdateTo201412(tr)
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD


                    ' 6 calls, starting with the ten commands of UpdateTo201503.
                    Case Version201412
                        UpdateTo201503(tr)
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    Case Version201503
                        UpdateTo201507(tr)
                        UpdateTo201510(tr)
                        UpdateTo201511(tr)


                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 4 calls: UpdateTo201510, UpdateTo201511, UpdateTo201603 and UpdateTo201606.
                    Case Version201507

                        UpdateTo201510(tr)
                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)
                        rtn = VersionNewEstSD

                    ' 3 calls, starting with the four trigger scripts of UpdateTo201511.
                    Case Version201510

                        UpdateTo201511(tr)

                        UpdateTo201603(tr)
                        UpdateTo201606(tr)

                        rtn = VersionNewEstSD

                    ' A database at 201511 runs only the 201603 and 201606 steps.
                    Case Version201511
                        UpdateTo201603(tr)
                        UpdateTo201606(tr)

                        rtn = VersionNewEstSD

                    ' A database at 201603 runs only UpdateTo201606, then records 201606.
                    Case Version201603

                        UpdateTo201606(tr)

                        rtn = VersionNewEstSD
                    ' VersionNewEstSD and VersionNewEst both equal this value, so this case is the
                    ' "already current" branch. If the targets are raised, this case must run the
                    ' new step, the new value needs its own case, and every earlier case must call
                    ' the new step as well.
                    Case Version201606

                        ' This runs on every call against a database already at 201606. Its four
                        ' scripts therefore run again each time and must succeed when the objects
                        ' they touch already exist.
                        UpdateTo20160601(tr)
                        ' A result of 1, rather than 201606, tells the caller that no version step
                        ' ran. Because 1 is still positive, UPDATE_VERSION still rewrites the same
                        ' version and the 20160601 scripts are committed.
                        rtn = 1

                    ' Any recorded value without a case lands here and rolls back with nothing
                    ' changed. Examples are 200711, 200712, 200835 and 0.
                    Case Else
                        rtn = -1
                End Select

            Catch ex As Exception
                ' Every exception from the version read or from any step ends here. Only -1
                ' reaches the caller, so the exception detail is not kept.
                rtn = -1
            End Try
            ' Only a positive result commits. That is either VersionNewEstSD after an upgrade
            ' chain, or 1 when the database was already current. Any -1, whether from an unknown
            ' version or from an exception in any step, rolls back every script run by this call.
            If rtn > 0 Then
                ' The new version is written in the same transaction as the scripts, so the schema
                ' and its recorded version commit or roll back together. After a rollback the old
                ' version stays recorded, and the next call runs the whole chain again from that
                ' version.
                SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_VERSION", VersionNewEstSD))
                ' The UPDATE_VERSION write above and this Commit both sit outside the Try. An
                ' exception from either goes to the caller instead of becoming -1.
                tr.Commit()
            Else
                ' No step result is kept after a rollback, because every script in the chain
                ' shares tr.
                tr.Rollback()
            End If
            ' The return value is VersionNewEstSD after an upgrade, 1 when already current, and -1
            ' when nothing was committed.
            Return rtn
        End Function
#End Region

#End Region

#Region "Foundation"
        ''' <summary>
        ''' conn is a connection string, not an open connection. Every read and write here opens its
        ''' own connection from it.
        ''' </summary>
        Public Shared Sub UpdateFoundation(ByVal conn As String)

            ' An empty string stands for "no recorded foundation version" and selects the full
            ' chain.
            Dim curver As String = ""

            ' object_id returns NULL when no Options object exists. These reads and CREATE_OPTIONS
            ' run through the connection string, outside the transaction opened below.
            Dim obj As Object = SqlHelp.ExecuteScalar(conn, CommandType.Text, "select object_id('Options')")
            ' The create runs if the result is Nothing or DBNull.Value, so either form of a NULL
            ' object_id result leads to CREATE_OPTIONS.
            If obj Is Nothing OrElse obj Is DBNull.Value Then
                ' A freshly created Options table has no FVer row, so curver stays "" and the full
                ' chain runs below.
                SqlHelp.ExecuteNonQuery(conn, CommandType.Text, Resource.Items("CREATE_OPTIONS"))
            Else
                ' If Options exists but has no FVer row, or the value is NULL, curver also stays
                ' "" and the full chain runs.
                obj = SqlHelp.ExecuteScalar(conn, CommandType.Text, "SELECT OptionValue FROM DBO.Options WHERE OptionKey='FVer'")
                If Not obj Is Nothing AndAlso obj IsNot DBNull.Value Then
                    ' ToString keeps the stored text exactly, with no trim, and the Select below
                    ' matches it character for character. A stored value of "201503 " with a
                    ' trailing space would fall to Case Else.
                    curver = obj.ToString()
                End If
            End If

            ' This connection is separate from those used by the Options reads. Only the steps
            ' below run on it.
            Dim con As SqlConnection = New SqlConnection(conn)

            ' The database name comes from the connection string, so no Open is needed before this
            ' test. The comparison ignores case and surrounding spaces. This return comes after
            ' the Options check above, so CREATE_OPTIONS may already have run on that database
            ' even though no step or FVer write happens.
            If con.Database.ToUpper().Trim().Equals("WATERCOSTFOUNDATION") Then
                Return
            End If
            ' curcount is assigned only after the transaction has ended, from the row count of the
            ' FVer UPDATE.
            Dim curcount As Integer

            ' The connection is opened only after the database name test, so the early return
            ' never opens it.
            con.Open()

            ' Every foundation step shares this transaction, so all of the scripts in one chain
            ' commit together.
            Dim tr As SqlTransaction = con.BeginTransaction()
            ' con.Open and BeginTransaction sit above this Try, so an exception from either goes
            ' to the caller with no Rollback or Close called here.
            Try
                ' curver is matched as exact text against the FoundationVer strings. A value that
                ' matches no case runs no step and returns before the FVer write, so it is kept.
                Select Case curver
                    ' An empty FVer means no recorded version. The chain starts at
                    ' UpdateFTo200802, which runs no script, and goes on through UpdateFTo201606.
                    Case ""
                        ' This case makes 12 calls. With UpdateFTo200802 empty, 11 of them send
                        ' scripts.
                        UpdateFTo200802(tr)
                        UpdateFTo200803(tr)
                        UpdateFTo200805(tr)
                        UpdateFTo201001(tr)
                        UpdateFTo201105(tr)
                        UpdateFTo201211(tr)
                        UpdateFTo201303(tr)
                        UpdateFTo201306(tr)
                        UpdateFTo201503(tr)
                        UpdateFTo201510(tr)
                        UpdateFTo201603(tr)
                        UpdateFTo201606(tr)
                        ' Exit Select leaves the Select Case just as reaching the next Case would.
                        ' VB cases never fall through, so control goes straight to tr.Commit.
                        Exit Select
                    ' A base at 200802 runs the same 11 script-sending steps as an empty FVer,
                    ' since the only call dropped is the empty UpdateFTo200802.
                    Case FoundationVer200802
                        UpdateFTo200803(tr)
                        UpdateFTo200805(tr)
                        UpdateFTo201001(tr)
                        UpdateFTo201105(tr)
                        UpdateFTo201211(tr)
                        UpdateFTo201303(tr)
                        UpdateFTo201306(tr)
                        UpdateFTo201503(tr)
                        UpdateFTo201510(tr)
                        UpdateFTo201603(tr)
                        UpdateFTo201606(tr)
                        Exit Select
                    ' 10 calls, starting with the OpenItems script of UpdateFTo200805.
                    Case FoundationVer200803
                        UpdateFTo200805(tr)
                        UpdateFTo201001(tr)
                        UpdateFTo201105(tr)
                        UpdateFTo201211(tr)
                        UpdateFTo201303(tr)
                        UpdateFTo201306(tr)
                        UpdateFTo201503(tr)
                        UpdateFTo201510(tr)
                        UpdateFTo201603(tr)
                        UpdateFTo201606(tr)
                        Exit Select
                    Case FoundationVer200805
                        UpdateFTo201001(tr)
                        UpdateFTo201105(tr)
                        UpdateFTo201211(tr)
                        UpdateFTo201303(tr)
                        UpdateFTo201306(tr)
                        UpdateFTo201503(tr)
                        UpdateFTo201510(tr)
                        UpdateFTo201603(tr)
                        UpdateFTo201606(tr)
                        Exit Select
                    ' A base at 201001 runs UpdateFTo201001 again, so its choice between the two
                    ' PriceManualAppend scripts is made afresh from the current rows.
                    Case FoundationVer201001
                        UpdateFTo201001(tr)
                        UpdateFTo201105(tr)
                        UpdateFTo201211(tr)
                        UpdateFTo201303(tr)
                        UpdateFTo201306(tr)
                        UpdateFTo201503(tr)
                        UpdateFTo201510(tr)
                        UpdateFTo201603(tr)
                        UpdateFTo201606(tr)
                        Exit Select
                    ' 7 calls, starting at UpdateFTo201211, so the two 201105 scripts are not sent
                    ' again.
                    Case FoundationVer201105
                        UpdateFTo201211(tr)
                        UpdateFTo201303(tr)
                        UpdateFTo201306(tr)
                        UpdateFTo201503(tr)
                        UpdateFTo201510(tr)
                        UpdateFTo201603(tr)
                        UpdateFTo201606(tr)
                        Exit Select
                    ' 6 calls. The guarded create of UpdateFTo201211 is skipped, so the select
                    ' script of UpdateFTo201303 runs against what the base already holds.
                    Case FoundationVer201211
                        UpdateFTo201303(tr)
                        UpdateFTo201306(tr)
                        UpdateFTo201503(tr)
                        UpdateFTo201510(tr)
                        UpdateFTo201603(tr)
                        UpdateFTo201606(tr)
                        Exit Select
                    ' 5 calls, starting with the single script of UpdateFTo201306.
                    Case FoundationVer201303
                        UpdateFTo201306(tr)
                        UpdateFTo201503(tr)
                        UpdateFTo201510(tr)
                        UpdateFTo201603(tr)
                        UpdateFTo201606(tr)
                        Exit Select
                    ' 4 calls, starting with the five commands of UpdateFTo201503.
                    Case FoundationVer201306
                        UpdateFTo201503(tr)
                        UpdateFTo201510(tr)
                        UpdateFTo201603(tr)
                        UpdateFTo201606(tr)
                        Exit Select
                    Case FoundationVer201503
                        UpdateFTo201510(tr)
                        UpdateFTo201603(tr)
                        UpdateFTo201606(tr)
                        Exit Select
                    ' A base at 201510 runs UpdateFTo201510 again before 201603 and 201606. Its
                    ' three scripts must therefore accept objects that already exist.
                    Case FoundationVer201510

                        ' UpdateFTo201510 runs again here even though the base is already at
                        ' 201510.
                        UpdateFTo201510(tr)

                        UpdateFTo201603(tr)
                        UpdateFTo201606(tr)
                        Exit Select
                    ' When the base is already current, this returns before the FVer write below.
                    ' The Finally block still runs.
                    Case FoundationVerNew

                        ' Returning inside the Try skips tr.Commit and everything after End Try.
                        ' Only the Finally runs, and closing the connection rolls back the
                        ' transaction on which nothing was sent.
                        Return
                    Case Else
                        ' FVer values with a constant but no case, such as 200701, 200801 and
                        ' 200804, land here. They leave the base untouched, just as an unknown
                        ' value does.
                        Return
                End Select
                ' Control reaches here only after a case that ran its whole chain. The Commit
                ' makes every foundation script of that chain permanent at once.
                tr.Commit()
            Catch ex As Exception
                ' This undoes every script of the chain, including those from steps that finished
                ' before the failing one. The FVer write below never runs on this path.
                tr.Rollback()
                ' Unlike UpdateVerInfo, which turns failures into -1, this rethrows the same
                ' exception to the caller. Throw with no operand keeps its original stack trace.
                Throw
            Finally
                ' The Finally runs on every exit from the Try: after Commit, after either Return,
                ' and after the rethrow.
                con.Close()
            End Try
            ' By this point the Finally has already closed con. SqlConnection.Close may be called
            ' again on a closed connection without error.
            con.Close()
            ' FVer is written after the transaction ends, on a connection opened from the string.
            ' The UPDATE returns the number of rows changed, and 0 means no FVer row exists yet.
            curcount = SqlHelp.ExecuteNonQuery(conn, CommandType.Text, String.Format("UPDATE dbo.Options SET OptionValue='{0}' WHERE OptionKey='FVer'", FoundationVerNew))
            ' If no row was updated, a new FVer row is inserted. Either way, one FVer row ends up
            ' holding FoundationVerNew.
            If curcount <= 0 Then
                ' This INSERT and the UPDATE above run on their own connections, outside the
                ' committed transaction. If the FVer write throws, the steps stay applied and FVer
                ' keeps its old value, so the next call picks its chain from that old value.
                SqlHelp.ExecuteNonQuery(conn, CommandType.Text, String.Format("INSERT dbo.Options (OptionKey, OptionValue) VALUES ('FVer','{0}')", FoundationVerNew))
            End If
        End Sub

#End Region
    End Class
End Namespace

using System;
using ZalbeRex.AppendRation;
using ZalbeRex.EngineePrice;
using ZalbeRex.Function;
using ZalbeRex.FetchFee;
using ZalbeRex.MaterialFormal;
using ZalbeRex.PageControls.FinalGYS.ForFixture;
using ZalbeRex.PrjAssort;
using ZalbeRex.PrjDfShui;
using ZalbeRex.PrjManage;
using ZalbeRex.PrjManualCal;
using ZalbeRex.PrjMaterialCal;
using ZalbeRex.PrjMoneyYyear;
using ZalbeRex.prjfinalGYS;
using ZalbeRex.PrjMachine;
using ZalbeRex.PrjReportSort;
using ZalbeRex.PrjStepGys;
using ZalbeRex.PrjStone;
using ZalbeRex.PrjTableCompare;
using ZalbeRex.SBDriveFee;
using VbLibrary;
using VbLibrary.DataLayer;
using System.Data.SqlClient;
using System.Data;

namespace ZalbeRex
{
	/// <summary>
	/// 项目总管理类
	/// </summary>
	public class PrjModule
	{
		private int m_UserCanDo;
		private SqlConnection m_Connection;
		private int m_Version;

		public PrjProperty m_PrjProperty;
		public PrjManualCal.PrjManualCal m_PrjManualCal;
		public PrjManual m_PrjManual;
		public PrjMaterialSort m_PrjMaterialSort;
		public PrjMaterialDetail m_PrjMaterialDetail;
		public PrjMaterialDriveFee m_PrjMaterialDriveFee;
		public PrjMaterialDriveMain m_PrjMaterialDriveMain;
		public PrjMaterialDriveDetail m_PrjMaterialDriveDetail;
		public PrjMachineSort m_PrjMachineSort;
		public PrjMachineMain m_PrjMachineMain;
		public PrjMachineDetail m_PrjMachineDetail;
		public PrjDParCal m_PrjDPar;
		public PrjDMachineCal m_PrjDMachine;
		public PrjDnotgrid m_PrjDTree;
		public PrjFParCal m_PrjFpar;
		public PrjFTreeCal m_PrjFTree;
		public PrjFMachineKYJCal m_PrjFMachineKYJ;
		public PrjFMachineSBCal m_PrjFMachineSB;
		public PrjSTreeCal m_PrjSTree;
		public PrjSParCal m_PrjSpar;
		public PrjSMachineSBCal m_PrjSMachineSB;
		public PrjAssortMain m_PrjAssortMain;
		public PrjAssortDetail m_PrjAssortDetail;
		public PrjPrice m_prjPriceFoundation;
		public PrjPrice m_prjPriceSetup;
		public PrjPrice m_prjPriceSemi;
		public PrjPrice m_prjPriceSsl;
		public PrjPriceRation m_prjPriceRationFoundation;
		public PrjPriceRation m_prjPriceRationSetup;
		public PrjPriceRation m_prjPriceRationSemi;
		public PrjPriceRation m_prjPriceRationSsl;
		public PrjRationDetail m_prjRationDetailFoundation;
		public PrjRationDetail m_prjRationDetailSetup;
		public PrjRationDetail m_prjRationDetailSemi;
		public PrjRationDetail m_prjRationDetailSsl;
		public PrjAppendration m_PrjAppendRation;
		public PrjappendRationdetail m_Prjappendrationdetail;
		public PrjFetchFeeCal m_PrjFetchfee;
		public PrjFetchFeedetailCal m_PrjFetchFeeDetail;
		public PrjStoneMainCal m_PrjStoneMain;
		public PrjStoneTreecal m_PrjStoneTree;
		public PrjSBDriveFee m_PrjSBDriveFee;
		public PrjMaterialFormula m_PrjMaterialFormula;
		public PrjStepFundation m_PrjStepFundation;
		public PrjStepMachineFix m_PrjStepMachineFix;
		public PrjStepSteelFix m_PrjStepStellFix;
		public PrjStepTempFee m_PrjStepTempFee;
		public PrjStepOtherFee m_PrjStepOtherFee;
		public PrjStepConstructAndMove m_PrjStepConstructAndMove;
		public PrjStepEnvProtectEng m_PrjStepProtectEng;
		public ListPrice m_PrjLstPrice;
		public PrjMoneyYyear.PrjMoneyYyear m_PrjMoneyYyear;
		public Prjmoneyinform m_PrjMoneyYearInfo;
		public PrjMoneyFlow m_PrjmoneyFlow;
		public PrjMoneyFlowDetail m_PrjMoneyFlowDetail;
		public PrjMoneyFinal m_prjMoneyFinal;
		public PrjAllGysinfor m_PrjMoneyFinalInfor;
		public PrjReportSort.PrjReportSort m_prjReportSort;
		public PrjMaterialComp m_prjMaterialComp;
		public PrjMoneyFinalMachine m_prjMoneyFinalMachine;
		public PrjMoneyFinalTime m_prjMoneyFinalTime;
		public PrjAddFixtureinsert m_AddFixtureinsert;
		public PrjAddFixtureMain m_AddFixtureMain;
		public PrjSBDriveFeetable m_SBdrivefeeTable;
		public PrjManualCalSL m_PrjManualCalSL;
		public PrjManualSL m_PrjManualSL;
		public PrjAllGysinforSL m_PrjMoneyFinalInforSL;
		public PrjMoneyFinalSL m_prjMoneyFinalSL;
		public PrjMoneyFlowDetailSL m_PrjMoneyFlowDetailSL;
		public PrjMoneyFlowSL m_PrjmoneyFlowSL;
		public PrjMoneyPeopleMoveSL m_prjMoneyPeopleMoveSL;
		public PrjMoneyYyearSL m_PrjMoneyYyearSL;
		public PrjmoneyinformSL m_PrjMoneyYearInfoSL;
		public prjfinalGYS.PrjmoneyFlowSetUp m_PrjMoneyFlowSetUp;
		public prjfinalGYSSL.PrjmoneyFlowSetUp m_PrjMoneyFlowSetUpSL;
		public PrjTableCompare.PrjTableCompare m_PrjTableCompare;

		/// <summary>
		/// 生成一个项目实例
		/// </summary>
		/// <param name="dbName">要打开的数据库名</param>
		/// <param name="userCando">操作员权限</param>
		public PrjModule(string dbName, int userCando, int Itemtype)
		{
			m_UserCanDo= userCando;

			string connectionstr = null;
			// An empty or whitespace-only SQL user name selects Windows integrated security.
			// Otherwise the stored user name and password are put into the connection string.
			if (null == FoundationConnstr.SqlUserName || 0 == FoundationConnstr.SqlUserName.Trim().Length)
			{
				// Pooling is off, so closing this connection really ends the server session. That
				// ends the global temp tables used as locks by EnableCando. Connect Timeout is in
				// seconds, so 3000 allows up to 50 minutes.
				connectionstr = string.Format("Server={0}; Database={1}; Integrated Security=SSPI; Pooling=false  ;Connect Timeout=3000"
					, FoundationConnstr.SqlServName, dbName);
			}
			else
			{
				connectionstr =
					string.Format("Server={0}; Database={1}; User Id={2}; Password={3}; Pooling=false  ;Connect Timeout=3000"
					, FoundationConnstr.SqlServName, dbName, FoundationConnstr.QuoteConnValue(FoundationConnstr.SqlUserName), FoundationConnstr.QuoteConnValue(FoundationConnstr.SqlPassWord));
			}

			// The connection is opened once here and kept for the life of the object. The
			// Connection property reopens it on demand.
			m_Connection = new SqlConnection(connectionstr);
			m_Connection.Open();
           
		    // Every time a project opens, its database is set to compatibility level 80. Any
		    // failure here, such as missing ALTER DATABASE permission, is ignored so that opening
		    // carries on.
		    string sql = " alter database  [{0}]  set COMPATIBILITY_LEVEL =80";
			// The name goes inside square brackets, so each "]" is doubled to keep it part of the
			// name. For example, "a]b" becomes [a]]b].
			sql = string.Format(sql, m_Connection.Database.Replace("]", "]]"));
			try
			{
				SqlHelper.ExecuteNonQuery(Connection,CommandType.Text,sql);
			}
			catch(Exception)
			{}
			// Only Itemtype 1 uses VerInfo, and only 2 or 4 use VerInfoSL. Any other value leaves
			// m_Version at 0, which causes the early return below.
			if (Itemtype == 1)
				m_Version = VersionControl.Version.VerInfo.UpdateVerInfo(m_Connection);
			if (Itemtype == 2 || Itemtype == 4)
				m_Version = VersionControl.Version.VerInfoSL.UpdateVerInfo(m_Connection);
			// A version of zero or less stops construction here. The connection stays open, but
			// every component field stays null, so callers must check Version before using any
			// component.
			if (m_Version <= 0)
			{
				return;
			}

			m_PrjProperty = new PrjProperty();
			m_PrjManual = new PrjManual();
			m_PrjManualCal = new PrjManualCal.PrjManualCal();
			m_PrjManualCalSL = new PrjManualCalSL();
			m_PrjManualSL = new PrjManualSL();
			m_PrjMaterialSort = new PrjMaterialSort();
			m_PrjMaterialDetail = new PrjMaterialDetail();
			m_PrjMaterialDriveFee = new PrjMaterialDriveFee();
			m_PrjMaterialDriveMain = new PrjMaterialDriveMain();
			m_PrjMaterialDriveDetail = new PrjMaterialDriveDetail();
			m_prjMaterialComp = new PrjMaterialComp();
			m_PrjMachineSort = new PrjMachineSort();
			m_PrjMachineMain = new PrjMachineMain();
			m_PrjMachineDetail = new PrjMachineDetail();
			m_PrjDPar = new PrjDParCal();
			m_PrjDMachine = new PrjDMachineCal();
			m_PrjDTree = new PrjDnotgrid();
			m_PrjFTree = new PrjFTreeCal();
			m_PrjFpar = new PrjFParCal();
			m_PrjFMachineSB  = new PrjFMachineSBCal();
			m_PrjFMachineKYJ  = new PrjFMachineKYJCal();
			m_PrjSTree = new PrjSTreeCal();
			m_PrjSpar = new PrjSParCal();
			m_PrjSMachineSB = new PrjSMachineSBCal();
			m_PrjAssortMain = new PrjAssortMain();
			m_PrjAssortDetail = new PrjAssortDetail();
			m_prjPriceFoundation =  new PrjPrice();
			m_prjPriceSetup =  new PrjPrice();
			m_prjPriceSemi =  new PrjPrice();
			m_prjPriceSsl = new PrjPrice();
			m_prjPriceRationFoundation = new PrjPriceRation();
			m_prjPriceRationSetup = new PrjPriceRation();
			m_prjPriceRationSemi = new PrjPriceRation();
			m_prjPriceRationSsl = new PrjPriceRation();
			m_prjRationDetailFoundation = new PrjRationDetail();
			m_prjRationDetailSetup = new PrjRationDetail();
			m_prjRationDetailSemi =new PrjRationDetail();
			m_prjRationDetailSsl = new PrjRationDetail();
			// Both fixture components are built with -1.
			m_AddFixtureinsert=new PrjAddFixtureinsert(-1);
			m_AddFixtureMain=new PrjAddFixtureMain(-1);
			m_SBdrivefeeTable=new PrjSBDriveFeetable();
			m_PrjTableCompare=new PrjTableCompare.PrjTableCompare();
			
			// Each price-ration object and its matching price object share one ration-detail
			// instance of the same kind. Foundation, Setup, Semi and Ssl are each wired only to
			// their own kind.
			m_prjPriceRationFoundation.TheDetail = m_prjRationDetailFoundation;
			m_prjPriceRationSetup.TheDetail = m_prjRationDetailSetup;
			m_prjPriceRationSemi.TheDetail = m_prjRationDetailSemi;
			m_prjPriceRationSsl.TheDetail = m_prjRationDetailSsl;
			m_prjPriceFoundation.TheDetail =  m_prjRationDetailFoundation;
			m_prjPriceSetup.TheDetail =  m_prjRationDetailSetup;
			m_prjPriceSemi.TheDetail = m_prjRationDetailSemi;
			m_prjPriceSsl.TheDetail = m_prjRationDetailSsl;
			//pricerationdetail和Priceration相互包含关系加上
			m_prjRationDetailFoundation.ThePrice = m_prjPriceFoundation;
			m_prjRationDetailSetup.ThePrice = m_prjPriceSetup;
			m_prjRationDetailSemi.ThePrice = m_prjPriceSemi;
			m_prjRationDetailSsl.ThePrice = m_prjPriceSsl;
			m_PrjAppendRation = new PrjAppendration();
			m_Prjappendrationdetail = new PrjappendRationdetail();
			m_PrjFetchfee = new PrjFetchFeeCal();
			m_PrjFetchFeeDetail = new PrjFetchFeedetailCal();
			m_PrjStoneMain = new PrjStoneMainCal();
			m_PrjStoneTree = new PrjStoneTreecal();
			m_PrjSBDriveFee= new PrjSBDriveFee();

			m_PrjMaterialFormula = new PrjMaterialFormula();

			m_PrjStepFundation = new PrjStepFundation();
			m_PrjStepMachineFix = new PrjStepMachineFix();
			m_PrjStepStellFix  = new PrjStepSteelFix();
			m_PrjStepTempFee  = new PrjStepTempFee();
			m_PrjStepOtherFee  = new PrjStepOtherFee();
			m_PrjStepConstructAndMove = new PrjStepConstructAndMove();
			m_PrjStepProtectEng = new PrjStepEnvProtectEng();
			m_PrjLstPrice  = new ListPrice();
			//初始化分年度
			m_PrjMoneyYyear = new PrjMoneyYyear.PrjMoneyYyear();
			m_PrjMoneyYearInfo = new Prjmoneyinform();
			m_PrjmoneyFlow = new PrjMoneyFlow();
			m_PrjMoneyFlowDetail = new PrjMoneyFlowDetail();
			m_prjMoneyFinalMachine = new PrjMoneyFinalMachine();
			m_prjMoneyFinal = new PrjMoneyFinal();
			m_PrjMoneyFinalInfor = new PrjAllGysinfor();
			m_prjMoneyFinalTime = new PrjMoneyFinalTime();
							//市场价得特殊类
			m_PrjMoneyFinalInforSL = new PrjAllGysinforSL();
			m_prjMoneyFinalSL = new PrjMoneyFinalSL();
			m_PrjMoneyFlowDetailSL = new PrjMoneyFlowDetailSL();
			m_PrjmoneyFlowSL = new PrjMoneyFlowSL();
			m_prjMoneyPeopleMoveSL = new PrjMoneyPeopleMoveSL();
			m_PrjMoneyYyearSL = new PrjMoneyYyearSL();
			m_PrjMoneyYearInfoSL = new PrjmoneyinformSL();
			m_PrjMoneyFlowSetUp = new prjfinalGYS.PrjmoneyFlowSetUp ();
			m_PrjMoneyFlowSetUpSL = new  prjfinalGYSSL.PrjmoneyFlowSetUp();
			m_prjReportSort = new PrjReportSort.PrjReportSort();
			//模块管理器的赋值过程:将取得的各类的模块的地址进一步专递
			m_PrjProperty.TheModule = this;
			m_PrjManual.TheModule = this;
			m_PrjManualCal.TheModule = this;
			m_PrjManualCalSL.TheModule = this;
			m_PrjManualSL.TheModule = this;
			m_PrjMaterialSort.TheModule = this;
			m_PrjMaterialDetail.TheModule = this;
			m_PrjMaterialDriveFee.TheModule = this;
			m_PrjMaterialDriveMain.TheModule = this;
			m_PrjMaterialDriveDetail.TheModule = this;
			m_PrjMachineSort.TheModule = this;
			m_PrjMachineMain.TheModule = this;
			m_PrjMachineDetail.TheModule = this;
			m_PrjDPar.TheModule = this;
			m_PrjDTree.TheModule = this;
			m_PrjDMachine.TheModule = this;
			m_PrjFTree.TheModule = this;
			m_PrjFpar.TheModule = this;
			m_PrjFMachineSB.TheModule = this;
			m_PrjFMachineKYJ.TheModule = this;
			m_PrjSTree.TheModule = this;
			m_PrjSpar.TheModule = this;
			m_PrjSMachineSB.TheModule = this;
			m_PrjAssortMain.TheModule = this;
			m_PrjAssortDetail.TheModule = this;
			m_prjPriceFoundation.TheModule = this;
			m_prjPriceSetup.TheModule = this;
			m_prjPriceSemi.TheModule =this;
            m_prjPriceSsl.TheModule = this;
			m_prjPriceRationFoundation.TheModule = this;
			m_prjPriceRationSetup.TheModule = this;
			m_prjPriceRationSemi.TheModule = this;
			m_prjPriceRationSsl.TheModule = this;
			m_prjRationDetailFoundation.TheModule = this;
			m_prjRationDetailSetup.TheModule = this;
			m_prjRationDetailSemi.TheModule =this;
			m_prjRationDetailSsl.TheModule = this;
			m_PrjAppendRation.TheModule = this;
			m_Prjappendrationdetail.TheModule = this;
			m_PrjFetchfee.TheModule = this;
			m_PrjFetchFeeDetail.TheModule = this;
			m_PrjStoneMain.TheModule = this;
			m_PrjStoneTree.TheModule = this;
			m_PrjSBDriveFee.TheModule = this;
			m_PrjMaterialFormula.TheModule = this;
			m_PrjStepFundation.TheModule = this;
			m_PrjStepMachineFix.TheModule = this;
			m_PrjStepStellFix.TheModule = this;
			m_PrjStepTempFee.TheModule = this;
			m_PrjStepOtherFee.TheModule = this;
			m_PrjStepConstructAndMove.TheModule = this;
			m_PrjStepProtectEng.TheModule = this;
			m_PrjLstPrice.TheModule = this;
			m_PrjMoneyYyear.TheModule = this;
			this.m_PrjMoneyYearInfo.TheModule=this;
			this.m_PrjmoneyFlow.TheModule = this;
			m_PrjMoneyFlowDetail.TheModule = this;
			this.m_prjMoneyFinal.TheModule = this;
			m_PrjMoneyFinalInfor.TheModule = this;
			m_prjReportSort.TheModule = this;
			m_prjMaterialComp.TheModule = this;
			m_prjMoneyFinalMachine.TheModule = this;
			m_prjMoneyFinalTime.TheModule = this;
			
			m_AddFixtureinsert.TheModule = this;
			m_AddFixtureMain.TheModule = this;
			m_SBdrivefeeTable.TheModule = this;
			m_PrjMoneyFinalInforSL.TheModule = this;
			m_prjMoneyFinalSL.TheModule = this;
			m_PrjMoneyFlowDetailSL.TheModule = this;
			m_PrjmoneyFlowSL.TheModule = this;
			m_prjMoneyPeopleMoveSL.TheModule = this;
			m_PrjMoneyYyearSL.TheModule = this;
			m_PrjMoneyYearInfoSL.TheModule = this;
			m_PrjMoneyFlowSetUp.TheModule = this;
			m_PrjMoneyFlowSetUpSL.TheModule = this;
			m_PrjTableCompare.TheModule = this;
		}

		public int Version
		{
			get
			{
				return m_Version;
			}
		}

		public string CurrentUser
		{
			get
			{
				return FoundationConnstr.UserName;
			}
		}

		/// <summary>
		/// 返回操作员权限
		/// </summary>
		public int UserCanDo
		{
			get
			{
				return m_UserCanDo;
			}
		}

		/// <summary>
		/// The mutex is static and unnamed. It serialises database calls across every PrjModule in
		/// this process, but not across processes or machines. A Mutex belongs to the thread that
		/// acquired it, so UnLockConnection must run on that same thread.
		/// </summary>
		private static System.Threading.Mutex mtx = new System.Threading.Mutex();
		
		/// <summary>
		/// Waits in 10-second slices and shows a "database busy" box after each timeout. It keeps
		/// retrying with no limit and returns only once the mutex is owned. The owning thread may
		/// call this again without blocking, because Mutex is re-entrant, but each call needs its
		/// own release.
		/// </summary>
		public void LockConnection()
		{
			while(true)
			{
				if (!mtx.WaitOne(10000, true))
				{
					System.Windows.Forms.MessageBox.Show("数据库忙...");
				}
				else
				{
					break;
				}
			}
		}

		/// <summary>
		/// Must match one successful LockConnection on the same thread. Every wrapper below calls
		/// it from finally, so the lock is released even when the call fails.
		/// </summary>
		public void UnLockConnection()
		{
			mtx.ReleaseMutex();
		}

		public SqlConnection Connection
		{
			get
			{
				// A connection found in any state other than Open is closed and reopened. After
				// that, the active page's permissions are checked again. This path needs
				// TheItemForm and its ActivePage to be set. During construction the connection has
				// just been opened, so the path is not taken then.
				if (m_Connection.State != ConnectionState.Open)
				{
					m_Connection.Close();
					m_Connection.Open();
					TheItemForm.ActivePage.PurviewAuthentication();
				}
				return m_Connection;
			}
		}
		/// <summary>
		/// The finalizer closes the connection when the object is collected. No other method here
		/// closes it.
		/// </summary>
		~PrjModule()
		{
			if(m_Connection != null)
				m_Connection.Close();
		}

		/// <summary>
		/// This must be assigned before the Connection property ever has to reopen the connection.
		/// </summary>
		public FormItem TheItemForm = null;

		public System.Collections.ArrayList TheDataAccessList = new System.Collections.ArrayList();

		#region 给操作线程加上锁

		/// <summary>
		/// 给操作线程加上锁控制访问
		/// </summary>
		/// <param name="cando">操作类型</param>
		/// <param name="multiUser">是否多机</param>
		/// <returns>是是否加锁成功</returns>
		public bool EnableCando(CanDoEnum cando, bool multiUser)
		{
			// Returns false when the lock table already exists or creating it fails. The error
			// goes to HandleOtherExption first.
			bool ok = true;
			try
			{
				LockConnection();
				string sql = null;
				// The lock is a global temp table (##). Every session on the server can see it, so
				// a second SELECT INTO with the same name fails while the first exists. In
				// single-user mode the name is database plus operation, for example "##Prj1Calc",
				// which blocks every user of that database. In multi-user mode the hash of the
				// user name is appended, for example "##Prj1Calc-12345", which blocks only repeats
				// by the same user name. The hash may be negative, which is why a minus sign can
				// appear. SQL Server drops a global temp table when the session that created it
				// ends, so closing the connection also releases these locks.
				if (multiUser)
				{
					sql =  "SELECT 1 AS CANDO INTO [##" + (this.Connection.Database + 
						cando.ToString() + FoundationConnstr.UserName.GetHashCode().ToString()).Replace("]", "]]") + "]";
				}
				else
				{
					sql = "SELECT 1 AS CANDO INTO [##" + (this.Connection.Database +
						cando.ToString()).Replace("]", "]]") + "]";
				}
				SqlHelper.ExecuteNonQuery(Connection,CommandType.Text, sql);
			}
			catch (Exception e)
			{
				ExceptionFinction.HandleOtherExption(e, this);
				ok = false;
			}
			finally
			{
				UnLockConnection();
			}
			return ok;
		}

		/// <summary>
		/// 去掉线程锁
		/// </summary>
		/// <param name="cando">操作类型</param>
		/// <param name="multiUser">是否多机</param>
		public void DisableCanDo(CanDoEnum cando, bool multiUser)
		{
			
			// Builds the same table name as EnableCando for the same cando and multiUser values.
			// Passing different values drops nothing. If the table is absent, the error goes to
			// HandleOtherExption and nothing is returned to the caller.
			try
			{
				LockConnection();
				string sql = null;
				if (multiUser)
				{
					sql = "DROP TABLE [##" + (this.Connection.Database + 
						cando.ToString() +  FoundationConnstr.UserName.GetHashCode().ToString()).Replace("]", "]]") + "]";
				}
				else
				{
					sql = "DROP TABLE [##" + (this.Connection.Database +
						cando.ToString()).Replace("]", "]]") + "]";
				}
				SqlHelper.ExecuteNonQuery(Connection,CommandType.Text, sql);
			}
			catch (Exception e)
			{
				ExceptionFinction.HandleOtherExption(e, this);
			}
			finally
			{
				UnLockConnection();
			}
		}

		#endregion

		#region 实现数据库操作方法(重写VbLibrary.DataLayer.SqlHelper中几个方法)

		///   <summary>   
		///   Execute   a   command   that   returns   no   resultset   against   the   database   specified   in   the   connection   string   
		///   using   the   provided   parameters.   
		///   </summary>   
		///   <param   name="commandType">mode:CommandType.Text,   CommandType.StoredProcedure  </param>   
		///   <param   name="commandText">store   procedure   name   or   T-SQL   command</param>   
		///   <param   name="commandParameters">Parameters   needed   to   execute   the   command</param>   
		///   <returns>Number   of   rows   influenced</returns>   
		public int  ExecuteNonQuery(CommandType commandType, string commandText, params SqlParameter[] commandParameters)   
		{   
			// All wrappers below take the process-wide lock, run the call on the shared
			// connection, and release the lock. An exception from ExecuteNonQuery is passed on to
			// the caller, so a failure is not mistaken for a command that touched no rows.
			try
			{
				LockConnection();
				return SqlHelper.ExecuteNonQuery(Connection, commandType, commandText, commandParameters);
			}
			catch (Exception e)
			{
				throw;
			
			}
		    finally
			{
				UnLockConnection();
			}
			return 0;
		}   

		///   <summary>   
		///   Execute   a   command   that   returns   no   resultset   against   the   database   specified   in   the   connection   string.   
		///   </summary>   
		///   <param   name="commandType">mode:CommandType.Text,   CommandType.StoredProcedure  </param>   
		///   <param   name="commandText">store   procedure   name   or   T-SQL   command</param>   
		///   <returns>Number   of   rows   influenced</returns>   
		public int   ExecuteNonQuery(CommandType commandType, string commandText)   
		{
			try
			{
				LockConnection();
				return SqlHelper.ExecuteNonQuery(Connection, commandType, commandText);
			}
			catch (Exception e)
			{
				throw;
				
			}
		    finally
			{
				UnLockConnection();
			}
			return 0;
		}   

		///   <summary>   
		///   Execute   a   stored   procedure   via   a   SqlCommand   (that   returns   no   resultset)   against   the   database   specified   in   the   connection   string
		///   using   the   provided   parameters.   
		///   This   method   will   discover   the   parameters   for   the   stored   procedure,   and   assign   the   values   based   on   parameter   order.   
		///   This   method   provides   no   access   to   output   parameters   or   the   stored   procedure's   return   value   parameter.   
		///   </summary>   
		///   <remarks>   
		///   This   method   of   accessing   stored   procedures   is   much   slower   than   preloading   the   command   as   this   method   
		///   uses   a   call   to   the   .NET   Framework   CommandBuilder   object   to   discover   the   parameters   prior   to   assigning   the   values.   
		///   However,   this   method   is   useful   when   you   are   not   sure   what   the   parameters   are   at   design   time   or   don't   want   
		///   to   be   concerned   with   discovering   the   parameters   and   their   order.   
		///   It   is   highly   recommended   that   you   only   use   parameter   order   based   assignment   of   values   when   all   the   parameter   
		///   values   of   the   stored   procedure   are   assigned.
		///   </remarks>   
		///   <example>   
		///   int   result   =   ExecuteNonQuery("AddCustomer",parameterValues);
		///   </example>   
		///   <param   name="spName">the   name   of   the   stored   procedure</param>   
		///   <param   name="parameterValues">an   array   of   objects   holding   the   values   to   be   assigned   in   parameter   order</param>   
		///   <returns>an   int   representing   the   number   of   rows   affected   by   the   command</returns>   
		public int   ExecuteNonQuery(string spName, params object[] parameterValues)   
		{   
			// Parameter values are matched to the stored procedure's parameters by position. A
			// failure is passed on to the caller.
			try
			{
				LockConnection();
				return SqlHelper.ExecuteNonQuery(Connection, spName, parameterValues);
			}
			catch (Exception e)
			{
				throw;
				
			}
		    finally
			{
				UnLockConnection();
			}
			return 0;
		}   


		///   <summary>   
		///   Execute   a   SqlCommand   that   returns   a   dataset   against   the   database   specified   in   the   connection   string.   
		///   </summary>   
		///   <param   name="commandType">mode:CommandType.Text,   CommandType.StoredProcedure  </param>   
		///   <param   name="commandText">store   procedure   name   or   T-SQL   command</param>   
		///   <returns>a   dataset   containing   the   resultset   generated   by   the   command</returns>   
		public DataSet   ExecuteDataset(CommandType commandType, string commandText)   
		{
			// On failure this passes the exception on to the caller rather than returning
			// null.
			try
			{
				LockConnection();
				return SqlHelper.ExecuteDataset(Connection, commandType, commandText);
			}
			catch (Exception e)
			{
				throw;
				
			}
		    finally
			{
				UnLockConnection();
			}
			return null;
		}   


		///   <summary>   
		///   Execute   a   SqlCommand   that   returns   a   dataset   against   the   database   specified   in   the   connection   string   
		///   using   the   provided   parameters.   
		///   </summary>   
		///   <param   name="commandType">mode:CommandType.Text,   CommandType.StoredProcedure  </param>   
		///   <param   name="commandText">store   procedure   name   or   T-SQL   command</param>   
		///   <param   name="commandParameters">Parameters   needed   to   execute   the   command</param>   
		///   <returns>a   dataset   containing   the   resultset   generated   by   the   command</returns>   
		public DataSet   ExecuteDataset(CommandType commandType, string commandText, params
			SqlParameter[] commandParameters)   
		{   
			try
			{
				LockConnection();
				return SqlHelper.ExecuteDataset(Connection, commandType, commandText, commandParameters);
			}
			catch (Exception e)
			{
				throw;
				
			}
		    finally
			{
				UnLockConnection();
			}
			return null;
		}   


		///   <summary>   
		///   Execute   a   stored   procedure   via   a   SqlCommand   (that   returns   a   dataset)   against   the   database   specified   in   the   connection   string   
		///   using   the   provided   parameters.   
		///   This   method   will   discover   the   parameters   for   the   stored   procedure,   and   assign   the   values   based   on   parameter   order.   
		///   This   method   provides   no   access   to   output   parameters   or   the   stored   procedure's   return   value   parameter.
		///   </summary>   
		///   <remarks>   
		///   This   method   of   accessing   stored   procedures   is   much   slower   than   preloading   the   command   as   this   method   
		///   uses   a   call   to   the   .NET   Framework   CommandBuilder   object   to   discover   the   parameters   prior   to   assigning   the   values.   
		///   However,   this   method   is   useful   when   you   are   not   sure   what   the   parameters   are   at   design   time   or   don't   want   
		///   to   be   concerned   with   discovering   the   parameters   and   their   order.   
		///   It   is   highly   recommended   that   you   only   use   parameter   order   based   assignment   of   values   when   all   the   parameter   values   of   the   stored   procedure   are   assigned.
		///   </remarks>   
		///   <example>   
		///   DataSet   dsCustomers   =   ExecuteDataset("GetCustomers",   custId);
		///   </example>   
		///   <param   name="spName">the   name   of   the   stored   procedure</param>   
		///   <param   name="parameterValues">an   array   of   objects   holding   the   values   to   be   assigned   in   parameter   order</param>   
		///   <returns>a   dataset   containing   the   resultset   generated   by   the   command</returns>   
		public DataSet   ExecuteDataset(string spName, params object[] parameterValues)   
		{   
			try
			{
				LockConnection();
				return SqlHelper.ExecuteDataset(Connection, spName, parameterValues);
			}
			catch (Exception e)
			{
				throw;
				
			}
		    finally
			{
				UnLockConnection();
			}
			return null;
		}   



		///   <summary>   
		///   Execute   a   SqlCommand   that   returns   a   resultset   against   the   database   specified   in   the   connection   string.   
		///   </summary>   
		///   <param   name="commandType">mode:CommandType.Text,   CommandType.StoredProcedure  </param>   
		///   <param   name="commandText">store   procedure   name   or   T-SQL   command</param>   
		///   <returns>A   dataReader   containing   the   results</returns>   
		public SqlDataReader   ExecuteReader(CommandType commandType, string commandText)   
		{   
			// The reader is returned after the lock has been released. Rows are read from the
			// shared connection outside the lock. A failure returns null.
			try
			{
				LockConnection();
				return SqlHelper.ExecuteReader(Connection, commandType, commandText);
			}
			catch (Exception e)
			{
				
			}
			finally
			{
				UnLockConnection();
			}
			return null;
		}   


		///   <summary>   
		///   Execute   a   SqlCommand   that   returns   a   resultset   against   the   database   specified   in   the   connection   string   
		///   using   the   provided   parameters.   
		///   </summary>   
		///   <param   name="commandType">mode:CommandType.Text,   CommandType.StoredProcedure  </param>   
		///   <param   name="commandText">store   procedure   name   or   T-SQL   command</param>   
		///   <param   name="commandParameters">Parameters   needed   to   execute   the   command</param>   
		///   <returns>A   dataReader   containing   the   results</returns>   
		public SqlDataReader   ExecuteReader(CommandType commandType, string commandText, params
			SqlParameter[] commandParameters)   
		{   
			try
			{
				LockConnection();
				return SqlHelper.ExecuteReader(Connection, commandType, commandText, commandParameters);
			}
			catch (Exception e)
			{
				
			}
		    finally
			{
				UnLockConnection();
			}
			return null;
		}   


		///   <summary>   
		///   Execute   a   SqlCommand   that   returns   a   resultset   against   the   module's   SqlConnection.   
		///   This   method   will   discover   the   parameters   for   the   stored   procedure,   and   assign   the   values   based   on   parameter   order.   
		///   </summary>   
		///   <remarks>   
		///   This   method   of   accessing   stored   procedures   is   much   slower   than   preloading   the   command   as   this   method   uses   a   call   to   the   .NET   Framework   CommandBuilder   object   to   discover   the   parameters   prior   to   assigning   the   values.   
		///   However,   this   method   is   useful   when   you   are   not   sure   what   the   parameters   are   at   design   time   or   don't   want   to   be   concerned   with   discovering   the   parameters   and   their   order.   
		///   It   is   highly   recommended   that   you   only   use   parameter   order   based   assignment   of   values   when   all   the   parameter   values   of   the   stored   procedure   are   assigned.
		///   </remarks>   
		///   <example>   
		///   SqlDataReader   dr   =   ExecuteReader("GetProducts",   21,   57);
		///   </example>   
		///   <param   name="spName">the   name   of   the   stored   procedure</param>   
		///   <param   name="parameterValues">an   array   of   objects   holding   the   values   to   be   assigned   in   parameter   order</param>   
		///   <returns>A   dataReader   containing   the   results</returns>   
		public SqlDataReader   ExecuteReader(string spName, params object[] parameterValues)   
		{   
			try
			{
				LockConnection();
				return SqlHelper.ExecuteReader(Connection, spName, parameterValues);
			}
			catch (Exception e)
			{
				
			}
		    finally
			{
				UnLockConnection();
			}
			return null;
		}   



		///   <summary>   
		///   Execute   a   SqlCommand   that   returns   the   first   column   of   the   first   record   against   the   database   specified   in   the   connection   string.   
		///   </summary>   
		///   <remarks>   
		///   This   method   should   not   be   used   on   very   large   datasets.   Your   out   of   memory   may   
		///   experience   issues   when   using   this   method   because   of   all   the   marshalling   that   is   required   to   be   performed.   
		///   </remarks>   
		///   <param   name="commandType">mode:CommandType.Text,   CommandType.StoredProcedure  </param>   
		///   <param   name="commandText">store   procedure   name   or   T-SQL   command</param>   
		///   <returns>An   object   that   should   be   converted   to   the   expected   type   using   Convert.To{Type}</returns>   
		public object   ExecuteScalar(CommandType commandType, string commandText)   
		{
			// A failure is passed on to the caller, so null here means the query produced no
			// row.
			try
			{
				LockConnection();
				return SqlHelper.ExecuteScalar(Connection, commandType, commandText);
			}
			catch (Exception e)
			{
				throw;
			}
			finally
			{
				UnLockConnection();
			}
			return null;
		}   


		///   <summary>   
		///   Execute   a   SqlCommand   that   returns   the   first   column   of   the   first   record   against   the   database   specified   in   the   connection   string   
		///   using   the   provided   parameters.   
		///   </summary>   
		///   <remarks>   
		///   This   method   should   not   be   used   on   very   large   datasets.   Your   out   of   memory   may   
		///   experience   issues   when   using   this   method   because   of   all   the   marshalling   that   is   required   to   be   performed.   
		///   </remarks>   
		///   <param   name="commandType">mode:CommandType.Text,   CommandType.StoredProcedure  </param>   
		///   <param   name="commandText">store   procedure   name   or   T-SQL   command</param>   
		///   <param   name="commandParameters">Parameters   needed   to   execute   the   command</param>   
		///   <returns>An   object   that   should   be   converted   to   the   expected   type   using   Convert.To{Type}</returns>   
		public object   ExecuteScalar(CommandType commandType, string commandText, params   SqlParameter[] commandParameters)   
		{
			try
			{
				LockConnection();
				return SqlHelper.ExecuteScalar(Connection, commandType, commandText, commandParameters);
			}
			catch (Exception e)
			{
				
			}
		    finally
			{
				UnLockConnection();
			}
			return null;
		}   


		///   <summary>   
		///   Execute   a   SqlCommand   that   returns   the   first   column   of   the   first   record   against   the   module's   SqlConnection   
		///   using   the   provided   parameters.   
		///   </summary>   
		///   <remarks>   
		///   This   method   should   not   be   used   on   very   large   datasets.   Your   out   of   memory   may   experience   issues   when   using   this   method   because   of   all   the   marshalling   
		///   that   is   required   to   be   performed.   
		///   This   method   provides   no   access   to   output   parameters   or   the   stored   procedure's   return   value   parameter.  
		///   </remarks>   
		///   <param   name="spName">the   name   of   the   stored   procedure</param>   
		///   <param   name="parameterValues">an   array   of   objects   holding   the   values   to   be   assigned   in   parameter   order</param>   
		///   <returns>An   object   that   should   be   converted   to   the   expected   type   using   Convert.To{Type}</returns>   
		public object ExecuteScalar(string spName, params object[] parameterValues)   
		{
			try
			{
				LockConnection();
				return SqlHelper.ExecuteScalar(Connection, spName, parameterValues);
			}
			catch (Exception e)
			{
				throw;
				
			}
		    finally
			{
				UnLockConnection();
			}
			return null;
		}   
		#endregion

	}

}

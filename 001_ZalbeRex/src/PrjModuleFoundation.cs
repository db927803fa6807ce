/*
 * Owns one SQL Server connection and creates each Fm_ data-access object, then points every one of
 * them back here through TheModuleFoundation. That back-reference lets them reach shared state
 * such as WorldSelectRationsort and their sibling objects. The connection opens in the constructor
 * and closes in the finalizer. Every Execute wrapper takes a static Mutex, runs a SqlHelper call
 * on FConnection, and releases the mutex in finally, so database calls are serialized across
 * threads. Most wrappers swallow exceptions and return 0 or null; two ExecuteNonQuery overloads
 * rethrow.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Threading;
using ZalbeRex.Foundation;
using VbLibrary.DataLayer;
using ZalbeRex.Function;
using System.Windows.Forms;

namespace ZalbeRex
{
	/// <summary>
	/// Summary description for PrjModuleFoundation.
	/// </summary>
	public class PrjModuleFoundation
	{
		#region data module
		/// <summary>
		/// Opened in the constructor and reached by the wrappers through FConnection, which reopens
		/// it when it is not open.
		/// </summary>
		private SqlConnection m_FConnection;

        /// <summary>
        /// Static and unnamed, so one lock is shared by every instance in the process. A Mutex
        /// belongs to the thread that waited on it. Each wrapper therefore locks and unlocks inside
        /// one method. The owning thread may re-enter, but each extra wait needs its own release.
        /// </summary>
        private static Mutex mtx = new Mutex();
        public ZalbeRex.Foundation.PrjManualCal.FPrjManual Fm_PrjManual;
        public ZalbeRex.Foundation.PrjManualCal.FPrjManualCal Fm_PrjManualCal;
        public ZalbeRex.Foundation.PrjMaterialCal.FPrjMaterialSort Fm_PrjMaterialSort;
        public ZalbeRex.Foundation.PrjMaterialCal.FPrjMaterialDetail Fm_PrjMaterialDetail;

        public ZalbeRex.Foundation.PrjMachine.FPrjMachineSort Fm_PrjMachineSort;
        public ZalbeRex.Foundation.PrjMachine.FPrjMachineMain Fm_PrjMachineMain;
        public ZalbeRex.Foundation.PrjMachine.FPrjMachineDetail Fm_PrjMachineDetail;

        public ZalbeRex.Foundation.PrjOther.FPrjOther Fm_PrjOther;

        public ZalbeRex.Foundation.PrjFoundation.FPrjFoundationChapter Fm_PrjFoundationChapter;
        public ZalbeRex.Foundation.PrjFoundation.FPrjFoundationRation Fm_PrjFoundationRation;
        public ZalbeRex.Foundation.PrjFoundation.FPrjFoundationDetail Fm_PrjFoundationRationDetail;

        //定额修改
        public ZalbeRex.Foundation.PrjRationChange.PrjRationChangeWay_admin Fm_PrjRationChangeWay;
        public ZalbeRex.Foundation.PrjRationChange.PrjRationChangerange_admin Fm_PrjRationChangeRange;
        public ZalbeRex.Foundation.PrjRationChange.PrjRationChangeMain_admin Fm_PrjRationChangeMain;
        public ZalbeRex.Foundation.PrjRationChange.PrjRationChangedetail_admin Fm_PrjRationChangeDetail;

        //配合比
        public ZalbeRex.Foundation.PrjAssort.FPrjAssortSort Fm_PrjAssortSort;
        public ZalbeRex.Foundation.PrjAssort.FPrjAssortMain Fm_PrjAssortMain;
        public ZalbeRex.Foundation.PrjAssort.FPrjAssortDetail Fm_PrjAssortDetail;
        //提取费用
        public ZalbeRex.Foundation.PrjFetchFee.FPrjFetchFeeMain Fm_PrjFetchFeeMain;
        public ZalbeRex.Foundation.PrjFetchFee.PrjFetchFeedetailCal Fm_PrjFetchFeeDetail;
       
        //分部定额厂家
        public ZalbeRex.Foundation.PrjStepGys.BasePrjStepGys Fm_PrjStepGys;
       

        #region 数据交互
        /// <summary>
        /// Starts as null and is not set anywhere in this class.
        /// </summary>
        public Foundation.FormItemFoundation TheItemForm = null;

        /// <summary>
        /// Created empty here; nothing in this class adds to it.
        /// </summary>
        public System.Collections.ArrayList TheDataAccessList = new System.Collections.ArrayList();

        #endregion
        /// <summary>
        /// 模块构造函数
        /// </summary>
		public PrjModuleFoundation()
		{
		
			// Opening in the constructor means construction throws if the server cannot be
			// reached, before any Fm_ object is created.
			m_FConnection = new SqlConnection(FoundationConnstr.ConnStr);

			m_FConnection.Open();

            // All objects are created first; TheModuleFoundation is assigned to each of them only
            // in the block further down.
            Fm_PrjManual = new ZalbeRex.Foundation.PrjManualCal.FPrjManual();
            Fm_PrjManualCal = new ZalbeRex.Foundation.PrjManualCal.FPrjManualCal();

			Fm_PrjMaterialSort = new ZalbeRex.Foundation.PrjMaterialCal.FPrjMaterialSort();
			Fm_PrjMaterialDetail = new ZalbeRex.Foundation.PrjMaterialCal.FPrjMaterialDetail();

			Fm_PrjMachineSort = new ZalbeRex.Foundation.PrjMachine.FPrjMachineSort();
			Fm_PrjMachineMain = new ZalbeRex.Foundation.PrjMachine.FPrjMachineMain();
			Fm_PrjMachineDetail = new ZalbeRex.Foundation.PrjMachine.FPrjMachineDetail();

			Fm_PrjOther = new ZalbeRex.Foundation.PrjOther.FPrjOther();

			Fm_PrjFoundationChapter = new ZalbeRex.Foundation.PrjFoundation.FPrjFoundationChapter();
			Fm_PrjFoundationRation = new ZalbeRex.Foundation.PrjFoundation.FPrjFoundationRation();
			Fm_PrjFoundationRationDetail = new ZalbeRex.Foundation.PrjFoundation.FPrjFoundationDetail();

            //定额系数改

            Fm_PrjRationChangeWay = new ZalbeRex.Foundation.PrjRationChange.PrjRationChangeWay_admin();
            Fm_PrjRationChangeRange = new ZalbeRex.Foundation.PrjRationChange.PrjRationChangerange_admin();
            Fm_PrjRationChangeDetail = new ZalbeRex.Foundation.PrjRationChange.PrjRationChangedetail_admin();
            Fm_PrjRationChangeMain = new ZalbeRex.Foundation.PrjRationChange.PrjRationChangeMain_admin();

            //配合比
            Fm_PrjAssortSort = new ZalbeRex.Foundation.PrjAssort.FPrjAssortSort();
            Fm_PrjAssortMain = new ZalbeRex.Foundation.PrjAssort.FPrjAssortMain();
            Fm_PrjAssortDetail = new ZalbeRex.Foundation.PrjAssort.FPrjAssortDetail();
            
            //提取费用
            Fm_PrjFetchFeeMain = new ZalbeRex.Foundation.PrjFetchFee.FPrjFetchFeeMain();
            Fm_PrjFetchFeeDetail = new ZalbeRex.Foundation.PrjFetchFee.PrjFetchFeedetailCal();

            //分部定额厂家
            Fm_PrjStepGys = new ZalbeRex.Foundation.PrjStepGys.BasePrjStepGys();

			// These back-references are how, for example, FPrjAssortDetail reads
			// WorldSelectRationsort and Fm_PrjAssortMain from this instance.
			Fm_PrjMachineDetail.TheModuleFoundation = this;
			Fm_PrjMachineMain.TheModuleFoundation = this;
			Fm_PrjMachineSort.TheModuleFoundation = this;
			
			
			Fm_PrjMaterialDetail.TheModuleFoundation = this;
			Fm_PrjMaterialSort.TheModuleFoundation = this;

            Fm_PrjManualCal.TheModuleFoundation = this;
            Fm_PrjManual.TheModuleFoundation = this;

			Fm_PrjOther.TheModuleFoundation = this;

			Fm_PrjFoundationChapter.TheModuleFoundation = this;
			Fm_PrjFoundationRation.TheModuleFoundation = this;
			Fm_PrjFoundationRationDetail.TheModuleFoundation = this;

            //定额改
            Fm_PrjRationChangeWay.TheModuleFoundation = this;
            Fm_PrjRationChangeMain.TheModuleFoundation = this;
            Fm_PrjRationChangeDetail.TheModuleFoundation = this;
            Fm_PrjRationChangeRange.TheModuleFoundation = this;
            //配合比
            Fm_PrjAssortSort.TheModuleFoundation = this;
            Fm_PrjAssortMain.TheModuleFoundation = this;
            Fm_PrjAssortDetail.TheModuleFoundation = this;
            //提取费用
            Fm_PrjFetchFeeMain.TheModuleFoundation = this;
            Fm_PrjFetchFeeDetail.TheModuleFoundation = this;
            //厂家分部
            Fm_PrjStepGys.TheModuleFoundation = this;
		}


		/// <summary>
		/// A plain backing field. FPrjAssortDetail passes this value into every one of its command
		/// parameter sets, so it must be set before those commands are built.
		/// </summary>
		private int _WorldSelectRationsort;
		public int WorldSelectRationsort
		{
			get { return _WorldSelectRationsort; }
			set { _WorldSelectRationsort = value; }
		}


		

		/// <summary>
		/// Waits in ten-second slices and returns only once the mutex is held. Each timeout shows a
		/// modal "busy" box and then waits again. For example, if the lock is held for 25 seconds,
		/// two boxes appear before the lock is acquired.
		/// </summary>
		public void LockConnection()
		{
			while(true)
			{
				if (mtx.WaitOne(10000, true))
					break;
				else
					MessageBox.Show("数据库忙...");
			}
		}

		/// <summary>
		/// Must run on the thread that called LockConnection, once for each lock taken.
		/// </summary>
		public void UnLockConnection()
		{
			mtx.ReleaseMutex();
		}

		public SqlConnection FConnection
		{
			get
			{
				// Any state other than Open leads to a Close followed by a fresh Open, so callers
				// always receive an opened connection or an exception from Open.
				if(m_FConnection.State != System.Data.ConnectionState.Open)
				{
					m_FConnection.Close();
					m_FConnection.Open();
				}

				return m_FConnection;
			}
		}

		/// <summary>
		/// The finalizer runs only when the object is garbage collected, so the connection stays
		/// open until then.
		/// </summary>
		~PrjModuleFoundation()
		{
			if(m_FConnection!=null)
				m_FConnection.Close();
		}
		#endregion


        


		#region base function

		/// <summary>
		/// Read from FoundationConnstr on each access; no copy is kept here.
		/// </summary>
		public string CurrentUser
		{
			get
			{
				return FoundationConnstr.UserName;
			}
		}


		/// <summary>
		/// execute sql command without return values;This function will deal all exceptions.
		/// </summary>
		/// <param name="commandType"></param>
		/// <param name="commandText"></param>
		/// <param name="commandParameters"></param>
		/// <returns></returns>
		public int ExecuteNonQuery(CommandType commandType, string commandText, params SqlParameter[] commandParameters)
		{
			// Every wrapper below follows the same pattern: lock, run, always unlock in finally;
			// the two other non-query wrappers pass exceptions on, this one (DlgInsertRation reads
			// a failed insert as 0 rows) and the others swallow them.
			try
			{
				LockConnection();
				return SqlHelper.ExecuteNonQuery(FConnection, commandType, commandText, commandParameters);
			}
			catch(Exception)
			{
			}
			finally 
			{
				UnLockConnection();
			}

			// Reached only after a swallowed exception, so a caller cannot tell this 0 from a
			// statement that matched no rows.
			return 0;
		}

		/// <summary>
		/// execute sql command without return values;Exceptions are passed on to the caller.
		/// </summary>
		/// <param name="commandType"></param>
		/// <param name="commandText"></param>
		/// <returns></returns>
		public int ExecuteNonQuery(CommandType commandType, string commandText)
		{
			try
			{
				LockConnection();
				return SqlHelper.ExecuteNonQuery(FConnection, commandType, commandText);
			}
			catch(Exception)
			{
				// The rethrow keeps the original stack trace, and the finally block still releases
				// the mutex before the exception leaves the method.
				throw;
			}
			finally 
			{
				UnLockConnection();
			}

			return 0;
		}



		/// <summary>
		/// execute sql command without return values;Exceptions are passed on to the caller.
		/// </summary>
		/// <param name="spName"></param>
		/// <param name="parameterValues"></param>
		/// <returns></returns>
		public int ExecuteNonQuery(string spName, params object[] parameterValues)
		{
			try
			{
				LockConnection();
				return SqlHelper.ExecuteNonQuery(FConnection, spName, parameterValues);
			}
			catch(Exception)
			{
				throw;
			}
			finally 
			{
				UnLockConnection();
			}

			return 0;
		}
		

		/// <summary>
		/// Returns null on any failure, so callers must check for null before reading Tables.
		/// </summary>
		public DataSet ExecuteDataset(CommandType commandType, string commandText)
		{
			try
			{
				LockConnection();
				return SqlHelper.ExecuteDataset(FConnection, commandType, commandText);
			}
			catch(Exception)
			{
			}
			finally 
			{
				UnLockConnection();
			}
			return null;
		}

		public DataSet ExecuteDataset(CommandType commandType, string commandText, params SqlParameter[] commandParameters)
		{
			try
			{
				LockConnection();
				return SqlHelper.ExecuteDataset(FConnection, commandType, commandText, commandParameters);
			}
			catch(Exception)
			{
			}
			finally 
			{
				UnLockConnection();
			}

			return null;
		}

		/// <summary>
		/// execute sql command and return a dataset;This function will deal all exceptions.
		/// </summary>
		/// <param name="spName"></param>
		/// <param name="parameterValues"></param>
		/// <returns></returns>
		public DataSet ExecuteDataset(string spName, params object[] parameterValues)
		{
			try
			{
				LockConnection();
				return SqlHelper.ExecuteDataset(FConnection, spName, parameterValues);
			}
			catch(Exception)
			{
			}
			finally 
			{
				UnLockConnection();
			}

			return null;
		}

		/// <summary>
		/// The mutex covers only the call that returns the reader; reading rows from it later
		/// happens after the lock has been released.
		/// </summary>
		public SqlDataReader ExecuteReader(CommandType commandType, string commandText)
		{
			try
			{
				LockConnection();
				return SqlHelper.ExecuteReader(FConnection, commandType, commandText);
			}
			catch(Exception)
			{
			}
			finally 
			{
				UnLockConnection();
			}

			return null;
		}

		public SqlDataReader ExecuteReader(CommandType commandType, string commandText, params SqlParameter[] commandParameters)
		{
			try
			{
				LockConnection();
				return SqlHelper.ExecuteReader(FConnection, commandType, commandText, commandParameters);
			}
			catch(Exception)
			{
			}
			finally 
			{
				UnLockConnection();
			}

			return null;
		}

		/// <summary>
		/// execute sql command and return a data reader;This function will deal all exceptions.
		/// </summary>
		/// <param name="spName"></param>
		/// <param name="parameterValues"></param>
		/// <returns></returns>
		public SqlDataReader ExecuteReader(string spName, params object[] parameterValues)
		{
			try
			{
				LockConnection();
				return SqlHelper.ExecuteReader(FConnection, spName, parameterValues);
			}
			catch(Exception)
			{
			}
			finally 
			{
				UnLockConnection();
			}

			return null;
		}
		
		/// <summary>
		/// execute sql command and return a single value;This function will deal all exceptions.
		/// </summary>
		/// <param name="commandType"></param>
		/// <param name="commandText"></param>
		/// <returns></returns>
		public object ExecuteScalar(CommandType commandType, string commandText)
		{
			try
			{
				LockConnection();
				return SqlHelper.ExecuteScalar(FConnection, commandType, commandText);
			}
			catch(Exception)
			{
			}
			finally 
			{
				UnLockConnection();
			}

			return null;
		}

		public object ExecuteScalar(CommandType commandType, string commandText, params SqlParameter[] commandParameters)
		{
			try
			{
				LockConnection();
				return SqlHelper.ExecuteScalar(FConnection, commandType, commandText, commandParameters);
			}
			catch(Exception)
			{
			}
			finally 
			{
				UnLockConnection();
			}

			return null;
		}

		/// <summary>
		/// execute sql command and return a single value;This function will deal all exceptions.
		/// </summary>
		/// <param name="spName"></param>
		/// <param name="parameterValues"></param>
		/// <returns></returns>
		public object ExecuteScalar(string spName, params object[] parameterValues)
		{
			try
			{
				LockConnection();
				return SqlHelper.ExecuteScalar(FConnection, spName, parameterValues);
			}
			catch(Exception)
			{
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

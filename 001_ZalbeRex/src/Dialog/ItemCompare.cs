/*
 * A WinForms dialog that lists the comparison schemes linked to the current project database and
 * manages them. Scheme rows live in that database's itemCompare table. Each linked database's
 * ITEMSETUP is marked as a son (ItemIsmainType 2, MainItemDataBase naming the main), and the
 * current database is marked as main (type 1). Load builds the grid from itemCompare through
 * GetItemCompare and loadData. The buttons copy or attach databases, sync or compute every scheme,
 * unlink all of them, or drop one. Each of these reads the database name from hidden grid column
 * 2, so the grid must be reloaded after itemCompare changes.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Data.SqlClient;
using System.Data;
using ZalbeRex.Dialog.Special;
using C1.Win.C1FlexGrid;
using UI;
using VbLibrary;
using VbLibrary.DataLayer;
namespace ZalbeRex.Dialog
{
	public class ItemCompare : BaseForm
	{
		internal System.Windows.Forms.Panel Panel1;
		internal System.Windows.Forms.Button ButtonClose;
		internal System.Windows.Forms.Button ButtonDelete;
		internal System.Windows.Forms.GroupBox GroupBoxItems;
		private System.Windows.Forms.FolderBrowserDialog folderDialog;
		private System.Windows.Forms.SaveFileDialog saveDlg;
		private System.Windows.Forms.OpenFileDialog openDialog;
		internal System.Windows.Forms.Button btnAddItem;
		private System.Windows.Forms.Button btnSameStep;
		private System.Windows.Forms.Button btnComputeAll;

		public BaseGrid m_GridItems;
		internal System.Windows.Forms.Button btnAddFromOther;
		internal System.Windows.Forms.Button btnDeleteMainCompare;
		private System.Windows.Forms.Button btnShowStepGys;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Connection to the current project, which acts as the main database; itemCompare and the
		/// unqualified ITEMSETUP statements run against it.
		/// </summary>
		private System.Data.SqlClient.SqlConnection _conn=null;
		private System.Data.DataTable _dt =null;
		/// <summary>
		/// Module of the current project; its TheItemForm is the main project window, and its
		/// MdiParent is where opened scheme windows are placed.
		/// </summary>
		private PrjModule _PMoudle=null;
		private ItemsList _itemLst = null;
		/// <summary>
		/// Only stores the connection and module; no query runs until the Load event calls
		/// loadData.
		/// </summary>
		public ItemCompare(SqlConnection conn,PrjModule PMoudle)
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();
			_conn=conn;
			_PMoudle=PMoudle;
		}

		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}


		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ItemCompare));
			this.Panel1 = new System.Windows.Forms.Panel();
			this.btnShowStepGys = new System.Windows.Forms.Button();
			this.btnDeleteMainCompare = new System.Windows.Forms.Button();
			this.btnAddFromOther = new System.Windows.Forms.Button();
			this.btnComputeAll = new System.Windows.Forms.Button();
			this.btnSameStep = new System.Windows.Forms.Button();
			this.btnAddItem = new System.Windows.Forms.Button();
			this.ButtonClose = new System.Windows.Forms.Button();
			this.ButtonDelete = new System.Windows.Forms.Button();
			this.GroupBoxItems = new System.Windows.Forms.GroupBox();
			this.m_GridItems = new BaseGrid();
			this.folderDialog = new System.Windows.Forms.FolderBrowserDialog();
			this.saveDlg = new System.Windows.Forms.SaveFileDialog();
			this.openDialog = new System.Windows.Forms.OpenFileDialog();
			this.Panel1.SuspendLayout();
			this.GroupBoxItems.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).BeginInit();
			this.SuspendLayout();
			// 
			// Panel1
			// 
			this.Panel1.Controls.Add(this.btnShowStepGys);
			this.Panel1.Controls.Add(this.btnDeleteMainCompare);
			this.Panel1.Controls.Add(this.btnAddFromOther);
			this.Panel1.Controls.Add(this.btnComputeAll);
			this.Panel1.Controls.Add(this.btnSameStep);
			this.Panel1.Controls.Add(this.btnAddItem);
			this.Panel1.Controls.Add(this.ButtonClose);
			this.Panel1.Controls.Add(this.ButtonDelete);
			this.Panel1.Dock = System.Windows.Forms.DockStyle.Right;
			this.Panel1.Location = new System.Drawing.Point(522, 0);
			this.Panel1.Name = "Panel1";
			this.Panel1.Size = new System.Drawing.Size(112, 312);
			this.Panel1.TabIndex = 1;
			// 
			// btnShowStepGys
			// 
			this.btnShowStepGys.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnShowStepGys.Location = new System.Drawing.Point(8, 184);
			this.btnShowStepGys.Name = "btnShowStepGys";
			this.btnShowStepGys.Size = new System.Drawing.Size(96, 24);
			this.btnShowStepGys.TabIndex = 9;
			this.btnShowStepGys.Text = "方案比选查看";
			this.btnShowStepGys.Click += new System.EventHandler(this.btnShowStepGys_Click);
			// 
			// btnDeleteMainCompare
			// 
			this.btnDeleteMainCompare.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnDeleteMainCompare.Location = new System.Drawing.Point(8, 216);
			this.btnDeleteMainCompare.Name = "btnDeleteMainCompare";
			this.btnDeleteMainCompare.Size = new System.Drawing.Size(96, 24);
			this.btnDeleteMainCompare.TabIndex = 8;
			this.btnDeleteMainCompare.Text = "删除主项目关联";
			this.btnDeleteMainCompare.Click += new System.EventHandler(this.btnDeleteMainCompare_Click);
			// 
			// btnAddFromOther
			// 
			this.btnAddFromOther.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnAddFromOther.Location = new System.Drawing.Point(8, 64);
			this.btnAddFromOther.Name = "btnAddFromOther";
			this.btnAddFromOther.Size = new System.Drawing.Size(96, 24);
			this.btnAddFromOther.TabIndex = 7;
			this.btnAddFromOther.Text = "从其它项目添加";
			this.btnAddFromOther.Click += new System.EventHandler(this.btnAddFromOther_Click);
			// 
			// btnComputeAll
			// 
			this.btnComputeAll.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnComputeAll.Location = new System.Drawing.Point(8, 136);
			this.btnComputeAll.Name = "btnComputeAll";
			this.btnComputeAll.Size = new System.Drawing.Size(96, 24);
			this.btnComputeAll.TabIndex = 6;
			this.btnComputeAll.Text = "计算所有方案";
			this.btnComputeAll.Click += new System.EventHandler(this.btnComputeAll_Click);
			// 
			// btnSameStep
			// 
			this.btnSameStep.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnSameStep.Location = new System.Drawing.Point(8, 104);
			this.btnSameStep.Name = "btnSameStep";
			this.btnSameStep.Size = new System.Drawing.Size(96, 24);
			this.btnSameStep.TabIndex = 5;
			this.btnSameStep.Text = "同步基础资料";
			this.btnSameStep.Click += new System.EventHandler(this.btnSameStep_Click);
			// 
			// btnAddItem
			// 
			this.btnAddItem.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.btnAddItem.Location = new System.Drawing.Point(8, 32);
			this.btnAddItem.Name = "btnAddItem";
			this.btnAddItem.Size = new System.Drawing.Size(96, 24);
			this.btnAddItem.TabIndex = 4;
			this.btnAddItem.Text = "添加方案";
			this.btnAddItem.Click += new System.EventHandler(this.btnAddItem_Click);
			// 
			// ButtonClose
			// 
			this.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.ButtonClose.Location = new System.Drawing.Point(8, 280);
			this.ButtonClose.Name = "ButtonClose";
			this.ButtonClose.Size = new System.Drawing.Size(96, 24);
			this.ButtonClose.TabIndex = 3;
			this.ButtonClose.Text = "关闭(&C)";
			this.ButtonClose.Click += new System.EventHandler(this.ButtonClose_Click);
			// 
			// ButtonDelete
			// 
			this.ButtonDelete.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.ButtonDelete.Location = new System.Drawing.Point(8, 248);
			this.ButtonDelete.Name = "ButtonDelete";
			this.ButtonDelete.Size = new System.Drawing.Size(96, 24);
			this.ButtonDelete.TabIndex = 2;
			this.ButtonDelete.Text = "删除项目";
			this.ButtonDelete.Click += new System.EventHandler(this.ButtonDelete_Click);
			// 
			// GroupBoxItems
			// 
			this.GroupBoxItems.Controls.Add(this.m_GridItems);
			this.GroupBoxItems.Dock = System.Windows.Forms.DockStyle.Fill;
			this.GroupBoxItems.Location = new System.Drawing.Point(0, 0);
			this.GroupBoxItems.Name = "GroupBoxItems";
			this.GroupBoxItems.Size = new System.Drawing.Size(522, 312);
			this.GroupBoxItems.TabIndex = 5;
			this.GroupBoxItems.TabStop = false;
			this.GroupBoxItems.Text = "项目列表";
			// 
			// m_GridItems
			// 
			this.m_GridItems.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridItems.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridItems.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_GridItems.ExtendLastCol = true;
			this.m_GridItems.GridCaption = "";
			this.m_GridItems.GridName = "GRIDSTATUS_插入定额_机械";
			this.m_GridItems.isFresh = false;
			this.m_GridItems.Location = new System.Drawing.Point(3, 17);
			this.m_GridItems.Name = "m_GridItems";
			this.m_GridItems.ParentGrid = null;
			this.m_GridItems.PrimaryKeyName = "";
			this.m_GridItems.Rows.DefaultSize = 18;
			this.m_GridItems.ShowCursor = true;
			this.m_GridItems.Size = new System.Drawing.Size(516, 292);
			this.m_GridItems.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_GridItems.TabIndex = 2;
			this.m_GridItems.UIElement = null;
			this.m_GridItems.UserData = null;
			this.m_GridItems.UserData2 = null;
			this.m_GridItems.UserData3 = null;
			this.m_GridItems.UserData4 = null;
			// 
			// folderDialog
			// 
			this.folderDialog.Description = "选择项目文件所在的目录";
			// 
			// ItemCompare
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.ClientSize = new System.Drawing.Size(634, 312);
			this.Controls.Add(this.GroupBoxItems);
			this.Controls.Add(this.Panel1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ItemCompare";
			this.ShowInTaskbar = false;
			this.Text = "方案比选设置";
			this.Load += new System.EventHandler(this.ItemManager_Load);
			this.Panel1.ResumeLayout(false);
			this.GroupBoxItems.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		/// <summary>
		/// Wraps a value as a bracketed SQL Server identifier and doubles any closing bracket, e.g.
		/// a]b becomes [a]]b], so a database name can be spliced into three-part SQL text.
		/// </summary>
		private static string QuoteName(object name)
		{
			return "[" + Convert.ToString(name).Replace("]", "]]") + "]";
		}
		/// <summary>
		/// Returns itemCompare rows with ItemName filled from each linked database, and prunes
		/// registrations whose database no longer exists on the server.
		/// </summary>
		private System.Data.DataTable GetItemCompare()
		{
			string sqlStr="Select ID,DataBaseName,'' as ItemName,Memo FROM itemCompare";
			System.Data.DataTable dt=SqlHelper.ExecuteDataset(_conn,CommandType.Text,sqlStr).Tables[0];
			// Walks backwards because rows are removed inside the loop; a forward index would skip
			// the row after each removal.
			for (int i=dt.Rows.Count-1;i>=0;i--)
			{
				string sqlChecksys="SELECT * FROM master.dbo.sysdatabases where name=@name";
				System.Data.DataTable dtchecksysdb=SqlHelper.ExecuteDataset(_conn,CommandType.Text,sqlChecksys,new SqlParameter("@name",Convert.ToString(dt.Rows[i]["DataBaseName"]))).Tables[0];
				// No match in master.dbo.sysdatabases means the database is gone (for example
				// after ButtonDelete dropped it), so its itemCompare row is deleted from the table
				// and from the returned DataTable.
				if (dtchecksysdb.Rows.Count<=0)
				{
					SqlHelper.ExecuteNonQuery(_conn,CommandType.Text,string.Format("DELETE FROM itemCompare WHERE ID={0}",dt.Rows[i]["ID"]));
					dt.Rows.Remove(dt.Rows[i]);
				}
				else
				{
					string sqlItemName=string.Format("SELECT ITEMNAME FROM {0}..ITEMSETUP",QuoteName(dt.Rows[i]["DataBaseName"]));
					// ExecuteScalar takes the first column of the first ITEMSETUP row in the
					// linked database as the display name.
					dt.Rows[i]["ItemName"]=SqlHelper.ExecuteScalar(_conn,CommandType.Text,sqlItemName);
				}
			}
			return dt;
		}
		/// <summary>
		/// Rebuilds the grid from scratch: column 0 is the row header, columns 1 and 2 hold ID and
		/// DataBaseName at width 0 so they stay hidden but readable by the handlers, column 3 is
		/// the name and column 4 the memo.
		/// </summary>
		private void loadData()
		{
			_dt=GetItemCompare();
			this.m_GridItems.Cols.Count=5;
			this.m_GridItems.Cols[1].DataType=System.Type.GetType("System.Int32");
			this.m_GridItems.Cols[2].DataType=System.Type.GetType("string");
			this.m_GridItems.Cols[3].DataType=System.Type.GetType("string");
			this.m_GridItems.Cols[4].DataType=System.Type.GetType("string");
			this.m_GridItems.Cols[0].Width=10;
			this.m_GridItems.Cols[1].Width=0;
			this.m_GridItems.Cols[2].Width=0;
			this.m_GridItems.Cols[3].Width=200;
			this.m_GridItems.Cols[4].Width=300;
			this.m_GridItems.Cols[1].Caption="ID";
			this.m_GridItems.Cols[2].Caption="DataBaseName";
			this.m_GridItems.Cols[3].Caption="项目名称";
			this.m_GridItems.Cols[4].Caption="备注";
			// Cutting Rows.Count back to 1 keeps only the header row and discards the previous
			// data rows before refilling.
			this.m_GridItems.Rows.Count=1;
			for(int i=0; i<_dt.Rows.Count;i++)
			{
				Row row=this.m_GridItems.Rows.Add();
				row[1]=_dt.Rows[i]["ID"];
				row[2]=_dt.Rows[i]["DataBaseName"];
				row[3]=_dt.Rows[i]["ItemName"];
				row[4]=_dt.Rows[i]["Memo"];
			}
		}
		#region 事件
		/// <summary>
		/// The edit handlers are attached after loadData has filled the grid, so building the rows
		/// does not write memos back to the database.
		/// </summary>
		private void ItemManager_Load(object sender, System.EventArgs e)
		{
			loadData();
			_itemLst=new ItemsList();
			_itemLst.Manage(FoundationConnstr.UserName);
			this.m_GridItems.Cols[3].Sort=C1.Win.C1FlexGrid.SortFlags.Ascending;
			System.Windows.Forms.Application.Idle+=new EventHandler(Application_Idle);
			this.m_GridItems.BeforeEdit+=new RowColEventHandler(m_GridItems_BeforeEdit);
			this.m_GridItems.AfterEdit+=new RowColEventHandler(m_GridItems_AfterEdit);
		}

		private void Application_Idle(object sender, EventArgs e)
		{
		}

		private void ButtonDelete_Click(object sender, System.EventArgs e)
		{
			// Guards against no selection or a header row being current, since column 2 of that
			// row is used as the database to drop.
			if(this.m_GridItems.Row < this.m_GridItems.Rows.Fixed || this.m_GridItems.Row >= this.m_GridItems.Rows.Count)
				return;
			if (Resource.ShowYesNo("SURE_DELETE_ITEM", m_GridItems[m_GridItems.Row, 3]))
			{
				bool success = false;
				try
				{
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
					// Runs on FoundationConnstr.ConnStr rather than _conn. The itemCompare row is
					// left behind and is pruned by the next GetItemCompare pass.
					SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr ,CommandType.Text, "DROP DATABASE " + QuoteName(m_GridItems[m_GridItems.Row, 2].ToString()));
					success = true;
				}
				catch(Exception)
				{
					Resource.ShowError("WAR_CANNOT_DELETEITEM");
				}
				finally
				{
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
				}
				// The grid row is removed only when DROP DATABASE succeeded, so a failed drop
				// leaves the list unchanged.
				if(success) this.m_GridItems.Rows.Remove(this.m_GridItems.Row);
			}
		}
		private void m_GridItems_BeforeEdit(object sender, RowColEventArgs e)
		{
			// Column 3 shows a name read from the linked database's ITEMSETUP, so editing it is
			// refused; the memo column stays editable.
			if(e.Col==3)
				e.Cancel=true;
		}

		private void m_GridItems_AfterEdit(object sender, RowColEventArgs e)
		{
			// Writes column 4 of the edited row back, keyed by the hidden ID in column 1,
			// whichever column was edited.
			string sqlStr= "UPDATE itemCompare SET Memo=@Memo WHERE ID=@ID";
			SqlHelper.ExecuteNonQuery(_conn,CommandType.Text,sqlStr,
				new SqlParameter("@Memo",Convert.ToString(m_GridItems[e.Row,4])),
				new SqlParameter("@ID",m_GridItems[e.Row,1]));
		}
		#region 清单比选
		private void btnAddItem_Click(object sender, System.EventArgs e)
		{//保存当前项目
			// Source and main are both the current database, so the current project is backed up
			// and restored as a new son scheme.
			string sqlFrom=_conn.Database;
			string sqlTo=_conn.Database;

			AddItem(sqlFrom,sqlTo);
		}
		private void btnAddFromOther_Click(object sender, System.EventArgs e)
		{//从已有项目添加--先验证备份文件里的项目版本
			// The third argument and the RATIONSORT value are passed to the picker dialog; the
			// chosen database name comes back in dlg.ImportDb.
			OtemItemDlg dlg=new OtemItemDlg(_conn.Database,Convert.ToInt32(SqlHelper.ExecuteScalar(_conn,CommandType.Text,"SELECT RATIONSORT FROM ITEMSETUP")),true);
			if (dlg.ShowDialog()==DialogResult.OK)
			{
				// Applies the versioned ITEMSETUP alter script to the chosen database before its
				// ItemIsmainType column is read.
				SqlHelper.ExecuteNonQuery(_conn,CommandType.Text,VersionControl.Resource.Items["20080910_Alter_ItemSetUp(With{0})",dlg.ImportDb]);
				string sql=string.Format("SELECT ItemIsmainType FROM {0}..itemsetup",QuoteName(dlg.ImportDb));
				int isMainItemType=Convert.ToInt32(SqlHelper.ExecuteScalar(_conn,CommandType.Text,sql));
				// A database already marked as a main (1) or a son (2) is refused, so a database
				// is never linked to two mains and a main never becomes a son.
				if (isMainItemType==1)
				{
					Resource.ShowMessage("ADDITEM_ISMAIN");
					return;
				}
				else if (isMainItemType==2)
				{
					Resource.ShowMessage("ADDITEM_ISSon");
					return;
				}
				// Yes copies the chosen database into a new scheme through AddItem; No links the
				// chosen database itself, so later sync and compute change it in place.
				if (Resource.ShowYesNo("Item_Compare_Option")){
					AddItem(dlg.ImportDb,_conn.Database);
				}
				else{
					//主项目对比附加项目
					string sqlStrAdd="IF NOT EXISTS (SELECT * FROM itemCompare WHERE DataBaseName=@DbName) BEGIN INSERT INTO itemCompare (DataBaseName,memo) Values(@DbName,'') END";
					string sqlStrMain=string.Format("UPDATE ITEMSETUP SET MainItemDataBase ='',ItemIsmainType=1 ");
					string sqlStrSon=string.Format("UPDATE {0}..ITEMSETUP SET MainItemDataBase =@MainDb,ItemIsmainType=2",QuoteName(dlg.ImportDb));
					SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, sqlStrAdd, new SqlParameter("@DbName", Convert.ToString(dlg.ImportDb)));
					SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, sqlStrMain);
					SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, sqlStrSon, new SqlParameter("@MainDb", _conn.Database));
					loadData();
				}
			}
		}
		/// <summary>
		/// 导入步骤
		/// </summary>
		/// <param name="databaseName">导入的数据库</param>
		/// <param name="MainDatabaseName">主数据库</param>
		private void AddItem(string databaseName,string MainDatabaseName)
		{
			// Copies databaseName into a freshly restored database, registers it in itemCompare
			// and marks it as a son of MainDatabaseName.
			string  sqlStrInfo,ItemName,cmdStr;
			string copyDir = "C:\\" + Guid.NewGuid().ToString("N");
			ItemName = VbLibrary.GetInput.GetInputString(Resource.Items["INPUT"],
				Resource.Items["ITEM_NAME_SAVEAS"], "");
			// Prompts again for as long as the name is already in use; an empty answer leaves the
			// loop and cancels at the next check.
			while(ItemName.Length>0 && DBUtility.ExistsItemName(ItemName, ""))
			{
				Resource.ShowMessage("ITEM_NAME_EXIT");
				ItemName = VbLibrary.GetInput.GetInputString(Resource.Items["INPUT"],
					Resource.Items["ITEM_NAME_SAVEAS"], "");
			}
			if(ItemName.Length == 0) return;

			// For a local server the backup goes to C:\ plus a random GUID folder name; otherwise
			// the user picks a location and only its directory is kept.
			if(DBUtility.IsLocal())
			{}
			else
			{
				SaveFileDialog saveDlg= new SaveFileDialog();
				saveDlg.FileName="比选项目临时文件";
				if (saveDlg.ShowDialog()==DialogResult.OK)
				{
					string tmpStr=saveDlg.FileName;
					// A path with no backslash, or one only at index 0, falls back to C:. For
					// example D:\tmp\file gives D:\tmp\ plus a new GUID name.
					if(tmpStr.IndexOf("\\") <= 0) tmpStr = "C:";
					else tmpStr = tmpStr.Substring(0, tmpStr.LastIndexOf("\\"));
					copyDir = tmpStr +"\\" + Guid.NewGuid().ToString("N");
				}
				else return;
			}
			
			DBUtility.BackupDataBase(databaseName,copyDir);
			string dbName="";
			Cursor.Current = Cursors.WaitCursor;
			// RestoreDataBase sets dbName by ref to the database it created, and that name is what
			// gets registered and marked.
			if(DBUtility.RestoreDataBase(ref dbName, copyDir, DBUtility.GetItemDir()))
			{
				sqlStrInfo="IF NOT EXISTS (SELECT * FROM itemCompare WHERE DataBaseName=@DbName) BEGIN  INSERT INTO itemCompare (DataBaseName,memo) Values(@DbName,'') END ";
				// Marks the current database as main (type 1); the restored copy then becomes type
				// 2, pointing at MainDatabaseName and carrying the entered name.
				string sqlStrMain=string.Format("UPDATE ITEMSETUP SET MainItemDataBase ='',ItemIsmainType=1 ");
				cmdStr=string.Format("UPDATE {0}..ITEMSETUP SET MainItemDataBase =@MainDb,ItemIsmainType=2,ItemName=@ItemName",QuoteName(dbName));
				SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, sqlStrInfo, new SqlParameter("@DbName", Convert.ToString(dbName)));
				SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, sqlStrMain);
				SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, cmdStr,
					new SqlParameter("@MainDb", Convert.ToString(MainDatabaseName)),
					new SqlParameter("@ItemName", ItemName));
				Resource.ShowMessage("ADDITEM_OK", ItemName);
			}
			else Resource.ShowMessage("ADDITEM_FAILED");
			// The backup path is deleted on success and on failure alike, and the grid is reloaded
			// either way.
			DBUtility.DeleteFile(copyDir);
			DBUtility.DeleteFileDisk(copyDir);
			loadData();
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}

		/// <summary>
		/// Unlinks every scheme: each listed database is reset to type 0 with no main, then
		/// itemCompare is emptied and the current database is reset to type 0 as well.
		/// </summary>
		private void btnDeleteMainCompare_Click(object sender, System.EventArgs e)
		{//删除项目从主数据库指向记录
			if (Resource.ShowYesNo("SURE_DELETE_COMPARE"))
			{
				// Reads hidden column 2 of every data row, so any database not shown in the grid
				// keeps its son marking.
				for (int i=this.m_GridItems.Rows.Count-1;i>=this.m_GridItems.Rows.Fixed;i--)
				{//关联--删除itemsetup信息
					string sqlStrInfo=string.Format("UPDATE {0}..ITEMSETUP SET MainItemDataBase ='',ItemIsmainType=0",QuoteName(this.m_GridItems[i,2]));
					SqlHelper.ExecuteNonQuery(_conn,CommandType.Text,sqlStrInfo);
				}
				string sqlStr="DELETE FROM itemCompare";
				string sqlStrMain=string.Format("UPDATE ITEMSETUP SET MainItemDataBase ='',ItemIsmainType=0 ");
				SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, sqlStr);
				SqlHelper.ExecuteNonQuery(_conn, CommandType.Text, sqlStrMain);
				loadData();
			}
		}

		#endregion
		private void ButtonClose_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void btnSameStep_Click(object sender, System.EventArgs e)
		{
			if(Resource.ShowOkCancel("Sure_SAME_STEPITEMS"))
			{
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
				for (int i=this.m_GridItems.Rows.Count-1;i>=this.m_GridItems.Rows.Fixed;i--)
				{
					// int.MaxValue is passed through as the CanDo argument of PrjModule;
					// SameProject only runs the UPDATE_ITEMS_TOMAIN script and does not
					// recalculate.
					SameProject(this.m_GridItems[i,2].ToString(),int.MaxValue,this.m_GridItems[i,3].ToString());
				}
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

				Resource.ShowMessage("SAME_STEPITEMSOK");
			}
		}
	
		/// <summary>
		/// Opens each scheme database as its own module, applies UPDATE_ITEMS_TOMAIN formatted with
		/// the main database name, and when ISCompute is set opens a window for it and runs the
		/// full calculation under a progress window.
		/// </summary>
		private void ComputProject(string dbName,int CanDo,string ItemName,bool ISCompute)
		{
			// If a FormItem for this database is already open among the MDI children, it is
			// restored and activated and the method returns without updating or computing.
			// Children that are not FormItem throw on the cast and are skipped.
			foreach (Form frm in _PMoudle.TheItemForm.MdiChildren)						
			{
				try
				{
					if (((FormItem)frm).DbName.Equals(dbName))
					{
						frm.WindowState=System.Windows.Forms.FormWindowState.Normal;
						frm.Activate();
						return;
					}
				}
				catch(System.Exception)
				{
				}
			}
			// The name prefix picks the module type: GS gives 2 with FuncCalcluteAllSL, SD gives
			// 1, and any other name gives 4; the last two use FuncCalcluteAll.
			if (dbName.ToUpper().StartsWith("GS")) 
			{					
				PrjModule PMoudle=new PrjModule(dbName,CanDo,2);
				// A Version of 0 or less means the module could not identify the database, so the
				// scheme is reported by name and skipped.
				if (PMoudle.Version<=0)
				{
					Resource.ShowMessage("Unknown_Version_Compare",ItemName);
					return;
				}
				PMoudle.ExecuteNonQuery(CommandType.Text, Resource.Items["UPDATE_ITEMS_TOMAIN",_conn.Database]);//最新修正清单
				if (ISCompute)
				{
					FormItem formGS=new FormItem(PMoudle,2);
					formGS.DbName=dbName;
					formGS.Icon=(System.Drawing.Icon)UI.UIResource.Resource["Talrelia2.Ico"];
					PMoudle.TheItemForm=formGS;
					formGS.MdiParent=_PMoudle.TheItemForm.MdiParent;
					formGS.Text="水利概算";
					formGS.Show();
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
					// Progress uses a scale of 10 main steps, and stepFunc lets the calculation
					// advance that bar.
					CalculateProcess mCP = new CalculateProcess(ItemName);
					mCP.Show();
					mCP.MainBarMax = 10;
					StepFunc stepFunc = new StepFunc(mCP.MainBarStepGo);
					formGS.FuncCalcluteAllSL(stepFunc);
					mCP.Close();
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

				}
			}
			else if (dbName.ToUpper().StartsWith("SD")) 
			{
				PrjModule PMoudle=new PrjModule(dbName,CanDo,1);
				if (PMoudle.Version<=0)
				{
					Resource.ShowMessage("Unknown_Version_Compare",ItemName);
					return;
				}
				PMoudle.ExecuteNonQuery(CommandType.Text, Resource.Items["UPDATE_ITEMS_TOMAIN",_conn.Database]);//最新修正清单
				if (ISCompute)
				{
					FormItem formSD=new FormItem(PMoudle,1);
					formSD.DbName=dbName;
					formSD.Icon=(System.Drawing.Icon)UI.UIResource.Resource["Talrelia2.Ico"];
					PMoudle.TheItemForm=formSD;
					formSD.MdiParent=_PMoudle.TheItemForm.MdiParent;
					formSD.Text="水电概算";
					formSD.Show();
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
					CalculateProcess mCP = new CalculateProcess(ItemName);
					mCP.Show();
					mCP.MainBarMax = 10;
					StepFunc stepFunc = new StepFunc(mCP.MainBarStepGo);
					formSD.FuncCalcluteAll(stepFunc);
					mCP.Close();
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

				}
			}
			else
			{
				PrjModule PMoudle=new PrjModule(dbName,CanDo,4);		
				if (PMoudle.Version<=0)
				{
					Resource.ShowMessage("Unknown_Version_Compare",ItemName);
					return;
				}
				PMoudle.ExecuteNonQuery(CommandType.Text, Resource.Items["UPDATE_ITEMS_TOMAIN",_conn.Database]);//最新修正清单
				if (ISCompute)
				{
					FormItem formSD=new FormItem(PMoudle,4);
					formSD.DbName=dbName;
					formSD.Icon=(System.Drawing.Icon)UI.UIResource.Resource["Talrelia2.Ico"];
					PMoudle.TheItemForm=formSD;
					formSD.MdiParent=_PMoudle.TheItemForm.MdiParent;
					formSD.Text="水电报价";
					formSD.Show();
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
					CalculateProcess mCP = new CalculateProcess(ItemName);
					mCP.Show();
					mCP.MainBarMax = 10;
					StepFunc stepFunc = new StepFunc(mCP.MainBarStepGo);
					formSD.FuncCalcluteAll(stepFunc);
					mCP.Close();
					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

				}
			}	
		}
		
		private void SameProject(string dbName, int CanDo,string ItemName)
		{
			ComputProject(dbName,CanDo,ItemName,false);
		}

		/// <summary>
		/// Recalculates the main project in its existing window first, then each listed scheme,
		/// walking the grid from the last row up.
		/// </summary>
		private void btnComputeAll_Click(object sender, System.EventArgs e)
		{
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
			CalculateProcess mCP = new CalculateProcess("主项目");
			mCP.Show();
			mCP.MainBarMax = 10;
			StepFunc stepFunc = new StepFunc(mCP.MainBarStepGo);
			// This prefix check on the main database is case-sensitive, while ComputProject
			// upper-cases scheme names before testing.
			if (_conn.Database.StartsWith("GS")) 
				_PMoudle.TheItemForm.FuncCalcluteAllSL(stepFunc);
			else
				_PMoudle.TheItemForm.FuncCalcluteAll(stepFunc);
			mCP.Close();
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
			
			for (int i=this.m_GridItems.Rows.Count-1;i>=this.m_GridItems.Rows.Fixed;i--)
			{
				ComputProject(this.m_GridItems[i,2].ToString(),int.MaxValue,this.m_GridItems[i,3].ToString(),true);
			}
		}

		private void btnShowStepGys_Click(object sender, System.EventArgs e)
		{
			// Index 0 holds the current database, and each data row i from Rows.Fixed onward fills
			// index i, so with one header row the array is the main database followed by every
			// listed scheme.
			string[] _dataBaseName =new string[m_GridItems.Rows.Count];
			_dataBaseName[0]=_conn.Database;
			for (int i=m_GridItems.Rows.Fixed;i<=m_GridItems.Rows.Count-1;i++) 
			{
				_dataBaseName[i]=m_GridItems.Rows[i][2].ToString();
			}
			stepGysItemCompare stepDlg=new stepGysItemCompare(_dataBaseName,_PMoudle);
			stepDlg.ShowDialog();
		}
		#endregion

	}
}

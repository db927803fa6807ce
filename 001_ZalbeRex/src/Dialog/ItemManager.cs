/*
 * Shows the current user's item databases in a grid and lets the user restore old .mdf files,
 * export and import .dat backups, delete items, archive items, convert items and give up access to
 * items. The Load handler fills the grid from ItemsList: column 1 holds the owner, 2 the item
 * name, 3 the type and 4 the location. Each row's UserData holds the database name, and every
 * later handler uses it as the key for SQL, backup and restore calls. An Application.Idle handler
 * keeps the buttons in step with the selection and with row ownership. Handlers work through
 * DBUtility and SqlHelper on FoundationConnstr.ConnStr, then add or remove grid rows and update
 * the user-item table.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Data.SqlClient;
using System.IO;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using VbLibrary;
using VbLibrary.DataLayer;
using System.Runtime.InteropServices;
using ZalbeRex.Function;
namespace ZalbeRex.Dialog
{
	/// <summary>
	/// 项目管理
	/// </summary>
	public class ItemManager : BaseForm
	{
		internal System.Windows.Forms.Panel Panel1;
		internal System.Windows.Forms.Button ButtonRestore;
		internal System.Windows.Forms.Button ButtonClose;
		internal System.Windows.Forms.Button ButtonDelete;
		internal System.Windows.Forms.Button ButtonImport;
		internal System.Windows.Forms.Button ButtonExport;
		internal System.Windows.Forms.GroupBox GroupBoxItems;
		private System.Windows.Forms.FolderBrowserDialog folderDialog;
		private System.Windows.Forms.SaveFileDialog saveDlg;
		private System.Windows.Forms.OpenFileDialog openDialog;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Filled in ItemManager_Load; its name, database, file and user lists are read side by
		/// side with the same index.
		/// </summary>
		private VbLibrary.DataLayer.ItemsList itemLst = null;
        internal System.Windows.Forms.Button btnSave;
          public BaseGrid m_GridItems;
        /// <summary>
        /// GetItemSet takes its value from here and sets ItemDatabaseName and ItemName from the
        /// selected row before btnSave_Click writes it to the XML file.
        /// </summary>
        ZalbeRex.Struct.ItemManagerSet m_ItemSet = new ZalbeRex.Struct.ItemManagerSet();
        internal System.Windows.Forms.Button btnSaveManager;
        internal System.Windows.Forms.Button btnChangeItem;
        internal System.Windows.Forms.Button btnAbility;

		public ItemManager()
		{
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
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
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ItemManager));
            this.Panel1 = new System.Windows.Forms.Panel();
            this.btnChangeItem = new System.Windows.Forms.Button();
            this.btnSaveManager = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.ButtonRestore = new System.Windows.Forms.Button();
            this.ButtonClose = new System.Windows.Forms.Button();
            this.ButtonDelete = new System.Windows.Forms.Button();
            this.ButtonImport = new System.Windows.Forms.Button();
            this.ButtonExport = new System.Windows.Forms.Button();
            this.GroupBoxItems = new System.Windows.Forms.GroupBox();
            this.m_GridItems = new ZalbeRex.BaseGrid();
            this.folderDialog = new System.Windows.Forms.FolderBrowserDialog();
            this.saveDlg = new System.Windows.Forms.SaveFileDialog();
            this.openDialog = new System.Windows.Forms.OpenFileDialog();
            this.btnAbility = new System.Windows.Forms.Button();
            this.Panel1.SuspendLayout();
            this.GroupBoxItems.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).BeginInit();
            this.SuspendLayout();
            // 
            // Panel1
            // 
            this.Panel1.Controls.Add(this.btnChangeItem);
            this.Panel1.Controls.Add(this.btnSaveManager);
            this.Panel1.Controls.Add(this.btnSave);
            this.Panel1.Controls.Add(this.ButtonRestore);
            this.Panel1.Controls.Add(this.ButtonClose);
            this.Panel1.Controls.Add(this.ButtonDelete);
            this.Panel1.Controls.Add(this.ButtonImport);
            this.Panel1.Controls.Add(this.ButtonExport);
            this.Panel1.Controls.Add(this.btnAbility);
            this.Panel1.Dock = System.Windows.Forms.DockStyle.Right;
            this.Panel1.Location = new System.Drawing.Point(738, 0);
            this.Panel1.Name = "Panel1";
            this.Panel1.Size = new System.Drawing.Size(104, 460);
            this.Panel1.TabIndex = 1;
            // 
            // btnChangeItem
            // 
            this.btnChangeItem.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnChangeItem.Location = new System.Drawing.Point(8, 112);
            this.btnChangeItem.Name = "btnChangeItem";
            this.btnChangeItem.Size = new System.Drawing.Size(88, 23);
            this.btnChangeItem.TabIndex = 7;
            this.btnChangeItem.Text = "项目转换";
            this.btnChangeItem.Click += new System.EventHandler(this.btnChangeItem_Click);
            // 
            // btnSaveManager
            // 
            this.btnSaveManager.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnSaveManager.Location = new System.Drawing.Point(8, 152);
            this.btnSaveManager.Name = "btnSaveManager";
            this.btnSaveManager.Size = new System.Drawing.Size(88, 23);
            this.btnSaveManager.TabIndex = 6;
            this.btnSaveManager.Text = "存档管理";
            this.btnSaveManager.Click += new System.EventHandler(this.btnSaveManager_Click);
            // 
            // btnSave
            // 
            this.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnSave.Location = new System.Drawing.Point(8, 184);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(88, 23);
            this.btnSave.TabIndex = 5;
            this.btnSave.Text = "存档(&S)";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // ButtonRestore
            // 
            this.ButtonRestore.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonRestore.Location = new System.Drawing.Point(8, 224);
            this.ButtonRestore.Name = "ButtonRestore";
            this.ButtonRestore.Size = new System.Drawing.Size(88, 23);
            this.ButtonRestore.TabIndex = 4;
            this.ButtonRestore.Text = "加载(&E)";
            this.ButtonRestore.Click += new System.EventHandler(this.ButtonRestore_Click);
            // 
            // ButtonClose
            // 
            this.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonClose.Location = new System.Drawing.Point(8, 368);
            this.ButtonClose.Name = "ButtonClose";
            this.ButtonClose.Size = new System.Drawing.Size(88, 23);
            this.ButtonClose.TabIndex = 3;
            this.ButtonClose.Text = "关闭(&C)";
            this.ButtonClose.Click += new System.EventHandler(this.ButtonClose_Click);
            // 
            // ButtonDelete
            // 
            this.ButtonDelete.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonDelete.Location = new System.Drawing.Point(8, 336);
            this.ButtonDelete.Name = "ButtonDelete";
            this.ButtonDelete.Size = new System.Drawing.Size(88, 23);
            this.ButtonDelete.TabIndex = 2;
            this.ButtonDelete.Text = "删除(&D)";
            this.ButtonDelete.Click += new System.EventHandler(this.ButtonDelete_Click);
            // 
            // ButtonImport
            // 
            this.ButtonImport.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonImport.Location = new System.Drawing.Point(8, 296);
            this.ButtonImport.Name = "ButtonImport";
            this.ButtonImport.Size = new System.Drawing.Size(88, 23);
            this.ButtonImport.TabIndex = 1;
            this.ButtonImport.Text = "导入(&I)";
            this.ButtonImport.Click += new System.EventHandler(this.ButtonImport_Click);
            // 
            // ButtonExport
            // 
            this.ButtonExport.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.ButtonExport.Location = new System.Drawing.Point(8, 256);
            this.ButtonExport.Name = "ButtonExport";
            this.ButtonExport.Size = new System.Drawing.Size(88, 23);
            this.ButtonExport.TabIndex = 0;
            this.ButtonExport.Text = "导出(&E)";
            this.ButtonExport.Click += new System.EventHandler(this.ButtonExport_Click);
            // 
            // GroupBoxItems
            // 
            this.GroupBoxItems.Controls.Add(this.m_GridItems);
            this.GroupBoxItems.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GroupBoxItems.Location = new System.Drawing.Point(0, 0);
            this.GroupBoxItems.Name = "GroupBoxItems";
            this.GroupBoxItems.Size = new System.Drawing.Size(738, 460);
            this.GroupBoxItems.TabIndex = 5;
            this.GroupBoxItems.TabStop = false;
            this.GroupBoxItems.Text = "项目列表";
            // 
            // m_GridItems
            // 
            this.m_GridItems.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
                "d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;}" +
                "\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignFix" +
                "ed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridItems.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridItems.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_GridItems.ExtendLastCol = true;
            this.m_GridItems.GridCaption = "";
            this.m_GridItems.GridName = "GRIDSTATUS_ManageItem";
            this.m_GridItems.isFresh = false;
            this.m_GridItems.Location = new System.Drawing.Point(3, 17);
            this.m_GridItems.Name = "m_GridItems";
            this.m_GridItems.ParentGrid = null;
            this.m_GridItems.PrimaryKeyName = "";
            this.m_GridItems.Rows.DefaultSize = 18;
            this.m_GridItems.ShowCursor = true;
            this.m_GridItems.Size = new System.Drawing.Size(732, 440);
            this.m_GridItems.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{Back" +
                "Color:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,Control" +
                "Dark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdi" +
                "tor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Bei" +
                "ge;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Bot" +
                "h;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDark" +
                "Dark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSu" +
                "btotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlD" +
                "arkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\t" +
                "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridItems.TabIndex = 1;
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
            // btnAbility
            // 
            this.btnAbility.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnAbility.Location = new System.Drawing.Point(8, 72);
            this.btnAbility.Name = "btnAbility";
            this.btnAbility.Size = new System.Drawing.Size(88, 23);
            this.btnAbility.TabIndex = 7;
            this.btnAbility.Text = "取消权限";
            this.btnAbility.Click += new System.EventHandler(this.btnAbility_Click);
            // 
            // ItemManager
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(842, 460);
            this.Controls.Add(this.GroupBoxItems);
            this.Controls.Add(this.Panel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ItemManager";
            this.ShowInTaskbar = false;
            this.Text = "项目管理";
            this.Load += new System.EventHandler(this.ItemManager_Load);
            this.Panel1.ResumeLayout(false);
            this.GroupBoxItems.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).EndInit();
            this.ResumeLayout(false);

        }
		#endregion

		private void ItemManager_Load(object sender, System.EventArgs e)
		{
			itemLst=new VbLibrary.DataLayer.ItemsList();
			// Manage receives the logged-in user name and fills the parallel lists read in the
			// loop below.
			itemLst.Manage(VbLibrary.DataLayer.FoundationConnstr.UserName);

			// Column 0 stays the narrow fixed row-header column set in ColumnInfo, and columns 1
			// to 4 hold text.
			m_GridItems.Cols.Count=5;
			m_GridItems.Cols[1].DataType=System.Type.GetType("string");
			m_GridItems.Cols[2].DataType=System.Type.GetType("string");
			m_GridItems.Cols[3].DataType=System.Type.GetType("string");
			m_GridItems.Cols[4].DataType=System.Type.GetType("string");

			m_GridItems.Cols[2].Caption="项目名称";
			m_GridItems.Cols[3].Caption="类型";
			m_GridItems.Cols[4].Caption="保存位置";
			m_GridItems.Cols[1].Caption="用户";
			// Keeps only the fixed header row, so any earlier data rows are dropped before
			// refilling.
			m_GridItems.Rows.Count=1;

			// Index i reads ItemNameList, DBNameList, FileNameList and SetupUserList together, so
			// each of them needs at least ItemNameList.Count entries.
			for(int i=0;i<itemLst.ItemNameList.Count;i++)
			{
				Row row=m_GridItems.Rows.Add();
				row[2]=(object)itemLst.ItemNameList[i];

				// The type comes from the two-letter database prefix, for example "SDxxx" gets the
				// hydro text; a name starting with anything other than SD, SJ or GS leaves column
				// 3 empty.
				if(itemLst.DBNameList[i].ToString().Trim().StartsWith("SD"))
					row[3]="水电概算";
				if(itemLst.DBNameList[i].ToString().Trim().StartsWith("SJ"))
					row[3]="风电场、光伏发电工程概算";
				if(itemLst.DBNameList[i].ToString().Trim().StartsWith("GS"))
					row[3] = "水利概算";
				
				((RowCol)row).UserData=itemLst.DBNameList[i];
				row[4]=itemLst.FileNameList[i];
				row[1]=itemLst.SetupUserList[i];
			}

			m_GridItems.Cols[3].Sort=SortFlags.Ascending;
			m_GridItems.AutoSizeCols();

			// From now on the button states are recomputed each time the application goes idle.
			System.Windows.Forms.Application.Idle+=new EventHandler(Application_Idle);
		}

		private void Application_Idle(object sender, EventArgs e)
		{
			try
			{
				// Every button except Close and Ability follows whether the grid selection is
				// valid.
				bool Valid =m_GridItems.IsSelectionValid();

				btnChangeItem.Enabled=Valid;
				btnSave.Enabled=Valid;
				btnSaveManager.Enabled=Valid;

				ButtonDelete.Enabled=Valid;
				ButtonExport.Enabled=Valid;
				ButtonRestore.Enabled=Valid;
				// Delete is turned off for rows owned by someone else unless the user is exactly
				// "admin"; for example, userA on a row owned by userB sees Delete disabled. This
				// comparison is case-sensitive, while ButtonDelete_Click lowercases both names.
				if(Valid&&!(m_GridItems[m_GridItems.Row,1].ToString().Equals(FoundationConnstr.UserName))&&!(FoundationConnstr.UserName.Equals("admin")))
					ButtonDelete.Enabled=false;	
			}
			catch(Exception ex)
			{
				// An exception, for example from a null owner cell, leaves the buttons as they
				// were set before the throw.
				return;
			}
			
		}

		/// <summary>
		/// 从目录中取出所旧项目文件，并还原出来
		/// </summary>
		/// <param name="dir"></param>
		/// <returns></returns>
		private int RestoreOldFiles(string dir)
		{
			try
			{
				// Counts successful restores in this folder and adds the counts returned by the
				// recursive calls on each subfolder.
				int result=0;
				string[] files =Directory.GetFiles(dir);
				for(int i=0;i<files.Length;i++)
				{
					FileInfo fi=new FileInfo(files[i]);
					// Only files with the .mdf extension, a 38-character name and an SJ, SD or GS
					// prefix (in any case) are taken. The database name is the first 34
					// characters, which is the file name without ".mdf" (34 + 4 = 38).
					if(fi.Extension.ToLower()==".mdf"&&fi.Name.Length==38)
						if(fi.Name.Substring(0,2).ToUpper()=="SJ"||fi.Name.Substring(0,2).ToUpper()=="SD"||fi.Name.Substring(0,2).ToUpper()=="GS")
							if(RestoreFile(files[i],fi.Name.Substring(0,34)))
								result++;
				}
				string[] dirs =Directory.GetDirectories(dir);
				for(int i=0;i<dirs.Length;i++)
					result+=RestoreOldFiles(dirs[i]);
				return result;
			}
			catch(Exception ex)
			{
				// Any exception at this level is reported and yields 0, so files already restored
				// here are not counted, while parent levels keep their own totals.
				ExceptionFinction.HandleOtherExption(ex,this);
				return 0;
			}
			
		}

		private bool RestoreFile(string fileName,string dbName)
		{
			bool result;
			string itemName="";
			string newName="";
			try
			{
				// A database that already exists under this name is skipped and counts as a
				// failure.
				if(DBUtility.ExistsDbName(dbName))
					result=false;//如果数据库已经存在，则不再恢复，返回失败。
				else
				{
					try
					{
						// Removes the matching log file beside the data file, for example "X.mdf"
						// gives "X_log.LDF". Any error, such as a missing file, is ignored.
						System.IO.File.Delete(fileName.Substring(0,fileName.Length-4)+"_log.LDF");
					}
					catch(Exception ex)
					{
					}
					DBUtility.RestoreOneDb(dbName,fileName);
					// Success is decided by whether the database exists after the restore, not by
					// anything RestoreOneDb returns.
					result=DBUtility.ExistsDbName(dbName);
					if(result)
					{
						// Reads the item name from the restored database; a null result leaves the
						// name as "".
						object objItemName=SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr,
							CommandType.Text,string.Format("SELECT ITEMNAME FROM {0}..ITEMSETUP",dbName).ToString());
						if(objItemName!=null)
							itemName=objItemName.ToString();
						newName=itemName;
						int i=1;
						// Appends the counter while a database with that name exists, so "Plan"
						// becomes "Plan1" and then "Plan12", writing each attempt into ITEMSETUP.
						while(DBUtility.ExistsDbName(newName))
						{
							newName+=i.ToString();
							SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr,CommandType.Text,
								string.Format("UPDATE {0}..ITEMSETUP SET ITEMNAME = '{1}'",dbName,newName.Replace("'","''")));
							i++;
						}
					}
					
					// Runs whether or not the existence check succeeded. The new row gets only the
					// name and the database key; the owner, type and location cells stay empty.
					DBUtility.ClearUsers(dbName);

					Row row=m_GridItems.Rows.Add();
					row[2]=(object)newName;
					((RowCol)row).UserData=(object)dbName;
				}
			}
			catch(Exception ex)
			{
				// Any exception counts as failure, even if a grid row was already added.
				result=false;
			}
			return result;
		}

		public static string ImportItem(string fileName)
		{

			// RestoreDataBase fills this through ref; the caller gets it back on success and "" on
			// failure.
			String dbName = "";
			try
			{
				if (DBUtility.RestoreDataBase(ref dbName,fileName,DBUtility.GetItemDir()))
				{
					object objItemName=SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr,
						CommandType.Text,string.Format("SELECT ITEMNAME FROM {0}..ITEMSETUP",dbName));
					// Every update below runs only when the restored item name clashes with an
					// existing one; otherwise the database is kept as restored.
					if(DBUtility.ExistsItemName(objItemName.ToString(),dbName))
					{
						// Sets the stored name to the database name first; the name the user
						// confirms below replaces it.
						SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr,
							CommandType.Text,string.Format("UPDATE {0}..ITEMSETUP SET ITEMNAME = '{1}'",dbName,dbName.Replace("'","''")));

						string itemName="";
						// Repeats until the user gives a non-empty name that is not taken; an
						// empty answer prompts again. The proposed default is the file name
						// without extension, for example "C:\bak\Plan.dat" gives "Plan".
						while(itemName.Length==0)
						{
							itemName=GetInput.GetInputString(Resource.Items["INPUT"],Resource.Items["INPUT_ITEM_NAME"],Path.GetFileNameWithoutExtension(fileName));

							if(itemName.Length>0&&DBUtility.ExistsItemName(itemName,dbName))
							{
								Resource.ShowMessage("ITEM_NAME_EXIT");
								itemName="";
							}
						}

						SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr,
							CommandType.Text,string.Format("UPDATE {0}..ITEMSETUP SET ITEMNAME = '{1}'",dbName,itemName.Replace("'","''")));
                        try
                        {
                            // Applies the schema script from VersionControl for this database; a
                            // failure, for example when the change is already there, is ignored.
                            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, VersionControl.Resource.Items["20080910_Alter_ItemSetUp(With{0})", dbName]);
                        }
                        catch 
                        { }
                        // Clears the main-item link and main-type flag on the imported copy.
                        string strUpdateItemMain = string.Format("UPDATE {0}..ITEMSETUP SET MainItemDataBase =''," +
                                                            "ItemIsmainType=0", dbName);
                        SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text,strUpdateItemMain);

                        // Empties ItemCompare only when that table exists in the imported
                        // database.
                        string strSql = string.Format("if exists (SELECT * FROM {0}..sysobjects where id = object_id(N'{0}.[DBO].[ItemCompare]')) Begin DELETE FROM {1}..ItemCompare END ", dbName,dbName);
						SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text,strSql);
					}
				}
			}
			catch(Exception ex)
			{
                string errorMessage = ex.Message;
                // A specific server message that appears after position 0 of the error text gets
                // its own explanation; any other error gets the generic import failure.
                if (errorMessage.IndexOf("只允许指定 64 个设备") > 0)
                {
                    MessageBox.Show("该项目可能为sql2008环境下的项目，当前环境为sql2000，项目不能导入。", "提示");
                }
                else
                { Resource.ShowMessage("IMPORT_ITEM_FAILED"); }
				// Clearing the name tells callers such as ButtonImport_Click that nothing was
				// imported.
				dbName="";
			}
			return dbName;
		}

		private void ButtonRestore_Click(object sender, System.EventArgs e)
		{
			// Restoring from data files is refused unless DBUtility reports a local server.
			if(!DBUtility.IsLocal())
			{
				Resource.ShowMessage("OP_ONLY_LOCAL");
				return;
			}

			// When no folder was chosen before, the first drive that has MsSqlServer\MSSQL\Data
			// becomes the start folder, for example "C:\MsSqlServer\MSSQL\Data".
			if(folderDialog.SelectedPath.Trim().Length<=0)
			{
				string filePath="";
				foreach(string drv in Directory.GetLogicalDrives())
				{
					filePath=drv+@"MsSqlServer\MSSQL\Data"; 
					if(Directory.Exists(filePath))
					{
						folderDialog.SelectedPath=filePath;
						break;
					}
				}
			}
			// Otherwise it falls back to the drive root of the startup path, for example "D:\App"
			// gives "D:\". The dialog keeps its last folder between clicks.
			if(folderDialog.SelectedPath.Trim().Length<=0)
				folderDialog.SelectedPath=Application.StartupPath.Substring(0,3);
			
			if (DialogResult.OK ==folderDialog.ShowDialog())
			{
				
				Cursor.Current=Cursors.WaitCursor;
				int restOldFile=RestoreOldFiles(folderDialog.SelectedPath);
				Cursor.Current=Cursors.Default;

				// The user-item table is refreshed from the server's database list only when at
				// least one file was restored.
				if(restOldFile>0)
				{
					Resource.ShowMessage("RESTORE_OLD_OK",restOldFile);

                    //项目建立，更新用户项目表
                    DBUtility.TalreliaMasterDetailInsertfromSysDatabase();
				}
				else
					Resource.ShowMessage("RESTORE_OLD_FAILED");
			}
		}

		private void ButtonExport_Click(object sender, System.EventArgs e)
		{
			saveDlg.DefaultExt="dat";
			saveDlg.FileName="批量导出项目";
			saveDlg.Filter="导出项目|*.dat";
			if(DialogResult.OK ==saveDlg.ShowDialog())
            {
                try
                {
                    // Removes any file at the chosen path; deletion errors are ignored.
                    if (File.Exists(saveDlg.FileName))
                        File.Delete(saveDlg.FileName);
                }
                catch (Exception ex)
                {
                }
            }
			else
				return;

			this.Refresh();
			Cursor.Current=Cursors.WaitCursor;

			string filePath=saveDlg.FileName;
			// Only the folder of the chosen path is used, for example "C:\out\x.dat" gives
			// "C:\out\"; each item gets its own file name below.
			filePath=filePath.Substring(0,filePath.LastIndexOf("\\")+1);


			// The timestamp is year-month-day- followed by the long time with colons turned into
			// spaces, with no zero padding added.
			string timestring=DateTime.Now.Year+"-"+DateTime.Now.Month+"-"+DateTime.Now.Day+"- "+DateTime.Now.ToLongTimeString().Replace(":"," ");
			string errMsg="";

			// Covers each row from the top to the bottom of the selection. Files are named
			// "(owner)(type)name(timestamp).dat", and failed items are gathered as "【name】" lines
			// for one summary message.
			for(int i=m_GridItems.Selection.TopRow;i<=m_GridItems.Selection.BottomRow;i++)
			{
                if (!DBUtility.BackupDataBase(((RowCol)m_GridItems.Rows[i]).UserData.ToString(), filePath + "(" + m_GridItems.Rows[i][1].ToString() + ")(" + m_GridItems.Rows[i][3].ToString() + ")" + m_GridItems.Rows[i][2].ToString() + "(" + timestring + ")" + ".dat"))
                    errMsg += "【" + m_GridItems.Rows[i][2].ToString() + "】" + "\r";
			}
			if(errMsg!="")
				Resource.ShowMessage("EMPORT_ITEM_FAILED_ALL",errMsg);
			else
				Resource.ShowMessage("EMPORT_ITEM_FAILED_ALL_OK");

			Cursor.Current=Cursors.Default;
		}

		private void ButtonImport_Click(object sender, System.EventArgs e)
		{
			openDialog.DefaultExt="dat";
			openDialog.FileName="";
			openDialog.Filter="导入项目|*.dat";
			if(DialogResult.OK ==openDialog.ShowDialog())
			{
				this.Refresh();
				Cursor.Current=Cursors.WaitCursor;
				string dbName=ImportItem(openDialog.FileName);
				// ImportItem returns "" on failure, so only a real database name adds a row.
				if(dbName!=null&&dbName.Length>0)
				{
					DataTable itemDt =SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr,CommandType.Text,
						string.Format("SELECT ITEMNAME ,Rationsort FROM {0}..ITEMSETUP",dbName)).Tables[0];
					Row row =m_GridItems.Rows.Add();
					row[2]=(itemDt==null?"":itemDt.Rows[0][0].ToString());
					// Unlike rows filled at load, column 4 holds the database name instead of a
					// file location, and the importer becomes the owner.
					row[4]=(object)dbName;
					((RowCol)row).UserData=(object)dbName;
					row[1]=FoundationConnstr.UserName;
					if(dbName.Trim().StartsWith("SD"))
						row[3]="水电概算";
					if(dbName.Trim().StartsWith("SJ"))
						row[3]="风电场、光伏发电工程概算";
					if(dbName.Trim().StartsWith("GS"))
						row[3] = "水利概算";
					// Rationsort is cast straight to int and passed to the user-item table update
					// with the item folder and the fixed -1 argument.
					int ration=(itemDt==null?-1:(int)itemDt.Rows[0][1]);

					//项目建立，更新用户项目表
                    DBUtility.TalreliaMasterDetailImportSaveAs(dbName, DBUtility.GetItemDir(), (string)row[2], -1, ration);
				}
				Cursor.Current=Cursors.Default;
			}
		}

		private void ButtonDelete_Click(object sender, System.EventArgs e)
		{
			// Does nothing when the cursor is on the header row or past the last row.
			if(m_GridItems.Row<m_GridItems.Rows.Fixed||m_GridItems.Row>=m_GridItems.Rows.Count)
				return;

            // Admin may delete another user's item only when no itemuser row in that database
            // gives admin a non-zero ability.
            if (FoundationConnstr.UserName.ToLower().Equals("admin") && !m_GridItems.Rows[m_GridItems.Row][1].ToString().ToLower().Equals("admin"))
            {
                string check = "select count(*) from {0}..itemuser where  userName='admin' and ability<>0 ";
                check = string.Format(check, ((RowCol)m_GridItems.Rows[m_GridItems.Row]).UserData.ToString());
                if (CommonCSharp.Function.ToInt(SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr, CommandType.Text, check), false) >= 1)
                {
                    Resource.ShowError("WAR_CANNOT_DELETEITEM_A");
                    return;
                }
            }
            // Any other user may delete only items whose owner matches their name, ignoring case.
            if (!FoundationConnstr.UserName.ToLower().Equals("admin") && FoundationConnstr.UserName.ToLower() != m_GridItems.Rows[m_GridItems.Row][1].ToString().ToLower())
            {
                Resource.ShowError("WAR_CANNOT_DELETEITEM_A");
                return;
            }
			if(Resource.ShowYesNo("SURE_DELETE_ITEM",m_GridItems[m_GridItems.Row,2]))
			{
			    bool  delSucceed  = false;
				try
				{
					Cursor.Current=Cursors.WaitCursor;
					SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr,CommandType.Text,
						"DROP DATABASE ["+((RowCol)m_GridItems.Rows[m_GridItems.Row]).UserData.ToString().Replace("]","]]")+"]");
                    delSucceed = true;
				}
				catch(Exception ex)
				{
                    Resource.ShowError("WAR_CANNOT_DELETEITEM");
				}
				finally
				{
					Cursor.Current=Cursors.Default;
				}
                // The user-item table and the grid change only after DROP DATABASE succeeded.
                if (delSucceed)
                {
                    //项目删除，更新用户项目表
                    DBUtility.TalreliaMasterDetailDEletefromSysDatabase(((RowCol)m_GridItems.Rows[m_GridItems.Row]).UserData.ToString());

                    m_GridItems.Rows.Remove(m_GridItems.Row);
                }
			}
		}

		private void ButtonClose_Click(object sender, System.EventArgs e)
		{
			Close();
		}
        #region

        private void btnSave_Click(object sender, EventArgs e)
        {
            try
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                // The archive list lives in ItemListConfig.xml in the backup folder. If the file
                // is missing from the configured folder, the default folder is used, which also
                // resets the stored setting.
                string strFileName = "ItemListConfig.xml";
                string strPath = GetFileDirFromXML(true);
                if (!System.IO.File.Exists(strPath + "\\"+strFileName))
                {
                    strPath = GetFileDirFromXML(false);
                }
                string fileName = strPath + "\\" + strFileName;
                string[] oldDatabases=(string[])ConfigManager.Read(fileName, "DataBaseNameList");
                object o = this.m_GridItems.Rows[m_GridItems.Row].UserData;
                bool isExistOldDatabases=false;
                if(oldDatabases!=null)
                { 
                    for(int i=0;i<oldDatabases.Length;i++)
                    {
                        // Compares each stored string with the row's UserData object, so a match
                        // needs the same database name string.
                        if(oldDatabases[i].Equals(o))
                            isExistOldDatabases=true;
                    }
                }

                if (!isExistOldDatabases)
                {
                    string[] strs = new string[1];
                    if(oldDatabases==null)
                       strs[0] = o.ToString();
                    else
                    {
                        // Grows the list by one, for example ["SDa","SJb"] plus "GSc" gives three
                        // entries with the new name last.
                        strs=new string[oldDatabases.Length+1];
                        oldDatabases.CopyTo(strs, 0);
                        strs[strs.Length-1] =o.ToString();
                    }

                    ConfigManager.Write(fileName, "DataBaseNameList",strs,false);
                }

                // exportItem backs up the database and returns its name, which becomes the XML
                // section that holds the item name and database name.
                WriteDatabase2XML(fileName, exportItem(strPath));
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

                System.Windows.Forms.MessageBox.Show("项目存档完成！");
            }
            catch (Exception ex)
            {
            }
        }
        #endregion
        public static string GetFileDirFromXML(bool def)
        {
            // With def true and a stored ItemBackUpDir, that value is returned. Otherwise the
            // setting is overwritten with StartupPath\ItembackUp, for example "D:\App\ItembackUp",
            // which is returned.
            String path = System.Windows.Forms.Application.StartupPath+ "\\ItembackUp";
            object objPath = ConfigManager.Read("ItemBackUpDir");
            if (objPath != null && def != false)
            {
                return objPath.ToString();
            }
            else
            {
                ConfigManager.Write("ItemBackUpDir", path);
                return path;
            }
        }
        private string exportItem(string filePath)
        {
            // The backup file is "itemname__dbname" with no extension, in the given folder; an
            // older file there is deleted first and errors are ignored.
            string filename = m_GridItems[m_GridItems.Row, 2] + "__" + m_GridItems.Rows[m_GridItems.Row].UserData.ToString();
            filename = filePath + "\\" + filename;
            try
            {
                if (System.IO.File.Exists(filename))
                    System.IO.File.Delete(filename);
            }
            catch (Exception ex)
            {
            }
            this.Refresh();
            // A failed backup only shows a message; the database name is still returned and
            // recorded by the caller.
            if (!DBUtility.BackupDataBase(m_GridItems.Rows[m_GridItems.Row].UserData.ToString(), filename))
                Resource.ShowMessage("EMPORT_ITEM_FAILED");
            return m_GridItems.Rows[m_GridItems.Row].UserData.ToString();
        }

        private ZalbeRex.Struct.ItemManagerSet GetItemSet()
        {
            ZalbeRex.Struct.ItemManagerSet m_Item = m_ItemSet;
            m_Item.ItemDatabaseName = m_GridItems.Rows[m_GridItems.Row].UserData.ToString();
            m_Item.ItemName = m_GridItems[m_GridItems.Row, 2].ToString();
            return m_Item;
        }
        private void WriteDatabase2XML(string XMLfile,string Section)
        {
            // Writes the ItemManagerSet for the selected row into the section named by Section in
            // the given file.
            ConfigManager.Write(XMLfile, Section, GetItemSet(),false);
        }

        private void btnSaveManager_Click(object sender, EventArgs e)
        {
            // This form closes before the archive manager opens modally.
            this.Close();
            ItemManagerSave itemManagerSave = new ItemManagerSave();
            itemManagerSave.ShowDialog();
        }
        #region "项目转换到2007费用标准"
        //项目转换
        private void btnChangeItem_Click(object sender, EventArgs e)
        {
            //获取当前数据库名称
            string databaseName = m_GridItems.Rows[m_GridItems.Row].UserData.ToString();

            // GS databases cannot be converted.
            if (databaseName.StartsWith("GS"))
            {
                Resource.ShowMessage("CANNOT_CHANGE_SL");
                return;
            }
            // Conversion needs rationsort 100 in FoundationRationSort and is refused for items
            // already at 100.
            int new2007RationIndex = 100;
            //判断当前系统系统是否含有2007标准费用
            string strSelectSort =
                string.Format("SELECT * FROM dbo.FoundationRationSort WHERE RationSort={0}", new2007RationIndex);
            DataSet dsRationSort = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr,
                                                            CommandType.Text, strSelectSort);
            if (dsRationSort.Tables[0].Rows.Count <= 0)
            {
                Resource.ShowMessage("ITEMRATION_NOTEXISTS");
                return;
            }


            //判断当前项目是否为2007
            string strSelectItemRation = string.Format("SELECT RATIONSORT FROM {0}.dbo.ITEMSETUP ", databaseName);
            object objItemRationSort = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr,
                                                            CommandType.Text, strSelectItemRation);
            if (Int32.Parse(objItemRationSort.ToString()) == new2007RationIndex)
            {
                Resource.ShowMessage("ITEM_IS2007");
                return;
            }

            //判断当前版本
            string strSelectVer = string.Format("SELECT verinfo FROM {0}.dbo.ITEMSETUP ", databaseName);
            object objVer = SqlHelper.ExecuteScalar(FoundationConnstr.ConnStr,
                                                    CommandType.Text, strSelectVer);
            // Only items whose verinfo equals 201606 are converted; any other value is reported
            // together with that number.
            if (Int32.Parse(objVer.ToString()) != 201606)
            {
                Resource.ShowMessage("CANNOT_CHANGE_DIFF_VERSION", objVer, 201606);
                return;
            }
            //输入项目名称
            string itemName = GetInput.GetInputString(Resource.Items["INPUT"],
                Resource.Items["ITEM_NAME_SAVEAS"], "");
            // "(2007)" is appended to the entered name, for example "Plan" gives "Plan(2007)"; an
            // empty answer ends the loop and the method.
            if (itemName.Length > 0)
                itemName += "(2007)";
            while (itemName.Length > 0 && DBUtility.ExistsItemName(itemName, ""))
            {
                Resource.ShowMessage("ITEM_NAME_EXIT");
                itemName = GetInput.GetInputString(Resource.Items["INPUT"],
                    Resource.Items["ITEM_NAME_SAVEAS"], "");
                if (itemName.Length > 0)
                    itemName += "(2007)";
            }
            if (itemName.Length == 0)
                return;
            //转换之前先备份修改项目,以免转换失败后又恢复
            string fileName = @"C:\" + Guid.NewGuid().ToString("N");
            // The source database is backed up to a GUID-named file in the C:\ root and then
            // restored as a new database whose name RestoreDataBase returns by ref, so the source
            // stays untouched.
            DBUtility.BackupDataBase(databaseName, fileName);


            //恢复导出的数据库文件
            string dbName = "";
            Cursor.Current = Cursors.WaitCursor;
            if (DBUtility.RestoreDataBase(ref dbName, fileName, DBUtility.GetItemDir()))
            {
                // The conversion script comes from resource CHANGE_ITEM_2007, filled with the new
                // database name and the quote-doubled item name. No grid row is added for the
                // copy.
                SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr,
                    CommandType.Text,
                    string.Format(
                    Resource.Items["CHANGE_ITEM_2007", dbName, itemName.Replace("'", "''")]));
                Resource.ShowMessage("CHANGE_OK", m_GridItems.Rows[m_GridItems.Row][2], itemName);
            }
            else
                Resource.ShowMessage("CHANGE_FAILED");
            // The temporary backup file is deleted whether or not the restore worked.
            DBUtility.DeleteFile(fileName);
            Cursor.Current = Cursors.Default;
        }
        #endregion

        //取消项目权限
        private void btnAbility_Click(object sender, EventArgs e)
        {
            if (m_GridItems.Row >= m_GridItems.Rows.Fixed && m_GridItems.Row < m_GridItems.Rows.Count)
            {
                // Items owned by the current user (ignoring case) cannot be dropped this way.
                if (FoundationConnstr.UserName.ToLower() == m_GridItems.Rows[m_GridItems.Row][1].ToString().ToLower())
                { MessageBox.Show("不能取消自建项目权限！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information); }
                else
                {
                    bool delSucceed = true;
                    if (DialogResult.OK == MessageBox.Show("取消后将不能对该项目进行编辑、审核操作，是否取消该项目权限?", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Information))
                    {
                        string strSQL = "delete from {0}..itemuser where username='{1}'";
                        try
                        {
                            // Deletes the current user's lowercased name from that database's
                            // itemuser table, then removes the row from the grid only if the SQL
                            // succeeded.
                            SqlHelper.ExecuteNonQuery(FoundationConnstr.ConnStr, CommandType.Text, string.Format(strSQL, ((RowCol)m_GridItems.Rows[m_GridItems.Row]).UserData.ToString(), FoundationConnstr.UserName.ToLower().Replace("'", "''")));
                        }
                        catch (Exception ex)
                        {
                            delSucceed = false;
                        }
                        if (delSucceed)
                        {
                            MessageBox.Show("项目权限取消成功！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information); 
                            m_GridItems.Rows.Remove(m_GridItems.Row);
                        }
                        else
                        { MessageBox.Show("项目权限取消失败，请联系项目建立人员。", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information); }
                    }
                }
            }
        }
	}
}

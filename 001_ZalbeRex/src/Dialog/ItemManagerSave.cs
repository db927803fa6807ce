/*
 * Shows the project archive entries kept in an ItemListConfig.xml file in a grid, and lets the
 * user edit, restore, browse or relocate them. The constructor builds the controls, then
 * specialLoad sets up the columns, fills the grid through loadData and only then attaches the grid
 * event handlers. Every file operation starts from getFilePath, and the folder part of that path
 * is where the matching .dat files are looked for. Entries are keyed by their database name, which
 * sits in a hidden column. An edit writes its row back at once, and Save writes every row again.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using VbLibrary;
using System.Runtime.InteropServices;
using C1.Win.C1FlexGrid;
using ZalbeRex.Struct;
using System.Windows.Forms;

namespace ZalbeRex.Dialog
{
    /// <summary>
    /// Dialog whose grid rows mirror the config entries listed under "DataBaseNameList" in the
    /// current archive folder.
    /// </summary>
    public class ItemManagerSave :BaseForm
    {
        private System.Windows.Forms.Button btnSave;
        public BaseGrid m_GridItemSave;
        private System.Windows.Forms.Button btnGoback;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblItemList;
        private System.Windows.Forms.SaveFileDialog saveFileDialogZip;
        private System.Windows.Forms.Label lblsetFile;
        private System.Windows.Forms.TextBox txtSetFile;
        private System.Windows.Forms.Button btnChangePath;
        private System.Windows.Forms.Button btnLookFile;
        private System.Windows.Forms.TextBox txtSummery;
        private System.Windows.Forms.Label label1;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        
        /// <summary>
        /// Win32 ShellExecute, used only to open the archive folder in the shell; nShowCmd 3 is
        /// SW_SHOWMAXIMIZED.
        /// </summary>
        [DllImport("shell32.dll", EntryPoint = "ShellExecute", CharSet = CharSet.Auto)]
        public static extern int ShellExecute(IntPtr hwnd,
        String lpOperation,
        String lpFile,
        String lpParameters,
        String lpDirectory,
        int nShowCmd);
        /// <summary>
        /// InitializeComponent must run first, because specialLoad configures the grid and text
        /// boxes that it creates.
        /// </summary>
        public ItemManagerSave()
        {
            InitializeComponent();
            specialLoad();
        }

        /// <summary>
        /// Clean up any resources being used.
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

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnSave = new System.Windows.Forms.Button();
            this.lblItemList = new System.Windows.Forms.Label();
            this.m_GridItemSave = new ZalbeRex.BaseGrid();
            this.btnGoback = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.saveFileDialogZip = new System.Windows.Forms.SaveFileDialog();
            this.lblsetFile = new System.Windows.Forms.Label();
            this.txtSetFile = new System.Windows.Forms.TextBox();
            this.btnChangePath = new System.Windows.Forms.Button();
            this.btnLookFile = new System.Windows.Forms.Button();
            this.txtSummery = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridItemSave)).BeginInit();
            this.SuspendLayout();
            // 
            // btnSave
            // 
            this.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnSave.Location = new System.Drawing.Point(696, 376);
            this.btnSave.Name = "btnSave";
            this.btnSave.TabIndex = 0;
            this.btnSave.Text = "确定";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // lblItemList
            // 
            this.lblItemList.Location = new System.Drawing.Point(16, 16);
            this.lblItemList.Name = "lblItemList";
            this.lblItemList.Size = new System.Drawing.Size(144, 23);
            this.lblItemList.TabIndex = 1;
            this.lblItemList.Text = "项目列表";
            // 
            // m_GridItemSave
            // 
            this.m_GridItemSave.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBotto" +
    "m;}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlign" +
    "Fixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
    "tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAli" +
    "gnFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridItemSave.ExtendLastCol = true;
            this.m_GridItemSave.GridCaption = "";
            this.m_GridItemSave.GridName = "GRIDSTATUS_插入定额_机械";
            this.m_GridItemSave.Location = new System.Drawing.Point(16, 40);
            this.m_GridItemSave.Name = "m_GridItemSave";
            this.m_GridItemSave.ParentGrid = null;
            this.m_GridItemSave.PrimaryKeyName = "";
            this.m_GridItemSave.Rows.Count = 20;
            this.m_GridItemSave.Rows.DefaultSize = 18;
            this.m_GridItemSave.ShowCursor = true;
            this.m_GridItemSave.Size = new System.Drawing.Size(640, 352);
            this.m_GridItemSave.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridItemSave.TabIndex = 3;
            this.m_GridItemSave.UIElement = null;
            this.m_GridItemSave.UserData = null;
            this.m_GridItemSave.UserData2 = null;
            this.m_GridItemSave.UserData3 = null;
            this.m_GridItemSave.UserData4 = null;
            // 
            // btnGoback
            // 
            this.btnGoback.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnGoback.Location = new System.Drawing.Point(696, 344);
            this.btnGoback.Name = "btnGoback";
            this.btnGoback.TabIndex = 4;
            this.btnGoback.Text = "还原";
            this.btnGoback.Click += new System.EventHandler(this.btnGoback_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnCancel.Location = new System.Drawing.Point(696, 408);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "取消";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // saveFileDialogZip
            // 
            this.saveFileDialogZip.RestoreDirectory = true;
            // 
            // lblsetFile
            // 
            this.lblsetFile.Location = new System.Drawing.Point(8, 416);
            this.lblsetFile.Name = "lblsetFile";
            this.lblsetFile.Size = new System.Drawing.Size(96, 16);
            this.lblsetFile.TabIndex = 6;
            this.lblsetFile.Text = "当前存档路径：";
            // 
            // txtSetFile
            // 
            this.txtSetFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtSetFile.Enabled = false;
            this.txtSetFile.Location = new System.Drawing.Point(104, 408);
            this.txtSetFile.Multiline = true;
            this.txtSetFile.Name = "txtSetFile";
            this.txtSetFile.Size = new System.Drawing.Size(376, 24);
            this.txtSetFile.TabIndex = 7;
            this.txtSetFile.Text = "";
            // 
            // btnChangePath
            // 
            this.btnChangePath.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnChangePath.Location = new System.Drawing.Point(568, 408);
            this.btnChangePath.Name = "btnChangePath";
            this.btnChangePath.Size = new System.Drawing.Size(72, 23);
            this.btnChangePath.TabIndex = 8;
            this.btnChangePath.Text = "更改路径";
            this.btnChangePath.Click += new System.EventHandler(this.btnChangePath_Click);
            // 
            // btnLookFile
            // 
            this.btnLookFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnLookFile.Location = new System.Drawing.Point(488, 408);
            this.btnLookFile.Name = "btnLookFile";
            this.btnLookFile.Size = new System.Drawing.Size(72, 23);
            this.btnLookFile.TabIndex = 9;
            this.btnLookFile.Text = "查看文件";
            this.btnLookFile.Click += new System.EventHandler(this.btnLookFile_Click);
            // 
            // txtSummery
            // 
            this.txtSummery.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtSummery.Enabled = false;
            this.txtSummery.Location = new System.Drawing.Point(664, 48);
            this.txtSummery.Multiline = true;
            this.txtSummery.Name = "txtSummery";
            this.txtSummery.Size = new System.Drawing.Size(120, 272);
            this.txtSummery.TabIndex = 10;
            this.txtSummery.Text = "";
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(664, 16);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(96, 16);
            this.label1.TabIndex = 11;
            this.label1.Text = "项目简介";
            // 
            // ItemManagerSave
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(800, 454);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.txtSummery);
            this.Controls.Add(this.txtSetFile);
            this.Controls.Add(this.m_GridItemSave);
            this.Controls.Add(this.btnLookFile);
            this.Controls.Add(this.btnChangePath);
            this.Controls.Add(this.lblsetFile);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnGoback);
            this.Controls.Add(this.lblItemList);
            this.Controls.Add(this.btnSave);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ItemManagerSave";
            this.ShowInTaskbar = false;
            this.Text = "存档管理";
            ((System.ComponentModel.ISupportInitialize)(this.m_GridItemSave)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Working value that GetItemSet fills from a grid row before it is handed to
        /// ConfigManager.Write.
        /// </summary>
        ItemManagerSet m_ItemSet = new ItemManagerSet();
        /// <summary>
        /// Reads every GridItemSaveCols field of one grid row, at index+1 to skip the fixed column.
        /// Each text cell is read with ToString, so any null cell throws; the callers either catch
        /// that or skip rows whose name cell is null.
        /// </summary>
        private ItemManagerSet GetItemSet(int row)
        {
            ItemManagerSet item = m_ItemSet;
            item.RiverRegion = m_GridItemSave[row, GridItemSaveCols.RiverRegion+1].ToString();
            item.Item = m_GridItemSave[row, GridItemSaveCols.Item+1].ToString();
            item.Region = m_GridItemSave[row, GridItemSaveCols.Region+1].ToString();
            item.State = m_GridItemSave[row, GridItemSaveCols.State+1].ToString();
            item.ItemName = m_GridItemSave[row, GridItemSaveCols.ItemName+1].ToString();
            item.RegionHight = CommonCSharp.Function.ToDouble(m_GridItemSave[row, (GridItemSaveCols.RegionHight+1)], 0d, false);
            item.ItemSummery = m_GridItemSave[row, GridItemSaveCols.ItemSummery+1].ToString();
            item.RegionType = m_GridItemSave[row, GridItemSaveCols.RegionType+1].ToString(); 
            item.ItemDatabaseName = m_GridItemSave[row, (GridItemSaveCols.ItemDatabaseName+1)].ToString();
            return item;
        }
        /// <summary>
        /// Replaces the designer's column layout with 10 columns: fixed column 0 plus nine data
        /// columns at GridItemSaveCols index+1 (1 to 9).
        /// </summary>
        private void specialLoad()
        {
            this.m_GridItemSave.GridName   = "m_GridItemSave_存档管理";
            this.m_GridItemSave.Cols.Count = 10;
            this.m_GridItemSave.Cols[GridItemSaveCols.RiverRegion+1].DataType   = System.Type.GetType("string");
            this.m_GridItemSave.Cols[GridItemSaveCols.Item+1].DataType          = System.Type.GetType("string");
            this.m_GridItemSave.Cols[GridItemSaveCols.Region+1].DataType        = System.Type.GetType("string");
            this.m_GridItemSave.Cols[GridItemSaveCols.State+1].DataType         = System.Type.GetType("string");
            this.m_GridItemSave.Cols[GridItemSaveCols.ItemName+1].DataType      = System.Type.GetType("string");
            this.m_GridItemSave.Cols[GridItemSaveCols.RegionHight+1].DataType   = System.Type.GetType("double");
            this.m_GridItemSave.Cols[GridItemSaveCols.ItemSummery+1].DataType   = System.Type.GetType("string");
            this.m_GridItemSave.Cols[GridItemSaveCols.RegionType+1].DataType    = System.Type.GetType("string");
            this.m_GridItemSave.Cols[GridItemSaveCols.ItemDatabaseName+1].DataType     = System.Type.GetType("string");
            
            this.m_GridItemSave.Cols[ 0 ].Width  = 10;
            this.m_GridItemSave.Cols[GridItemSaveCols.RiverRegion+1].Width = 100;
            this.m_GridItemSave.Cols[GridItemSaveCols.Item+1].Width        = 100;
            this.m_GridItemSave.Cols[GridItemSaveCols.Region+1].Width      = 50;
            this.m_GridItemSave.Cols[GridItemSaveCols.State+1].Width       = 50;
            this.m_GridItemSave.Cols[GridItemSaveCols.ItemName+1].Width    = 250;
            this.m_GridItemSave.Cols[GridItemSaveCols.RegionHight+1].Width = 30;
            this.m_GridItemSave.Cols[GridItemSaveCols.ItemSummery+1].Width  = 350;
            this.m_GridItemSave.Cols[GridItemSaveCols.RegionType+1].Width  = 50;
            // Width 0 hides the database-name column, but it still holds the key used for saving,
            // restoring and copying.
            this.m_GridItemSave.Cols[GridItemSaveCols.ItemDatabaseName+1].Width  = 0;


            this.m_GridItemSave.Cols[GridItemSaveCols.RiverRegion+1].Caption    ="流域";     
            this.m_GridItemSave.Cols[GridItemSaveCols.Item+1].Caption           ="建设项目"; 
            this.m_GridItemSave.Cols[GridItemSaveCols.Region+1].Caption         ="地区";    
            this.m_GridItemSave.Cols[GridItemSaveCols.State+1].Caption          ="状态";    
            this.m_GridItemSave.Cols[GridItemSaveCols.ItemName+1].Caption       ="工作内容"; 
            this.m_GridItemSave.Cols[GridItemSaveCols.RegionHight+1].Caption    ="高程";    
            this.m_GridItemSave.Cols[GridItemSaveCols.ItemSummery+1].Caption    ="项目简介"; 
            this.m_GridItemSave.Cols[GridItemSaveCols.RegionType+1].Caption     ="地区类别"; 
            this.m_GridItemSave.Cols[GridItemSaveCols.ItemDatabaseName+1].Caption ="数据库名"; 

            // Rows are filled before the handlers below are attached, so the first fill does not
            // run AfterEdit or RowColChange.
            loadData();


            string filePath = getFilePath();
            // Shows only the folder, so "C:\Work\ItemListConfig.xml" is shown as "C:\Work".
            txtSetFile.Text = filePath.Substring(0,filePath.LastIndexOf("\\"));
            this.m_GridItemSave.AfterEdit += new C1.Win.C1FlexGrid.RowColEventHandler(this.m_GridItemSave_AfterEdit);
            this.m_GridItemSave.RowColChange +=new EventHandler( m_GridItemSave_RowColChange);
            this.m_GridItemSave.AfterSelChange += new C1.Win.C1FlexGrid.RangeEventHandler(this.m_GridItemSave_AfterSelChange);

            this.m_GridItemSave.BeforeEdit +=new C1.Win.C1FlexGrid.RowColEventHandler( m_GridItemSave_BeforeEdit);

        }
        

        /// <summary>
        /// Restores the selected entry by importing the .dat file in the archive folder whose name
        /// matches the row's database name. Fixed or header rows are ignored.
        /// </summary>
        private void btnGoback_Click(object sender, System.EventArgs e)
        {
            if ( m_GridItemSave.Row < m_GridItemSave.Rows.Fixed || m_GridItemSave.Row > m_GridItemSave.Rows.Count ) return;
            string itemDatabaseName = m_GridItemSave[m_GridItemSave.Row,( GridItemSaveCols.ItemDatabaseName+1 )].ToString();
            string filePath = getFilePath();
            filePath = filePath.Substring( 0 , filePath.LastIndexOf("\\"));
            string[] filePaths = System.IO.Directory.GetFiles( filePath  );
            bool isok =false;
            for(int i=0 ; i<filePaths.Length ; i++ )
            {
                // Drops ".dat" before comparing, so "C:\Work\proj01.dat" becomes "C:\Work\proj01"
                // and matches the name "proj01". Only the first match in the directory listing is
                // imported.
                if( filePaths[i].Replace(".dat","").EndsWith(itemDatabaseName) )
                {
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                    ItemManager.ImportItem( filePaths[i] );
                    System.Windows.Forms.Cursor.Current = Cursors.Default;
                    isok =true;
                    break;
                }
            }
            // Shown only when no file name matched. The button choice is not read.
            if(!isok) MessageBox.Show("还原失败,可能文件名已被修改！","警告！",MessageBoxButtons.OKCancel,MessageBoxIcon.Question,MessageBoxDefaultButton.Button2);
        }

        /// <summary>
        /// Writes every data row back under its database name, then closes the dialog. Rows with a
        /// null name cell have no key and are skipped.
        /// </summary>
        private void btnSave_Click(object sender, System.EventArgs e)
        {
            for ( int i = this.m_GridItemSave.Rows.Fixed; i < this.m_GridItemSave.Rows.Count; i++)
            {
                if (m_GridItemSave[i,( GridItemSaveCols.ItemDatabaseName+1 )] == null) continue;
                string  name = m_GridItemSave[i,( GridItemSaveCols.ItemDatabaseName+1 )].ToString(); 
                ConfigManager.Write(getFilePath(), name , GetItemSet(i), false);
            }
           this.Close();
        }

        /// <summary>
        /// The button's DialogResult.Cancel, together with the form's CancelButton, closes the
        /// dialog. Rows already written by AfterEdit stay saved.
        /// </summary>
        private void btnCancel_Click(object sender, System.EventArgs e)
        {

        }
        /// <summary>
        /// Saves the edited row to the config right away, so an edit persists even if the dialog is
        /// cancelled. Any exception, such as a null cell read in GetItemSet, is swallowed, and the
        /// change then exists only in the grid.
        /// </summary>
        private void m_GridItemSave_AfterEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
            try
            {
                ConfigManager.Write(getFilePath(), m_GridItemSave[m_GridItemSave.Row,(GridItemSaveCols.ItemDatabaseName+1 )].ToString(), GetItemSet(m_GridItemSave.Row), false); 
                // Keeps the read-only summary box in step when the summary column itself was
                // edited.
                if(e.Col == 1+GridItemSaveCols.ItemSummery)
                    txtSummery.Text = m_GridItemSave[m_GridItemSave.Row,GridItemSaveCols.ItemSummery+1].ToString();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Builds the full config path. It uses the folder from GetFileDirFromXML(true) when
        /// ItemListConfig.xml exists there, and otherwise the folder from GetFileDirFromXML(false),
        /// whose file is not checked for existence.
        /// </summary>
        private string getFilePath()
        {
            string filepath = "ItemListConfig.xml";
            string st = ItemManager.GetFileDirFromXML(true);
            if(!System.IO.File.Exists(st+"\\"+filepath))
                st = ItemManager.GetFileDirFromXML(false);
            return st+"\\"+filepath;
        }
        /// <summary>
        /// Reads the list of database names, then reads each name as its own key in the same file
        /// and adds one grid row per entry.
        /// </summary>
        private void loadData()
        {

            string filePath = getFilePath();
             string[] nrc = (string[])ConfigManager.Read(filePath,"DataBaseNameList");
             // With no list, the grid keeps the designer's 20 empty rows. Otherwise it is cut back
             // to the single header row before entries are added.
             if(nrc!=null)
             {
                 m_GridItemSave.Rows.Count = 1;
                 for (int k = 0; k < nrc.Length; k++) 
                 {
                     ZalbeRex.Struct.ItemManagerSet itemSave = new ZalbeRex.Struct.ItemManagerSet();
                     itemSave = ( ItemManagerSet )ConfigManager.Read(filePath,nrc[k]);
                     Row row = m_GridItemSave.Rows.Add();
                     row[GridItemSaveCols.RiverRegion+1]      =   itemSave.RiverRegion;     
                     row[GridItemSaveCols.Item+1]             =   itemSave.Item ;             
                     row[GridItemSaveCols.Region+1]           =   itemSave.Region ;          
                     row[GridItemSaveCols.State+1]            =   itemSave.State ;           
                     row[GridItemSaveCols.ItemName+1]         =   itemSave.ItemName ;        
                     row[GridItemSaveCols.RegionHight+1]      =   itemSave.RegionHight ;    
                     row[GridItemSaveCols.ItemSummery+1]      =   itemSave.ItemSummery ;    
                     row[GridItemSaveCols.RegionType+1]       =   itemSave.RegionType  ;     
                     row[GridItemSaveCols.ItemDatabaseName+1]       =   itemSave.ItemDatabaseName  ;   
                 }
             }
        }

        /// <summary>
        /// Opens the folder that holds the current config and .dat files.
        /// </summary>
        private void btnLookFile_Click(object sender, EventArgs e)
        {
            string filePath = getFilePath();
            filePath = filePath.Substring( 0 , filePath.LastIndexOf("\\"));
            ShellExecute(this.Handle, "open", filePath, "", "", 3 );
        }

        /// <summary>
        /// Moves the archive to a folder the user picks. It copies the config and each matching
        /// .dat file there, then records the new folder.
        /// </summary>
        private void btnChangePath_Click(object sender, EventArgs e)
        {
            //选择路径保存
            saveFileDialogZip.DefaultExt="XML";
            saveFileDialogZip.FileName = "ItemListConfig.xml";
            saveFileDialogZip.Filter="配置文件|*.xml";

            string filePath = getFilePath();
            // The old folder is taken before any copy, because the .dat files are searched for in
            // this source folder.
            string filePathtemp =  filePath.Substring( 0 , filePath.LastIndexOf("\\"));

            if( DialogResult.OK == saveFileDialogZip.ShowDialog() )
            {
                Cursor.Current = Cursors.WaitCursor;
                string filepath = saveFileDialogZip.FileName;
                string dirPath = filepath.Substring( 0 , filepath.LastIndexOf("\\") );
                 // Only the folder of the chosen name is kept. Whatever file name was typed, the
                 // target is always ItemListConfig.xml.
                 filepath = dirPath+"\\ItemListConfig.xml";


                // The name list is read from the old config. A null list means there are no data
                // files to copy, so only the config is copied.
                string[] nrc = (string[])ConfigManager.Read(filePath,"DataBaseNameList");
                if(nrc ==null) Copyfiles( filepath, filePath );
                else
                {
                    Copyfiles( filepath, filePath );
                    string[] filePaths = System.IO.Directory.GetFiles( filePathtemp );
                    for (int k = 0; k < nrc.Length; k++) 
                    {
                        for(int i=0 ; i<filePaths.Length ; i++ )
                        {
                            // Uses the same ".dat"-stripped suffix match as restore. Each name
                            // copies at most one file, kept under its original file name in the
                            // new folder.
                            if( filePaths[i].Replace(".dat","").EndsWith(nrc[k]) )
                            {
                                string filedirs = filePaths[i];
                                string[] datedirs = filedirs.Split('\\');
                                string datedir = datedirs[datedirs.Length-1];
                                Copyfiles(dirPath+"\\"+datedir, filePaths[i]);
                                break;
                            }
                        }
                    }
                }

                Cursor.Current = Cursors.Default;
                // Saves the new folder under "ItemBackUpDir".
                ConfigManager.Write( "ItemBackUpDir", dirPath);
                txtSetFile.Text = dirPath;
            }
        }
        /// <summary>
        /// The destination comes first and the source second. If both resolve to the same full path
        /// (compared case-insensitively), it returns before the delete, which would otherwise
        /// remove the source file itself.
        /// </summary>
        private void Copyfiles(string filePath,string SourceFilePath)
        {
            if (string.Compare(System.IO.Path.GetFullPath(filePath), System.IO.Path.GetFullPath(SourceFilePath), true) == 0) return;
            if(System.IO.File.Exists(filePath))  System.IO.File.Delete(filePath); 
            System.IO.File.Copy(SourceFilePath, filePath ,true);
        }

        /// <summary>
        /// Shows the current row's summary. A fixed row or a null summary cell throws, and the box
        /// is then left unchanged.
        /// </summary>
        private void m_GridItemSave_RowColChange(object sender, EventArgs e)
        {
            try
            {
                txtSummery.Text = m_GridItemSave[m_GridItemSave.Row,GridItemSaveCols.ItemSummery+1].ToString();
            }
            catch (Exception)
            {

            }
        }

        private void m_GridItemSave_AfterSelChange(object sender, C1.Win.C1FlexGrid.RangeEventArgs e)
        {

        }

        private void btnItemM_Click(object sender, System.EventArgs e)
        {
        }

        private void m_GridItemSave_BeforeEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
        {
        }
        
    }

    /// <summary>
    /// Zero-based field indices for the grid. The grid column is always index+1 because column 0 is
    /// fixed, so ItemSummery 6 is grid column 7.
    /// </summary>
    public class GridItemSaveCols 
    {
        public static readonly int RiverRegion      = 0; //流域
        public static readonly int Item             = 1; //建设项目
        public static readonly int Region           = 2; //地区
        public static readonly int State            = 3; //状态
        public static readonly int ItemName         = 4; //工作内容
        public static readonly int RegionHight      = 5; //高程
        public static readonly int ItemSummery      = 6; //项目简介
        public static readonly int RegionType       = 7; //地区类别
        public static readonly int ItemDatabaseName = 8; //数据库名
    }
}

/*
 * Shows a dialog that lists the current user's saved projects and lets the user pick one to open.
 * On load it reads the project list and sorts each entry into one of three grids by the prefix of
 * its database name, numbering the rows within each grid. Only the water-conservancy tab is kept
 * visible. CurGrid tracks the grid on show, and both the OK button and a double-click read that
 * grid's selected row. Once the dialog returns OK, read-only properties expose the chosen name,
 * its database name and the list's integer value for it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZalbeRex.Dialog
{
	/// <summary>
	/// DlgOpenPrj 的摘要说明
	/// </summary>
	public class DlgOpenPrj : ZalbeRex.BaseForm
	{
        internal System.Windows.Forms.Button  ButtonCancel;
        internal System.Windows.Forms.Button  ButtonOk;
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Set only by ButtonOk_Click; until then the strings are null and the int is 0, so callers
        /// should read them only after an OK result.
        /// </summary>
        private string        _openPrjName;
        private int           _openCando;
        private string        _openDBName;
        
        private Crownwood.Magic.Controls.TabControl tabControl1;
        private Crownwood.Magic.Controls.TabPage tabPageSD;
        private Crownwood.Magic.Controls.TabPage tabPageGS;
        public  ZalbeRex.BaseGrid m_GridSD;
        public  ZalbeRex.BaseGrid m_GridSL;
  
        //当前显示的Grid
        private ZalbeRex.BaseGrid CurGrid;
        
        //委托程序
        private EventHandler IdleHandler=null;
        private Crownwood.Magic.Controls.TabPage tabPageBj;
        public  ZalbeRex.BaseGrid m_GridBJ;

        public string OpenPrjName
        {
            get
            {
                return _openPrjName;
            }
        }
        public int OpenCanDo
        {
            get
            {
                return _openCando;
            }
        }
        public string OpenDBName
        {
            get
            {
                return _openDBName;
            }
        }        
        public string ImportDBName
        {
            get
            {
                return _importDbName;
            }
        }
        
        /// <summary>
        /// Entries whose DBNameList value equals this field are left out of all three grids.
        /// </summary>
        private string _importDbName="";
        
        /// <summary>
        /// Loaded in DlgOpenPrj_Load; ItemNameList, DBNameList and FileNameList are parallel lists
        /// indexed together, and OK later looks up the database name and value by project name.
        /// </summary>
        private VbLibrary.DataLayer.ItemsList _itemList = new VbLibrary.DataLayer.ItemsList();



        public DlgOpenPrj()
		{
			//
			// Windows 窗体设计器支持所必需的
			//
			InitializeComponent();

            //定义自动程序
            IdleHandler= new EventHandler(this.Application_Idle);

            this.Closed+=new EventHandler(DlgOpenPrj_Closed);
            // All three grids share one handler, which acts on CurGrid rather than the sender;
            // SelectionChanged keeps CurGrid pointing at the grid on the visible tab.
            this.m_GridSD.DoubleClick +=new EventHandler(m_GridSD_DoubleClick);
            this.m_GridSL.DoubleClick +=new EventHandler(m_GridSD_DoubleClick);
            this.m_GridBJ.DoubleClick+=new EventHandler(m_GridSD_DoubleClick);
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
		/// 设计器支持所需的方法 - 不要使用代码编辑器 
		/// 修改此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DlgOpenPrj));
			this.ButtonCancel = new System.Windows.Forms.Button();
			this.ButtonOk = new System.Windows.Forms.Button();
			this.tabControl1 = new Crownwood.Magic.Controls.TabControl();
			this.tabPageSD = new Crownwood.Magic.Controls.TabPage();
			this.m_GridSD = new ZalbeRex.BaseGrid();
			this.tabPageGS = new Crownwood.Magic.Controls.TabPage();
			this.m_GridSL = new ZalbeRex.BaseGrid();
			this.tabPageBj = new Crownwood.Magic.Controls.TabPage();
			this.m_GridBJ = new ZalbeRex.BaseGrid();
			this.tabPageSD.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_GridSD)).BeginInit();
			this.tabPageGS.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_GridSL)).BeginInit();
			this.tabPageBj.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_GridBJ)).BeginInit();
			this.SuspendLayout();
			// 
			// ButtonCancel
			// 
			this.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.ButtonCancel.Location = new System.Drawing.Point(0, 0);
			this.ButtonCancel.Name = "ButtonCancel";
			this.ButtonCancel.TabIndex = 7;
			// 
			// ButtonOk
			// 
			this.ButtonOk.Location = new System.Drawing.Point(0, 0);
			this.ButtonOk.Name = "ButtonOk";
			this.ButtonOk.TabIndex = 8;
			this.ButtonOk.Click += new System.EventHandler(this.ButtonOk_Click);
			// 
			// tabControl1
			// 
			this.tabControl1.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
			this.tabControl1.Location = new System.Drawing.Point(0, 0);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.PositionTop = true;
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.SelectedTab = this.tabPageSD;
			this.tabControl1.Size = new System.Drawing.Size(488, 248);
			this.tabControl1.TabIndex = 6;
			this.tabControl1.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
																						  this.tabPageSD,
																						  this.tabPageGS,
																						  this.tabPageBj});
			this.tabControl1.SelectionChanged += new System.EventHandler(this.tabControl1_SelectionChanged);
			// 
			// tabPageSD
			// 
			this.tabPageSD.Controls.Add(this.m_GridSD);
			this.tabPageSD.Location = new System.Drawing.Point(0, 0);
			this.tabPageSD.Name = "tabPageSD";
			this.tabPageSD.Size = new System.Drawing.Size(488, 223);
			this.tabPageSD.TabIndex = 0;
			this.tabPageSD.Title = "水电工程概(估)算";
			// 
			// m_GridSD
			// 
			this.m_GridSD.AutoResize = false;
			this.m_GridSD.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
				"d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
				"}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignF" +
				"ixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridSD.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridSD.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_GridSD.ExtendLastCol = true;
			this.m_GridSD.GridCaption = "";
			this.m_GridSD.GridName = "GRIDSTATUS_Sd";
			this.m_GridSD.isFresh = false;
			this.m_GridSD.Location = new System.Drawing.Point(0, 0);
			this.m_GridSD.Name = "m_GridSD";
			this.m_GridSD.ParentGrid = null;
			this.m_GridSD.PrimaryKeyName = "";
			this.m_GridSD.Rows.DefaultSize = 18;
			this.m_GridSD.ShowCursor = true;
			this.m_GridSD.Size = new System.Drawing.Size(488, 223);
			this.m_GridSD.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_GridSD.TabIndex = 5;
			this.m_GridSD.UIElement = null;
			this.m_GridSD.UserData = null;
			this.m_GridSD.UserData2 = null;
			this.m_GridSD.UserData3 = null;
			this.m_GridSD.UserData4 = null;
			// 
			// tabPageGS
			// 
			this.tabPageGS.Controls.Add(this.m_GridSL);
			this.tabPageGS.Location = new System.Drawing.Point(0, 0);
			this.tabPageGS.Name = "tabPageGS";
			this.tabPageGS.Selected = false;
			this.tabPageGS.Size = new System.Drawing.Size(488, 223);
			this.tabPageGS.TabIndex = 1;
			this.tabPageGS.Title = "水利工程概(估)算";
			// 
			// m_GridSL
			// 
			this.m_GridSL.AutoResize = false;
			this.m_GridSL.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
				"d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
				"}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignF" +
				"ixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridSL.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridSL.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_GridSL.ExtendLastCol = true;
			this.m_GridSL.GridCaption = "";
			this.m_GridSL.GridName = "GRIDSTATUS_sl";
			this.m_GridSL.isFresh = false;
			this.m_GridSL.Location = new System.Drawing.Point(0, 0);
			this.m_GridSL.Name = "m_GridSL";
			this.m_GridSL.ParentGrid = null;
			this.m_GridSL.PrimaryKeyName = "";
			this.m_GridSL.Rows.DefaultSize = 18;
			this.m_GridSL.ShowCursor = true;
			this.m_GridSL.Size = new System.Drawing.Size(488, 223);
			this.m_GridSL.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_GridSL.TabIndex = 6;
			this.m_GridSL.UIElement = null;
			this.m_GridSL.UserData = null;
			this.m_GridSL.UserData2 = null;
			this.m_GridSL.UserData3 = null;
			this.m_GridSL.UserData4 = null;
			// 
			// tabPageBj
			// 
			this.tabPageBj.Controls.Add(this.m_GridBJ);
			this.tabPageBj.Location = new System.Drawing.Point(0, 0);
			this.tabPageBj.Name = "tabPageBj";
			this.tabPageBj.Selected = false;
			this.tabPageBj.Size = new System.Drawing.Size(488, 223);
			this.tabPageBj.TabIndex = 2;
			this.tabPageBj.Title = "风电场、光伏发电工程概算";
			// 
			// m_GridBJ
			// 
			this.m_GridBJ.AutoResize = false;
			this.m_GridBJ.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;}" +
				"\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFixe" +
				"d:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBottom;" +
				"}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlignF" +
				"ixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
			this.m_GridBJ.Dock = System.Windows.Forms.DockStyle.Fill;
			this.m_GridBJ.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
			this.m_GridBJ.ExtendLastCol = true;
			this.m_GridBJ.GridCaption = "";
			this.m_GridBJ.GridName = "GRIDSTATUS_bj";
			this.m_GridBJ.isFresh = false;
			this.m_GridBJ.Location = new System.Drawing.Point(0, 0);
			this.m_GridBJ.Name = "m_GridBJ";
			this.m_GridBJ.ParentGrid = null;
			this.m_GridBJ.PrimaryKeyName = "";
			this.m_GridBJ.Rows.DefaultSize = 18;
			this.m_GridBJ.ShowCursor = true;
			this.m_GridBJ.Size = new System.Drawing.Size(488, 223);
			this.m_GridBJ.StyleInfo = "Normal{Font:宋体, 12world;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEditor{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
			this.m_GridBJ.TabIndex = 7;
			this.m_GridBJ.UIElement = null;
			this.m_GridBJ.UserData = null;
			this.m_GridBJ.UserData2 = null;
			this.m_GridBJ.UserData3 = null;
			this.m_GridBJ.UserData4 = null;
			// 
			// DlgOpenPrj
			// 
			this.AcceptButton = this.ButtonOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.ButtonCancel;
			this.ClientSize = new System.Drawing.Size(490, 288);
			this.Controls.Add(this.tabControl1);
			this.Controls.Add(this.ButtonCancel);
			this.Controls.Add(this.ButtonOk);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DlgOpenPrj";
			this.ShowInTaskbar = false;
			this.Text = "打开项目";
			this.Load += new System.EventHandler(this.DlgOpenPrj_Load);
			this.tabPageSD.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_GridSD)).EndInit();
			this.tabPageGS.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_GridSL)).EndInit();
			this.tabPageBj.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_GridBJ)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
        #region 窗体事件、GRID事件
        private void DlgOpenPrj_Load(object sender, System.EventArgs e)
        {

           // m_GridSD
            this.m_GridSD.Cols.Count=3;
            this.m_GridSD.Cols[1].DataType=System.Type.GetType("string");
            this.m_GridSD.Cols[2].DataType=System.Type.GetType("string");
            this.m_GridSD.Cols[1].Caption="项目名称";
            this.m_GridSD.Cols[2].Caption="保存位置";

            //	m_GridSL
            this.m_GridSL.Cols.Count=3;
            this.m_GridSL.Cols[1].DataType=System.Type.GetType("string");
            this.m_GridSL.Cols[2].DataType=System.Type.GetType("string");
            this.m_GridSL.Cols[1].Caption="项目名称";
            this.m_GridSL.Cols[2].Caption="保存位置";

            //	m_GridBJ
            this.m_GridBJ.Cols.Count=3;
            this.m_GridBJ.Cols[1].DataType=System.Type.GetType("string");
            this.m_GridBJ.Cols[2].DataType=System.Type.GetType("string");
            this.m_GridBJ.Cols[1].Caption="项目名称";
            this.m_GridBJ.Cols[2].Caption="保存位置";

            // Keeps only row 0, which holds the captions set above, so added rows start at index
            // 1.
            m_GridSL.Rows.Count=1;
            m_GridSD.Rows.Count=1;
            m_GridBJ.Rows.Count=1;
            m_GridSL.AllowEditing=false;
            m_GridSD.AllowEditing=false;
            m_GridBJ.AllowEditing=false;
            CurGrid=m_GridSD;
            
            _itemList.Open(VbLibrary.DataLayer.FoundationConnstr.UserName);
            
            int itemCountSD=0, itemCountSL=0, itemCountBJ=0;
            for(int i=0;i<_itemList.ItemNameList.Count;i++)
            {
                if (!_importDbName.Equals(this._itemList.DBNameList[i]) )
                {
                    string dbName=this._itemList.get_DbName(_itemList.ItemNameList[i]);
                    // The prefix test ignores case because of ToUpper: "gs01" goes to m_GridSL and
                    // "SD01" to m_GridSD, and a name matching neither prefix goes to m_GridBJ.
                    if(dbName.ToUpper().StartsWith("GS"))
                    {
                        itemCountSL++;
                        C1.Win.C1FlexGrid.Row row=this.m_GridSL.Rows.Add();
                        // Each grid numbers its own rows from 1, so the third GS entry named X
                        // shows as "3.X"; ButtonOk_Click strips this prefix off again.
                        row[1]=itemCountSL.ToString() +"."+ this._itemList.ItemNameList[i];
                        row[2]=this._itemList.FileNameList[i];
                    }
                    else if(dbName.ToUpper().StartsWith("SD"))
                    {
                        itemCountSD++;
                        C1.Win.C1FlexGrid.Row row=this.m_GridSD.Rows.Add();
                        row[1]=itemCountSD.ToString()+"."+this._itemList.ItemNameList[i];
                        row[2]=this._itemList.FileNameList[i];
                    }
                    else
                    {
                        itemCountBJ++;
                        C1.Win.C1FlexGrid.Row row=this.m_GridBJ.Rows.Add();
                        row[1]=itemCountBJ.ToString()+"."+this._itemList.ItemNameList[i];
                        row[2]=this._itemList.FileNameList[i];

                    }

                }
            }
            this.m_GridSL.AutoSizeCols();
            this.m_GridSD.AutoSizeCols();
            this.m_GridBJ.AutoSizeCols();
            this.tabControl1.TabPages.Remove(this.tabPageBj);
            this.tabControl1.TabPages.Remove(this.tabPageSD);
            // With the SD and BJ tabs removed, the GS tab is the only one left, so CurGrid must
            // point at m_GridSL, replacing the earlier assignment.
            CurGrid=m_GridSL ;
            // Registered last, after CurGrid is set, because the idle handler dereferences
            // CurGrid.
            Application.Idle+=IdleHandler;
        }
        private void ButtonOk_Click(object sender, System.EventArgs e)
        {
            // The idle handler enables OK only while IsSelectionValid holds, so RowSel points at a
            // data row here.
            string itemName=(string)CurGrid[CurGrid.RowSel,1];
            // Drops everything up to the first dot, undoing the numbering: "3.A.B" yields "A.B",
            // so dots inside a project name survive.
            _openPrjName=itemName.Substring(itemName.IndexOf(".")+1);
            _openDBName=_itemList.get_DbName(_openPrjName);
            _openCando = _itemList[ _openPrjName];
            this.DialogResult =DialogResult.OK ;
            this.Close();
        }
        private void Application_Idle(object sender, System.EventArgs e)
        {
            // Runs each time the message queue empties, keeping OK's enabled state tied to the
            // current grid's selection.
            ButtonOk.Enabled =CurGrid.IsSelectionValid();
        }
        private void DlgOpenPrj_Closed(object sender, System.EventArgs e)
        {
            // Application.Idle is static, so without this removal the handler would keep this form
            // reachable and keep firing after the form closes.
            Application.Idle-=IdleHandler;
        }
        private void tabControl1_SelectionChanged(object sender, System.EventArgs e)
        {
            // Maps the selected tab back to its grid; a tab that matches none of the three leaves
            // CurGrid unchanged.
            if(tabControl1.SelectedTab.Equals(this.tabPageSD) ) CurGrid=m_GridSD; 
            else if(tabControl1.SelectedTab.Equals( this.tabPageGS) )  CurGrid=m_GridSL;
            else if(tabControl1.SelectedTab.Equals( this.tabPageBj) )  CurGrid=m_GridBJ;
        }
        private void m_GridSD_DoubleClick(object sender, System.EventArgs e)
        {
            // Uses the same check as the idle handler, so a double-click on an invalid selection
            // does nothing.
            if(CurGrid.IsSelectionValid ()==true)
              ButtonOk_Click (null,null);
        }
        #endregion
    }
}

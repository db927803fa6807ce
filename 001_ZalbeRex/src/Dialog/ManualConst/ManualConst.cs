/*
 * A dialog for labour-cost settings. On Load it builds five grid pages, each bound to a data
 * object that shares TheModule, and places one in each tab. For RationSortID 90017 it shows three
 * combos and restores their saved choices from PriceManualArea. It then runs the SQL for each
 * combo change against the project tables and refreshes the affected grid. Some RationSortIDs
 * remove tabs after all pages are built. The load-default button reruns the defaults and refills
 * every grid.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Data;
using System.Resources;
using System.Windows.Forms;
using ZalbeRex.PageControls;
namespace ZalbeRex.Dialog.ManualConst
{
	public class ManualConst : BaseForm 
	{
		private Crownwood.Magic.Controls.TabControl tabControl1;
		private Crownwood.Magic.Controls.TabPage tabPageArea;
		private Crownwood.Magic.Controls.TabPage tabPageAuxiliary;
		private Crownwood.Magic.Controls.TabPage tabPageAppend;
		private Crownwood.Magic.Controls.TabPage tabPageOther;
		private System.Windows.Forms.Button buttonLoadDefault;
		private System.Windows.Forms.Button buttonClose;
		private System.Windows.Forms.Panel panel1;
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Must be assigned before the form is shown, because Load and every handler run their SQL
		/// and build their grids through it.
		/// </summary>
		public PrjModule TheModule=null;
		/// <summary>
		/// These page controls are created in Load and kept so the button and combo handlers can
		/// refresh their grids; they are null until Load runs.
		/// </summary>
		ManulaAppend append=null;
		ManualArea area=null;
		ManualAuxiliary auxiliary=null;
		ManualBase Base=null;
		ManualOther other=null;
		private System.Windows.Forms.ComboBox ckbType;

		private System.Windows.Forms.Label lbase;
		private System.Windows.Forms.Label lhight;
		private System.Windows.Forms.ComboBox ckbhigh;
		private Crownwood.Magic.Controls.TabPage tabPageBase;
		private System.Windows.Forms.Label lblEngineerType;
		private System.Windows.Forms.ComboBox ckbEngieerType;
		public ManualConst()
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
		private void InitializeComponent()
		{
			ResourceManager resources = new ResourceManager(typeof(ManualConst));
			this.tabControl1 = new Crownwood.Magic.Controls.TabControl();
			this.tabPageBase = new Crownwood.Magic.Controls.TabPage();
			this.tabPageArea = new Crownwood.Magic.Controls.TabPage();
			this.tabPageAuxiliary = new Crownwood.Magic.Controls.TabPage();
			this.tabPageAppend = new Crownwood.Magic.Controls.TabPage();
			this.tabPageOther = new Crownwood.Magic.Controls.TabPage();
			this.buttonLoadDefault = new System.Windows.Forms.Button();
			this.buttonClose = new System.Windows.Forms.Button();
			this.panel1 = new System.Windows.Forms.Panel();
			this.lblEngineerType = new System.Windows.Forms.Label();
			this.lhight = new System.Windows.Forms.Label();
			this.ckbhigh = new System.Windows.Forms.ComboBox();
			this.lbase = new System.Windows.Forms.Label();
			this.ckbType = new System.Windows.Forms.ComboBox();
			this.ckbEngieerType = new System.Windows.Forms.ComboBox();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabControl1
			// 
			this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabControl1.HideTabsMode = Crownwood.Magic.Controls.TabControl.HideTabsModes.ShowAlways;
			this.tabControl1.Location = new System.Drawing.Point(0, 0);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.PositionTop = true;
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.SelectedTab = this.tabPageBase;
			this.tabControl1.Size = new System.Drawing.Size(586, 424);
			this.tabControl1.TabIndex = 0;
			this.tabControl1.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
																						  this.tabPageBase,
																						  this.tabPageArea,
																						  this.tabPageAuxiliary,
																						  this.tabPageAppend,
																						  this.tabPageOther});
			// 
			// tabPageBase
			// 
			this.tabPageBase.Font = new System.Drawing.Font("宋体", 12f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World);
			this.tabPageBase.Location = new System.Drawing.Point(0, 0);
			this.tabPageBase.Name = "tabPageBase";
			this.tabPageBase.Size = new System.Drawing.Size(586, 399);
			this.tabPageBase.TabIndex = 0;
			this.tabPageBase.Title = "基本工资标准";
			// 
			// tabPageArea
			// 
			this.tabPageArea.Location = new System.Drawing.Point(0, 0);
			this.tabPageArea.Name = "tabPageArea";
			this.tabPageArea.Selected = false;
			this.tabPageArea.Size = new System.Drawing.Size(586, 399);
			this.tabPageArea.TabIndex = 1;
			this.tabPageArea.Title = "地区工资系数";
			// 
			// tabPageAuxiliary
			// 
			this.tabPageAuxiliary.Location = new System.Drawing.Point(0, 0);
			this.tabPageAuxiliary.Name = "tabPageAuxiliary";
			this.tabPageAuxiliary.Selected = false;
			this.tabPageAuxiliary.Size = new System.Drawing.Size(586, 399);
			this.tabPageAuxiliary.TabIndex = 2;
			this.tabPageAuxiliary.Title = "辅助工资标准";
			// 
			// tabPageAppend
			// 
			this.tabPageAppend.Location = new System.Drawing.Point(0, 0);
			this.tabPageAppend.Name = "tabPageAppend";
			this.tabPageAppend.Selected = false;
			this.tabPageAppend.Size = new System.Drawing.Size(586, 399);
			this.tabPageAppend.TabIndex = 3;
			this.tabPageAppend.Title = "工资附加费标准";
			// 
			// tabPageOther
			// 
			this.tabPageOther.Location = new System.Drawing.Point(0, 0);
			this.tabPageOther.Name = "tabPageOther";
			this.tabPageOther.Selected = false;
			this.tabPageOther.Size = new System.Drawing.Size(586, 399);
			this.tabPageOther.TabIndex = 4;
			this.tabPageOther.Title = "其他";
			// 
			// buttonLoadDefault
			// 
			this.buttonLoadDefault.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonLoadDefault.Location = new System.Drawing.Point(16, 320);
			this.buttonLoadDefault.Name = "buttonLoadDefault";
			this.buttonLoadDefault.Size = new System.Drawing.Size(96, 23);
			this.buttonLoadDefault.TabIndex = 1;
			this.buttonLoadDefault.Text = "加载默认设置";
			this.buttonLoadDefault.Click += new System.EventHandler(this.buttonLoadDefault_Click);
			// 
			// buttonClose
			// 
			this.buttonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonClose.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonClose.Location = new System.Drawing.Point(16, 368);
			this.buttonClose.Name = "buttonClose";
			this.buttonClose.Size = new System.Drawing.Size(96, 23);
			this.buttonClose.TabIndex = 2;
			this.buttonClose.Text = "确定";
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.lblEngineerType);
			this.panel1.Controls.Add(this.lhight);
			this.panel1.Controls.Add(this.ckbhigh);
			this.panel1.Controls.Add(this.lbase);
			this.panel1.Controls.Add(this.ckbType);
			this.panel1.Controls.Add(this.buttonLoadDefault);
			this.panel1.Controls.Add(this.buttonClose);
			this.panel1.Controls.Add(this.ckbEngieerType);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Right;
			this.panel1.Location = new System.Drawing.Point(586, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(120, 424);
			this.panel1.TabIndex = 3;
			// 
			// lblEngineerType
			// 
			this.lblEngineerType.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lblEngineerType.Location = new System.Drawing.Point(8, 176);
			this.lblEngineerType.Name = "lblEngineerType";
			this.lblEngineerType.Size = new System.Drawing.Size(88, 20);
			this.lblEngineerType.TabIndex = 8;
			this.lblEngineerType.Tag = "";
			this.lblEngineerType.Text = "工程类别设置";
			this.lblEngineerType.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			// 
			// lhight
			// 
			this.lhight.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lhight.Location = new System.Drawing.Point(8, 112);
			this.lhight.Name = "lhight";
			this.lhight.Size = new System.Drawing.Size(88, 20);
			this.lhight.TabIndex = 6;
			this.lhight.Tag = "";
			this.lhight.Text = "高原补贴分类";
			this.lhight.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			// 
			// ckbhigh
			// 
			this.ckbhigh.Items.AddRange(new object[] {
														 "一类15元",
														 "其他县市区20元",
														 "三类25元"});
			this.ckbhigh.Location = new System.Drawing.Point(8, 136);
			this.ckbhigh.Name = "ckbhigh";
			this.ckbhigh.Size = new System.Drawing.Size(104, 20);
			this.ckbhigh.TabIndex = 5;
			this.ckbhigh.Text = "一类15元";
			// 
			// lbase
			// 
			this.lbase.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lbase.Location = new System.Drawing.Point(8, 56);
			this.lbase.Name = "lbase";
			this.lbase.Size = new System.Drawing.Size(88, 24);
			this.lbase.TabIndex = 4;
			this.lbase.Tag = "";
			this.lbase.Text = "基本工资分区";
			this.lbase.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// ckbType
			// 
			this.ckbType.Items.AddRange(new object[] {
														 "一类",
														 "二类",
														 "三类",
														 "四类",
														 "五类"});
			this.ckbType.Location = new System.Drawing.Point(8, 80);
			this.ckbType.Name = "ckbType";
			this.ckbType.Size = new System.Drawing.Size(104, 20);
			this.ckbType.TabIndex = 3;
			this.ckbType.Text = "一类";
			// 
			// ckbEngieerType
			// 
			this.ckbEngieerType.Items.AddRange(new object[] {
																"大型水利水电工程",
																"中小型水利水电工程",
																"田间工程"});
			this.ckbEngieerType.Location = new System.Drawing.Point(8, 200);
			this.ckbEngieerType.Name = "ckbEngieerType";
			this.ckbEngieerType.Size = new System.Drawing.Size(104, 20);
			this.ckbEngieerType.TabIndex = 5;
			this.ckbEngieerType.Text = "大型水利水电工程";
			// 
			// ManualConst
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
			this.CancelButton = this.buttonClose;
			this.ClientSize = new System.Drawing.Size(706, 424);
			this.Controls.Add(this.tabControl1);
			this.Controls.Add(this.panel1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ManualConst";
			this.ShowInTaskbar = false;
			this.Text = "设置人工系数";
			this.Load += new System.EventHandler(this.ManualConst_Load);
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		
		private void ManualConst_Load(object sender, System.EventArgs e)
		{
      
			#region 河北版本隐藏一些特性，以及设定的工资标准
			if(TheModule.m_PrjProperty.RationSortID==90017)
			{
				// Runs before the grids are filled below, so the Base tab never shows the deleted
				// rows.
				string  delete = "delete from PriceManualBase where WaterAndRiver<>1"; //隐藏除了水利外的特性
				this.TheModule.ExecuteNonQuery(CommandType.Text,delete);
				string sql = "select * from PriceManualArea ";
				DataTable dbTable = TheModule.ExecuteDataset(CommandType.Text,sql).Tables[0];
				// Saved choices are read by row position (0, 1, 2) but written by AreaName, so
				// those rows must stay in this order. A stored 3 selects index 2. A missing row or
				// an out-of-range value stops the remaining assignments, and those combos keep
				// their designer text.
				try
				{
					ckbType.SelectedIndex = int.Parse(dbTable.Rows[0]["AreaQuotiety"].ToString())-1 ;
					ckbhigh.SelectedIndex = int.Parse(dbTable.Rows[1]["AreaQuotiety"].ToString())-1 ;
					ckbEngieerType.SelectedIndex = int.Parse(dbTable.Rows[2]["AreaQuotiety"].ToString())-1 ;
				}
				catch(Exception)
				{}
				// Handlers are attached only after the saved indexes are restored, so restoring
				// does not rerun their update statements.
				ckbhigh.SelectedIndexChanged+=new EventHandler(ckbhigh_SelectedIndexChanged);
				ckbType.SelectedIndexChanged +=new EventHandler(ckbType_SelectedIndexChanged);
				this.ckbEngieerType.SelectedIndexChanged+=new System.EventHandler(this.ckbEngieerType_SelectedIndexChanged);			
			}
			else
			{
				ckbType.Visible=false;
				lbase.Visible=false;
				ckbhigh.Visible=false;
				lhight.Visible=false;		
				ckbEngieerType.Visible=false;
				lblEngineerType.Visible=false;
			}
			#endregion
		
			//工资处理
			append=new ManulaAppend();
			// Each page repeats these steps. The control and a new data object both get TheModule,
			// and the grid is bound to the project grid settings and that object. UpdateData then
			// fills the grid before the control is added to its tab.
			append.TheModule=this.TheModule;
			append.Dock=DockStyle.Fill;
			PrjManualAppend manualAppend=new PrjManualAppend();
			manualAppend.TheModule=this.TheModule;
			append.m_GridItems.InitialBaseGrid(TheModule.TheItemForm.m_PrjGridSetting,manualAppend);
			append.m_GridItems.UpdateData(true, null, null);

			this.tabPageAppend.Controls.Add(append);
			//工资系数
			area=new ManualArea();
			area.TheModule=this.TheModule;
			area.Dock=DockStyle.Fill;
			PrjManualArea manualArea=new PrjManualArea();
			manualArea.TheModule=this.TheModule;
			area.m_GridItems.InitialBaseGrid(TheModule.TheItemForm.m_PrjGridSetting,manualArea);
			area.m_GridItems.UpdateData(true, null, null);
			this.tabPageArea.Controls.Add(area);
			//辅助工资
			auxiliary=new ManualAuxiliary();
			auxiliary.TheModule=this.TheModule;
			auxiliary.Dock=DockStyle.Fill;
			PrjManualAuxiliary manualAuxiliary=new PrjManualAuxiliary();
			manualAuxiliary.TheModule=this.TheModule;
			auxiliary.m_GridItems.InitialBaseGrid(TheModule.TheItemForm.m_PrjGridSetting,manualAuxiliary);
			auxiliary.m_GridItems.UpdateData(true, null, null);
			this.tabPageAuxiliary.Controls.Add(auxiliary);
			//基本工资
			Base=new ManualBase();
			Base.TheModule=this.TheModule;
			Base.Dock=DockStyle.Fill;
			PrjManualBase manualbase=new PrjManualBase();
			manualbase.TheModule=this.TheModule;
			Base.m_GridItems.InitialBaseGrid(TheModule.TheItemForm.m_PrjGridSetting,manualbase);
			Base.m_GridItems.UpdateData(true, null, null);
			this.tabPageBase.Controls.Add(Base);
			//其他
			other=new ManualOther();
			other.TheModule=this.TheModule;
			other.Dock=DockStyle.Fill;
			PrjManualOther manualother=new PrjManualOther();
			manualother.TheModule=this.TheModule;
			other.m_GridItems.InitialBaseGrid(TheModule.TheItemForm.m_PrjGridSetting,manualother);
			other.m_GridItems.UpdateData(true, null, null);
			this.tabPageOther.Controls.Add(other);

            #region 苏北版本需要隐藏一些特性
			if(TheModule.m_PrjProperty.RationSortID==85000)
			{
				// The tabs are Base 0, Area 1, Auxiliary 2, Append 3 and Other 4. Removing 3
				// before 1 drops Append and then Area; in the reverse order, index 3 would then be
				// Other.
				this.tabControl1.TabPages.RemoveAt(3);//工资附加费设定
				this.tabControl1.TabPages.RemoveAt(1); //工资系数隐藏

			}
			#endregion

			#region 苏北轨道隐藏工资系数设置选项卡
			if(TheModule.m_PrjProperty.RationSortID==86001)
			{
				this.tabControl1.TabPages.RemoveAt(1);//工资系数隐藏
			}
			#endregion
			#region 隐藏工资系数设置选项卡
			if(TheModule.m_PrjProperty.RationSortID==90017)
			{
				this.tabControl1.TabPages.RemoveAt(1);//工资系数隐藏
			}
			#endregion
		}
		#region 加载默认设置
		private void buttonLoadDefault_Click(object sender, System.EventArgs e)
		{
            // The procedure name is sent as command text and runs first, so the 90017 deletion
            // below applies to whatever it wrote.
            this.TheModule.ExecuteNonQuery(CommandType.Text,"GS_Manual_Default_Load");
			#region 河北版本
			if(TheModule.m_PrjProperty.RationSortID==90017)
			{ 						
				this.TheModule.ExecuteNonQuery(CommandType.Text,"delete from PriceManualBase where WaterAndRiver<>1"); //隐藏除了水利的特性
				// These fire the handlers attached in Load only if the index actually changes.
				// ckbEngieerType is not reset.
				this.ckbhigh.SelectedIndex=0;
				this.ckbType.SelectedIndex=0;
			
			}
			#endregion
			// Requires Load to have run, since the page fields are null before it.
			append.m_GridItems.UpdateData(true, null, null);
			area.m_GridItems.UpdateData(true, null, null);
			auxiliary.m_GridItems.UpdateData(true, null, null);
			Base.m_GridItems.UpdateData(true, null, null);
			other.m_GridItems.UpdateData(true, null, null);
		}
		#endregion
		private void ckbType_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			#region 河北特性
			#region 更改定额基价和预算价
			// Hinge is copied from the Sdfoundation rows whose WaterAndRiver equals the 1-based
			// class, matched on gljcode. For example, index 2 uses WaterAndRiver 3 and sets
			// AreaKind 3.
			string stSql="Update A set A.Hinge =B.hinge from PriceManualBase  A, Sdfoundation..PriceManualBase B where A.gljcode=B.gljcode and B.WaterAndRiver={0}";
            this.TheModule.ExecuteNonQuery(CommandType.Text,string.Format(stSql,this.ckbType.SelectedIndex+1));
			string stsql="Update PriceManual SET AreaKind ={0} ";
            this.TheModule.ExecuteNonQuery(CommandType.Text,string.Format(stsql,this.ckbType.SelectedIndex+1));
			Base.m_GridItems.UpdateData(true, null, null);
			#endregion
			#region 在工程参数中存取补贴分类
			// The 1-based class is saved under this AreaName, and Load reads it back from row 0.
			string sql1="Update PriceManualArea SET AreaQuotiety={0} WHERE AreaName='{1}'";
            
			this.TheModule.ExecuteNonQuery(CommandType.Text,string.Format(sql1,this.ckbType.SelectedIndex+1,"基本工资标准分类"));
			#endregion
			#endregion
		}

		private void ckbhigh_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			#region 高原补贴分类
			string sql="Update  PriceManualAuxiliary set Hinge={0}  where WaterAndRiver=1";
			// Index 1 gives 20 and index 2 gives 25, while index 0 and no selection (-1) keep 15.
			// Only PriceManualAuxiliary rows with WaterAndRiver 1 change.
			double  hinge=15;
			if(this.ckbhigh.SelectedIndex==1)
				hinge=20;
			if(this.ckbhigh.SelectedIndex==2)
				hinge=25;
            
			this.TheModule.ExecuteNonQuery(CommandType.Text,string.Format(sql,hinge));
			auxiliary.m_GridItems.UpdateData(true, null, null);


			#region 在工程参数中存取高原补贴分类
			// Saved 1-based; Load reads it back from row 1.
			string sql1="Update PriceManualArea SET AreaQuotiety={0} WHERE AreaName='{1}'";
            
			this.TheModule.ExecuteNonQuery(CommandType.Text,string.Format(sql1,this.ckbhigh.SelectedIndex+1,"高原补贴分类"));
			#endregion


			#endregion
		}

		private void ckbEngieerType_SelectedIndexChanged(object sender, System.EventArgs e)
		{
            #region  附加费算法更改为多工程分开计算
            // The third type keeps only the tagged rows whose treecode has length 4 and rewrites
            // their formula. In the LIKE pattern, '[[]' matches a literal '['.
            if (this.ckbEngieerType.SelectedIndex == 2)
            {
                string delete = "delete from PriceManualCAL where Memo like '%[[]工资附加费计算]%' and len(treecode)<>4 ";
                string update = "update   PriceManualCAL  set Formula='(基本工资+辅助工资)*田间工程综合费率'" +
                                "where Memo like '%[[]工资附加费计算]%' and len(treecode)=4 ";
                this.TheModule.ExecuteNonQuery(CommandType.Text, delete);
                this.TheModule.ExecuteNonQuery(CommandType.Text, update);
            }
            else
            {
                #region 工资附加费计算设置
                // Other types delete every tagged row and reinsert the 90017 foundation rows for
                // items present in PriceManual. This also restores the rows the branch above
                // deleted when switching back from the third type.
                string delete = "delete from PriceManualCAL where Memo like '%[[]工资附加费计算]%'   ";
                string insertOther = "insert into  dbo.PriceManualCAL " +
                    "( TreeCode, GLjCode, UserCode, Name, Unit, Formula,  Price, IsPrice, Memo) " +
                    "select TreeCode, GLjCode, UserCode, Name, Unit, Formula,  Price, IsPrice, Memo from sdfoundation.dbo.PriceManulCalFoundation  " +
                    "where   Memo = '[工资附加费计算]' and rationsort=90017 and GLjCode in(select GLjCode from dbo.PriceManual  ) ";
                this.TheModule.ExecuteNonQuery(CommandType.Text, delete);
                this.TheModule.ExecuteNonQuery(CommandType.Text, insertOther);
                #endregion
            }
            #endregion
			#region 根据人工计算辅助工资
			string sqlUpdateAux ="Update PriceManualAuxiliary set Hinge={0}  where WaterAndRiver=2";
			// WaterAndRiver 2 rows get 5.3 for the first type or no selection, and 4 for the
			// second and third types.
			double hingeAux=5.3;
			if(this.ckbEngieerType.SelectedIndex==0)
				hingeAux=5.3;
			if(this.ckbEngieerType.SelectedIndex>=1)  
				hingeAux=4;

			this.TheModule.ExecuteNonQuery(CommandType.Text,string.Format(sqlUpdateAux,hingeAux));
			#endregion
	        #region 把工程类型保存到工程参数
			string sql1="Update PriceManualArea SET AreaQuotiety={0} WHERE AreaName='{1}'";
            
			// Saved 1-based; Load reads it back from row 2. The auxiliary grid is refreshed
			// afterwards to show the new Hinge.
			this.TheModule.ExecuteNonQuery(CommandType.Text,string.Format(sql1,this.ckbEngieerType.SelectedIndex+1,"工程分类"));
			#endregion 
			auxiliary.m_GridItems.UpdateData(true, null, null);
		}
	}
}

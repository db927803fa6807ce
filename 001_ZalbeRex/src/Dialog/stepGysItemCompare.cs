/*
 * Builds a read-only, side-by-side comparison of cost estimates taken from several project
 * databases and shows it in one tree grid. Each button loads one view. The two summary views run a
 * stored procedure in each database in turn and line rows up by position. The category views query
 * each database for one SortID and merge rows by their NameAll key, giving scheme i its own
 * columns suffixed with i. The per-database result tables are kept in _DtCompareDataBaseName and
 * replaced by every load, and database 0 is the base that fixes the row order and the unsuffixed
 * columns; after binding, columns are filtered and captioned by their name with digits stripped.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data ;
using System.Data.OleDb ;
using C1.Win.C1FlexGrid ;
using VbLibrary ; //公共函数
namespace ZalbeRex.Dialog
{
	/// <summary>
	/// stepGysItemCompare 的摘要说明。
	/// </summary>
	public class stepGysItemCompare : System.Windows.Forms.Form
	{

		/// <summary>
		/// 必须数据
		/// </summary>
		 public string[] _CompareDataBaseName; 
		/// <summary>
		/// Holds one result table per entry of _CompareDataBaseName, at the same index. It is sized
		/// in the constructor and refilled by getItemdata, getItemdataPeople, DtAllGys and DtGys,
		/// so it reflects only the most recent load.
		/// </summary>
		private System.Data.DataTable[] _DtCompareDataBaseName;

		/// <summary>
		/// （1）概预算分类。
		/// 牵涉到序时表变成，算法
		/// </summary>

		public BaseTree m_GridItems; 
		private System.Windows.Forms.Button btnTemp;
		private System.Windows.Forms.Button btnFoundation;
		private System.Windows.Forms.Button btnFix;
		private System.Windows.Forms.Button btnMachine;
		private System.Windows.Forms.Button btnEnv;
		private System.Windows.Forms.Button btnPeople;
		private System.Windows.Forms.Button btnDepend;
		private System.Windows.Forms.Button btnAllGys;
		private System.Windows.Forms.Button btnGys;
		private System.Windows.Forms.Button btnCopy;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button btnSumE;
		/// <summary>
		/// 必要的设计器变量。
		/// </summary>
		private System.ComponentModel.Container components = null;
        /// <summary>
        /// Supplies query execution and the shared connection; DtAllGys and DtGys switch that
        /// connection's current database while they run.
        /// </summary>
        private PrjModule _PMoudle = null;
		//进行比对的数据库数组

        public stepGysItemCompare(string[] CompareDataBaseName, PrjModule PMoudle)
		{
			InitializeComponent();
            _PMoudle = PMoudle;
			//
			//在 InitializeComponent 调用后添加任何构造函数代码
			//
			_CompareDataBaseName=CompareDataBaseName;
			// The array length fixes the number of schemes for the form's lifetime: index 0 is the
			// base scheme whose columns carry no suffix, and schemes 1..n-1 get suffixed columns.
			_DtCompareDataBaseName=new DataTable[CompareDataBaseName.Length];

			// Subscribed after InitializeComponent, because the grid is created there.
			m_GridItems.BeforeEdit +=new RowColEventHandler(m_GridItems_BeforeEdit);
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
            this.btnTemp = new System.Windows.Forms.Button();
            this.m_GridItems = new ZalbeRex.BaseTree();
            this.btnFoundation = new System.Windows.Forms.Button();
            this.btnFix = new System.Windows.Forms.Button();
            this.btnMachine = new System.Windows.Forms.Button();
            this.btnEnv = new System.Windows.Forms.Button();
            this.btnPeople = new System.Windows.Forms.Button();
            this.btnDepend = new System.Windows.Forms.Button();
            this.btnAllGys = new System.Windows.Forms.Button();
            this.btnGys = new System.Windows.Forms.Button();
            this.btnCopy = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.btnSumE = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).BeginInit();
            this.SuspendLayout();
            // 
            // btnTemp
            // 
            this.btnTemp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnTemp.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnTemp.Location = new System.Drawing.Point(768, 140);
            this.btnTemp.Name = "btnTemp";
            this.btnTemp.Size = new System.Drawing.Size(88, 23);
            this.btnTemp.TabIndex = 2;
            this.btnTemp.Text = "施工辅助工程";
            this.btnTemp.Click += new System.EventHandler(this.btnTemp_Click);
            // 
            // m_GridItems
            // 
            this.m_GridItems.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_GridItems.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.m_GridItems.AutoResize = false;
            this.m_GridItems.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
            this.m_GridItems.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom" +
                ";}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignFi" +
                "xed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBotto" +
                "m;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextAlign" +
                "Fixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridItems.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_GridItems.EditOptions = C1.Win.C1FlexGrid.EditFlags.None;
            this.m_GridItems.ExtendLastCol = true;
            this.m_GridItems.GridCaption = "";
            this.m_GridItems.GridName = "GRIDSTATUS_插入定额_机械";
            this.m_GridItems.isFresh = false;
            this.m_GridItems.Location = new System.Drawing.Point(8, 32);
            this.m_GridItems.Name = "m_GridItems";
            this.m_GridItems.ParentGrid = null;
            this.m_GridItems.PrimaryKeyName = "";
            this.m_GridItems.Rows.DefaultSize = 18;
            this.m_GridItems.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_GridItems.ShowCursor = true;
            this.m_GridItems.Size = new System.Drawing.Size(752, 504);
            this.m_GridItems.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackCo" +
                "lor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlD" +
                "ark,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdit" +
                "or{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beig" +
                "e;}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both" +
                ";}\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkD" +
                "ark;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSub" +
                "total2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDa" +
                "rkDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tS" +
                "ubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_GridItems.TabIndex = 12;
            this.m_GridItems.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_GridItems.UIElement = null;
            this.m_GridItems.UserData = null;
            this.m_GridItems.UserData2 = null;
            this.m_GridItems.UserData3 = null;
            this.m_GridItems.UserData4 = null;
            // 
            // btnFoundation
            // 
            this.btnFoundation.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnFoundation.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnFoundation.Location = new System.Drawing.Point(768, 182);
            this.btnFoundation.Name = "btnFoundation";
            this.btnFoundation.Size = new System.Drawing.Size(88, 23);
            this.btnFoundation.TabIndex = 3;
            this.btnFoundation.Text = "建筑工程";
            this.btnFoundation.Click += new System.EventHandler(this.btnFoundation_Click);
            // 
            // btnFix
            // 
            this.btnFix.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnFix.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnFix.Location = new System.Drawing.Point(768, 224);
            this.btnFix.Name = "btnFix";
            this.btnFix.Size = new System.Drawing.Size(88, 23);
            this.btnFix.TabIndex = 4;
            this.btnFix.Text = "机电";
            this.btnFix.Click += new System.EventHandler(this.btnFix_Click);
            // 
            // btnMachine
            // 
            this.btnMachine.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnMachine.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnMachine.Location = new System.Drawing.Point(768, 266);
            this.btnMachine.Name = "btnMachine";
            this.btnMachine.Size = new System.Drawing.Size(88, 23);
            this.btnMachine.TabIndex = 5;
            this.btnMachine.Text = "金结";
            this.btnMachine.Click += new System.EventHandler(this.btnMachine_Click);
            // 
            // btnEnv
            // 
            this.btnEnv.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnEnv.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnEnv.Location = new System.Drawing.Point(768, 308);
            this.btnEnv.Name = "btnEnv";
            this.btnEnv.Size = new System.Drawing.Size(88, 23);
            this.btnEnv.TabIndex = 6;
            this.btnEnv.Text = "环保";
            this.btnEnv.Click += new System.EventHandler(this.btnEnv_Click);
            // 
            // btnPeople
            // 
            this.btnPeople.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnPeople.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnPeople.Location = new System.Drawing.Point(768, 350);
            this.btnPeople.Name = "btnPeople";
            this.btnPeople.Size = new System.Drawing.Size(88, 23);
            this.btnPeople.TabIndex = 7;
            this.btnPeople.Text = "征地和移民";
            this.btnPeople.Click += new System.EventHandler(this.btnPeople_Click);
            // 
            // btnDepend
            // 
            this.btnDepend.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnDepend.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnDepend.Location = new System.Drawing.Point(768, 392);
            this.btnDepend.Name = "btnDepend";
            this.btnDepend.Size = new System.Drawing.Size(88, 23);
            this.btnDepend.TabIndex = 8;
            this.btnDepend.Text = "独立费用";
            this.btnDepend.Click += new System.EventHandler(this.btnDepend_Click);
            // 
            // btnAllGys
            // 
            this.btnAllGys.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAllGys.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnAllGys.Location = new System.Drawing.Point(768, 56);
            this.btnAllGys.Name = "btnAllGys";
            this.btnAllGys.Size = new System.Drawing.Size(88, 23);
            this.btnAllGys.TabIndex = 0;
            this.btnAllGys.Text = "总概算";
            this.btnAllGys.Click += new System.EventHandler(this.btnAllGys_Click);
            // 
            // btnGys
            // 
            this.btnGys.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnGys.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnGys.Location = new System.Drawing.Point(768, 98);
            this.btnGys.Name = "btnGys";
            this.btnGys.Size = new System.Drawing.Size(88, 23);
            this.btnGys.TabIndex = 1;
            this.btnGys.Text = "枢纽建筑物";
            this.btnGys.Click += new System.EventHandler(this.btnGys_Click);
            // 
            // btnCopy
            // 
            this.btnCopy.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCopy.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnCopy.Location = new System.Drawing.Point(768, 480);
            this.btnCopy.Name = "btnCopy";
            this.btnCopy.Size = new System.Drawing.Size(88, 23);
            this.btnCopy.TabIndex = 10;
            this.btnCopy.Text = "复制到内存";
            this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
            // 
            // btnClose
            // 
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnClose.Location = new System.Drawing.Point(768, 512);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(88, 23);
            this.btnClose.TabIndex = 11;
            this.btnClose.Text = "关闭";
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(328, 16);
            this.label1.TabIndex = 14;
            this.label1.Text = "分项项目列表";
            // 
            // btnSumE
            // 
            this.btnSumE.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSumE.Enabled = false;
            this.btnSumE.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnSumE.Location = new System.Drawing.Point(768, 432);
            this.btnSumE.Name = "btnSumE";
            this.btnSumE.Size = new System.Drawing.Size(88, 23);
            this.btnSumE.TabIndex = 9;
            this.btnSumE.Text = "工程量";
            this.btnSumE.Click += new System.EventHandler(this.btnSumE_Click);
            // 
            // stepGysItemCompare
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.ClientSize = new System.Drawing.Size(864, 558);
            this.Controls.Add(this.btnSumE);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.btnCopy);
            this.Controls.Add(this.btnGys);
            this.Controls.Add(this.btnAllGys);
            this.Controls.Add(this.btnDepend);
            this.Controls.Add(this.btnPeople);
            this.Controls.Add(this.btnEnv);
            this.Controls.Add(this.btnMachine);
            this.Controls.Add(this.btnFix);
            this.Controls.Add(this.btnFoundation);
            this.Controls.Add(this.m_GridItems);
            this.Controls.Add(this.btnTemp);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "stepGysItemCompare";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "方案比选浏览";
            ((System.ComponentModel.ISupportInitialize)(this.m_GridItems)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// 将数据库名作为标识符引用。
		/// </summary>
		private static string QuoteDbName(string name)
		{
			// Wraps the name in square brackets and doubles any closing bracket inside it, e.g.
			// My]Db becomes [My]]Db], so the formatted queries read it as one identifier; null is
			// returned unchanged.
			if(name == null) return name;
			return "[" + name.Replace("]","]]") + "]";
		}

		/// <summary>
		/// SortID  1表示建筑 2表示安装 3表示金属  4表示临时  5表示独立费用 6表示环保 7表示征地和移民
		/// 得到概算信息表
		/// </summary> 
		/// 

		private System.Data.DataTable getItemdata(int SortID,bool IsDepend)
		{
			//按ASP—Project库对应的序时表重新取表
			string strSql="SELECT 0 as TreeID,'' as TREECODE,'' as Code,'' as Name,'' as Unit " +     
				",cast(0 as decimal(18,2)) as Amount " +
				",cast(0 as decimal(18,2)) as price" +
				",cast(0 as decimal(18,2)) as FixturePrice" +
				",cast(0 as decimal(18,2)) as Total" +
				",cast(0 as decimal(18,2)) as FixtureTotal" +
				",cast(0 as decimal(18,2)) as AllFee" +
				", '' as NameAll";
			// Adds one block of suffixed columns per extra scheme. With three databases this gives
			// Amount1..TreeID1 and Amount2..TreeID2 beside the unsuffixed base columns. TreeID
			// gets suffixed copies because a merged line records each scheme's own tree ID.
			for(int i=1;i<=this._CompareDataBaseName.Length-1;i++)
				strSql=strSql+",cast(0 as decimal(18,2)) as Amount"+i.ToString()+
					",cast(0 as decimal(18,2)) as price"+i.ToString()+
					",cast(0 as decimal(18,2)) as FixturePrice"+i.ToString()+
					",cast(0 as decimal(18,2)) as Total"+i.ToString()+
					",cast(0 as decimal(18,2)) as FixtureTotal"+i.ToString()+
					",cast(0 as decimal(18,2)) as   AllFee"+i.ToString()+
					",'' as NameAll"+i.ToString()+
				",cast(0 as int ) as  TreeID"+i.ToString()+
					"";

			//取第一个数据表结构
			DataTable dt=_PMoudle.ExecuteDataset(CommandType.Text,strSql).Tables[0];

			//将7个分类项目的第一个表中的内容，得到一个第一个临时dt[0]
			for(int i=0;i<this._CompareDataBaseName.Length;i++)
			{
				// The deepest tree-code length in this category is passed on to the resource query
				// for the same database.
				string SqlDtMax = string.Format(" SELECT Max(len(treecode))  as MaxLevel " +
					" FROM {0}.dbo.ProjTable WHERE SORTID={1}",QuoteDbName(this._CompareDataBaseName[i]),SortID);
				// If the category has no rows, Max returns NULL, the text is empty and int.Parse
				// throws. LoadData catches this, empties the grid and shows the message.
				int MaxLevel=int.Parse(_PMoudle.ExecuteDataset(CommandType.Text,SqlDtMax).Tables[0].Rows[0][0].ToString());
				// Each database's rows are fetched into its slot before any merging starts, so all
				// n queries run before dt is filled.
				_DtCompareDataBaseName[i]=DataTableAfterUpdateItemName(_CompareDataBaseName[i],MaxLevel,SortID);
			}


			// The SELECT only gave dt its column types, so its single placeholder row is dropped
			// before the real rows are added.
			dt.Rows.RemoveAt(0);
			for (int j =0;j<_DtCompareDataBaseName[0].Rows.Count;j++)
			{
				System.Data.DataRow Newdr=dt.NewRow();
				Newdr["TreeID"]=_DtCompareDataBaseName[0].Rows[j]["TreeID"];
				Newdr["TreeCode"]=_DtCompareDataBaseName[0].Rows[j]["TreeCode"];
				Newdr["Code"]=_DtCompareDataBaseName[0].Rows[j]["Code"];
				Newdr["Name"]=_DtCompareDataBaseName[0].Rows[j]["Name"];
				Newdr["Unit"]=_DtCompareDataBaseName[0].Rows[j]["Unit"];
				// For independent fees (IsDepend) the source Amount and price are exchanged, so
				// the column named Amount holds the source price and the reverse.
				if(IsDepend)
				{
					Newdr["Amount"]=_DtCompareDataBaseName[0].Rows[j]["price"];
					Newdr["price"]=_DtCompareDataBaseName[0].Rows[j]["Amount"];
				}
				else
				{
					Newdr["Amount"]=_DtCompareDataBaseName[0].Rows[j]["Amount"];
					Newdr["price"]=_DtCompareDataBaseName[0].Rows[j]["price"];
				}
				Newdr["FixturePrice"]=_DtCompareDataBaseName[0].Rows[j]["FixturePrice"];
				Newdr["Total"]=_DtCompareDataBaseName[0].Rows[j]["Total"];
				Newdr["FixtureTotal"]=_DtCompareDataBaseName[0].Rows[j]["FixtureTotal"];
				Newdr["AllFee"]=_DtCompareDataBaseName[0].Rows[j]["AllFee"];
				Newdr["NameAll"]=_DtCompareDataBaseName[0].Rows[j]["NameAll"];
				dt.Rows.Add(Newdr);
			}

			//将其他方案概算表和dt[0]表进行比较，遍历表中dt[i]的Name字段，找到在dt[0]中没有的项目添加

			for(int i=1;i<=this._DtCompareDataBaseName.Length-1;i++)
			{
				// Each row of the other schemes is matched by NameAll against dt as it grows. A
				// line added here for scheme 1 can therefore be matched by a row of scheme 2 and
				// shared with it.
				for(int j=0;j<this._DtCompareDataBaseName[i].Rows.Count;j++)
				{
					int IndexDr=GetrowIndex(dt,this._DtCompareDataBaseName[i].Rows[j]["NameAll"].ToString());
					// No match: a new line is created in which only this scheme's suffixed value
					// columns are filled, the base value columns keep their defaults, and a tree
					// code is generated under the parent's code.
					if(IndexDr<0)
					{
						//带上资源单位的项目名称的比较，在第一个表中找不到，则添加
						System.Data.DataRow Newdr=dt.NewRow();
						Newdr["TreeID"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["TreeID"];
						Newdr["TreeCode"]=GetRowTreeCode(dt,this._DtCompareDataBaseName[i].Rows[j]["NameAll"].ToString()); //重建自身编码。
						Newdr["Code"]=this._DtCompareDataBaseName[i].Rows[j]["Code"];
						Newdr["Name"]=this._DtCompareDataBaseName[i].Rows[j]["Name"];
						Newdr["Unit"]=this._DtCompareDataBaseName[i].Rows[j]["Unit"];
						if(IsDepend)
						{
							Newdr["Amount"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["price"];
							Newdr["price"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["Amount"];
						}
						else
						{
							Newdr["Amount"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["Amount"];
							Newdr["price"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["price"];
						}
						Newdr["FixturePrice"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["FixturePrice"];
						Newdr["Total"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["Total"];
						Newdr["FixtureTotal"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["FixtureTotal"];
						Newdr["AllFee"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["AllFee"];
						// NameAll goes into the base column so that later schemes and
						// GetRowTreeCode can find this line.
						Newdr["NameAll"]=this._DtCompareDataBaseName[i].Rows[j]["NameAll"];
						dt.Rows.Add(Newdr);
					}
					else
					{
						// Match: the values fill this scheme's suffixed columns on the existing
						// line; with IsDepend only the price column is written here, taking the
						// source Amount.
						dt.Rows[IndexDr]["TreeID"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["TreeID"];
						if(IsDepend)
							dt.Rows[IndexDr]["price"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["Amount"];
						else
						{
							dt.Rows[IndexDr]["Amount"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["Amount"];
							dt.Rows[IndexDr]["price"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["price"];
						}

						dt.Rows[IndexDr]["FixturePrice"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["FixturePrice"];
						dt.Rows[IndexDr]["Total"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["Total"];
						dt.Rows[IndexDr]["FixtureTotal"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["FixtureTotal"];
						dt.Rows[IndexDr]["AllFee"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["AllFee"];
					}
				}
			}
			return dt;
		}
		/// <summary>
		/// Follows the same steps as getItemdata for the ProjtablePepoleMove table, with no SortID
		/// filter and no IsDepend swap; only Amount, price and Total are compared per scheme.
		/// </summary>
		public System.Data.DataTable getItemdataPeople()
		{
			//按ASP—Project库对应的序时表重新取表
			string strSql="SELECT 0 as TreeID,'' as TREECODE,'' as Code,'' as Name,'' as Unit " +     
				",cast(0 as decimal(18,2)) as Amount " +
				",cast(0 as decimal(18,2)) as price" +
				",cast(0 as decimal(18,2)) as Total" +
				", '' as NameAll";
			for(int i=1;i<=this._CompareDataBaseName.Length-1;i++)
				strSql=strSql+",cast(0 as decimal(18,2)) as Amount"+i.ToString()+
					",cast(0 as decimal(18,2)) as price"+i.ToString()+
					",cast(0 as decimal(18,2)) as Total"+i.ToString()+
					",'' as NameAll"+i.ToString()+
					",cast(0 as int ) as  TreeID"+i.ToString()+
					"";

			//取第一个数据表结构
			DataTable dt=_PMoudle.ExecuteDataset(CommandType.Text,strSql).Tables[0];

			//将7个分类项目的第一个表中的内容，得到一个第一个临时dt[0]
			for(int i=0;i<this._CompareDataBaseName.Length;i++)
			{
				string SqlDtMax = string.Format(" SELECT Max(len(treecode))  as MaxLevel " +
					" FROM {0}.dbo.ProjtablePepoleMove  ",QuoteDbName(this._CompareDataBaseName[i]));
				// As in getItemdata, a table with no rows gives an empty maximum and int.Parse
				// throws; nothing in this method catches it, so the exception reaches the caller.
				int MaxLevel=int.Parse(_PMoudle.ExecuteDataset(CommandType.Text,SqlDtMax).Tables[0].Rows[0][0].ToString());
				_DtCompareDataBaseName[i]=DataTableAfterUpdateItemName(_CompareDataBaseName[i],MaxLevel);
			}


			dt.Rows.RemoveAt(0);
			for (int j =0;j<_DtCompareDataBaseName[0].Rows.Count;j++)
			{
				System.Data.DataRow Newdr=dt.NewRow();
				Newdr["TreeID"]=_DtCompareDataBaseName[0].Rows[j]["TreeID"];
				Newdr["TreeCode"]=_DtCompareDataBaseName[0].Rows[j]["TreeCode"];
				Newdr["Code"]=_DtCompareDataBaseName[0].Rows[j]["Code"];
				Newdr["Name"]=_DtCompareDataBaseName[0].Rows[j]["Name"];
				Newdr["Unit"]=_DtCompareDataBaseName[0].Rows[j]["Unit"];
				Newdr["Amount"]=_DtCompareDataBaseName[0].Rows[j]["Amount"];
				Newdr["price"]=_DtCompareDataBaseName[0].Rows[j]["price"];
				Newdr["Total"]=_DtCompareDataBaseName[0].Rows[j]["Total"];
				Newdr["NameAll"]=_DtCompareDataBaseName[0].Rows[j]["NameAll"];
				dt.Rows.Add(Newdr);
			}

			//将其他方案概算表和dt[0]表进行比较，遍历表中dt[i]的Name字段，找到在dt[0]中没有的项目添加

			for(int i=1;i<=this._DtCompareDataBaseName.Length-1;i++)
			{
				for(int j=0;j<this._DtCompareDataBaseName[i].Rows.Count;j++)
				{
					int IndexDr=GetrowIndex(dt,this._DtCompareDataBaseName[i].Rows[j]["NameAll"].ToString());
					if(IndexDr<0)
					{
						//带上资源单位的项目名称的比较，在第一个表中找不到，则添加
						System.Data.DataRow Newdr=dt.NewRow();
						Newdr["TreeID"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["TreeID"];
						Newdr["TreeCode"]=GetRowTreeCode(dt,this._DtCompareDataBaseName[i].Rows[j]["NameAll"].ToString()); //重建自身编码。
						Newdr["Code"]=this._DtCompareDataBaseName[i].Rows[j]["Code"];
						Newdr["Name"]=this._DtCompareDataBaseName[i].Rows[j]["Name"];
						Newdr["Unit"]=this._DtCompareDataBaseName[i].Rows[j]["Unit"];
						Newdr["Amount"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["Amount"];
						Newdr["price"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["price"];
						Newdr["Total"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["Total"];
						Newdr["NameAll"]=this._DtCompareDataBaseName[i].Rows[j]["NameAll"];
						dt.Rows.Add(Newdr);
					}
					else
					{
						dt.Rows[IndexDr]["TreeID"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["TreeID"];
						dt.Rows[IndexDr]["Amount"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["Amount"];
						dt.Rows[IndexDr]["price"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["price"];
						dt.Rows[IndexDr]["Total"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["Total"];
					}
				}
			}
			return dt;
		}

		/// <summary>
		/// 得到带资源合价的形式。----。
		/// </summary>
		/// <param name="DataBaseName"></param>
		/// <param name="MaxLevel"></param>
		/// <param name="SortID"></param>
		/// <returns></returns>
		private System.Data.DataTable DataTableAfterUpdateItemName(string DataBaseName,int MaxLevel,int SortID)
		{
			//从数据库中得到存储过程字符串			
			string StrSqlTemp = VbLibrary.Resource.Items[@"20081010_GetItemCompare_TableData",DataBaseName,SortID,MaxLevel];
			// Line breaks in the stored SQL text are turned into spaces before the text is run as
			// one command.
			StrSqlTemp=StrSqlTemp.Replace("\r\n"," ");
			return _PMoudle.ExecuteDataset(CommandType.Text,StrSqlTemp).Tables[0];
		}
		/// <summary>
		/// Same as the overload above, but it uses the people-table resource key and passes no
		/// SortID.
		/// </summary>
		private System.Data.DataTable DataTableAfterUpdateItemName(string DataBaseName,int MaxLevel)
		{
			//从数据库中得到存储过程字符串			
			string StrSqlTemp = VbLibrary.Resource.Items[@"20081010_GetItemCompare_TablePeopleData",DataBaseName,MaxLevel];
			StrSqlTemp=StrSqlTemp.Replace("\r\n"," ");
			return _PMoudle.ExecuteDataset(CommandType.Text,StrSqlTemp).Tables[0];
		}

		/// <summary>
		/// 带资源单位的名称在dt中是否存在，如果找到则返回索引
		/// </summary>
		/// <param name="dt"></param>
		/// <param name="CompareStr"></param>
		/// <returns></returns>
		private int GetrowIndex(System.Data.DataTable dt,string CompareStr)
		{
			// Linear search that returns the first row whose NameAll equals CompareStr, or -1.
			// string.Equals(object) is false for DBNull, so rows with no NameAll never match.
			int RowIndex=-1;
			for(int i=0; i<=dt.Rows.Count-1;i++)
				if(CompareStr.Equals(dt.Rows[i]["NameAll"]))
			{
				RowIndex=i;
				break;
			}
			return RowIndex;

		}
		/// <summary>
		/// 重建自身编码
		/// </summary>
		/// <param name="dt"></param>
		/// <param name="tempNameAll"></param>
		/// <returns></returns>
		private string GetRowTreeCode(System.Data.DataTable dt,string tempNameAll)
		{
			string temptreecode = "";
			// NameAll separates levels with @#@, and the part before the last separator names the
			// parent, e.g. A@#@B@#@C has the parent A@#@B. A value without the separator makes
			// LastIndexOf return -1, and Substring then throws.
			string tempBranchName=tempNameAll.Substring(0,tempNameAll.LastIndexOf("@#@"));
			string tempBrancharcode="";
			int j;
			// Takes the Treecode of the first row whose NameAll equals the parent. When none is
			// found the parent code stays empty and the new code is built at the top level, four
			// characters long.
			for(j =0;j<=dt.Rows.Count-1;j++)
				if(tempBranchName.Equals(dt.Rows[j]["NameAll"]))
			{
				tempBrancharcode=dt.Rows[j]["Treecode"].ToString();
				break;
			}
			//重建编码
			int tempMax=0;
			for(int i =0;i<=dt.Rows.Count-1;i++)
			{
				string tempcode=dt.Rows[i]["Treecode"].ToString();
				// Only direct children of that parent count: codes exactly four characters longer,
				// whose last four characters must parse as an integer.
				if(tempcode.Length != tempBrancharcode.Length + 4)
				{
					continue;
				}
				int tempLen = int.Parse(tempcode.Substring(tempcode.Length-4,4));
				if(tempMax <= tempLen) tempMax = tempLen;
			}
			// Takes the next number after the highest sibling and formats it to four digits. For
			// example, parent 0001 with children 00010001 and 00010003 gives 00010004, and a
			// parent with no children gets its code plus 0001.
			tempMax = tempMax + 1;
			temptreecode = tempBrancharcode +tempMax.ToString("0###");
			return temptreecode;
		}

		/// <summary>
		/// Loads one category into the grid; IsFix keeps the equipment-fee columns, and IsDepend is
		/// passed to getItemdata and also changes which Amount columns survive.
		/// </summary>
		private void LoadData(int SortID,bool IsFix,bool IsDepend)
		{
            // The wait cursor is reset in finally, even when loading fails.
            Cursor.Current = Cursors.WaitCursor;

			try
			{
				DataTable dt=getItemdata(SortID,IsDepend);
				// The sort below runs while every bound column is still present, so index 2 refers
				// to the full bound layout, before the loop removes any columns.
				this.m_GridItems.DataSource =dt ;
				//排序
				m_GridItems.Sort(SortFlags.Ascending,2);

				//将不期望出现的隐藏
				m_GridItems.AllowSorting=AllowSortingEnum.None;
				m_GridItems.Cols["Name"].Width=200;

				// List of kept base column names in brackets; the brackets make IndexOf match
				// whole names only, so [Total] does not match inside [FixtureTotal].
				string strColDetail="[Code],[Name],[Unit],[Amount],[price], [Total]  ";
				if (IsFix)	
					strColDetail="[Code],[Name],[Unit],[Amount],[price],[FixturePrice],[Total],[FixtureTotal],[AllFee]";
				// Walks the columns from right to left, so removing column i does not shift the
				// indexes still to be visited; fixed columns are not touched.
				for ( int i=m_GridItems.Cols.Count-1;i>=m_GridItems.Cols.Fixed;i--)
				{
					//排除数据择段外的 
					string tempstrBackDetail="["+m_GridItems.Cols[i].Name.Replace("1","").Replace("2","").Replace("3","").Replace("4","").Replace("5","").Replace("6","").Replace("7","").Replace("8","").Replace("9","").Replace("0","")+"]";
					// Digits are stripped from the column name to get its base, e.g. price2
					// becomes [price]. With IsDepend the Amount columns keep their digits, so only
					// the unsuffixed [Amount] passes the list and Amount1, Amount2 are removed.
					if (IsDepend&&tempstrBackDetail.Equals("[Amount]")) tempstrBackDetail="["+m_GridItems.Cols[i].Name+"]"; 

					if(tempstrBackDetail.Equals("[NameAll]")) {m_GridItems.Cols.Remove(i); continue;}
					// Columns not in the list, such as TREECODE, TreeID and its suffixed copies,
					// are removed. Kept columns get a caption that replaces the base word but
					// keeps the suffix, e.g. Total1 becomes 合计1.
					if (strColDetail.IndexOf(tempstrBackDetail)<0) m_GridItems.Cols.Remove(i);
					else
						if(tempstrBackDetail.Equals("[Code]")) m_GridItems.Cols[i].Caption="编号";
					else if (tempstrBackDetail.Equals("[Name]")) m_GridItems.Cols[i].Caption="项目名称";
					else if (tempstrBackDetail.Equals("[Unit]")) m_GridItems.Cols[i].Caption="单位";	
					else if (tempstrBackDetail.Equals("[Amount]")) m_GridItems.Cols[i].Caption=m_GridItems.Cols[i].Name.Replace("Amount","数量");									
					else if (tempstrBackDetail.Equals("[price]"))  if (IsFix)   m_GridItems.Cols[i].Caption=m_GridItems.Cols[i].Name.Replace("price","安装费"); else  m_GridItems.Cols[i].Caption=m_GridItems.Cols[i].Name.Replace("price","单价");	
					else if (tempstrBackDetail.Equals("[FixturePrice]")) m_GridItems.Cols[i].Caption=m_GridItems.Cols[i].Name.Replace("FixturePrice","设备费");	
					else if (tempstrBackDetail.Equals("[Total]")) if (IsFix) m_GridItems.Cols[i].Caption=m_GridItems.Cols[i].Name.Replace("Total","安装费合计");else m_GridItems.Cols[i].Caption=m_GridItems.Cols[i].Name.Replace("Total","合计");	
					else if (tempstrBackDetail.Equals("[FixtureTotal]")) m_GridItems.Cols[i].Caption=m_GridItems.Cols[i].Name.Replace("FixtureTotal","设备费合计");	
					else if (tempstrBackDetail.Equals("[AllFee]")) m_GridItems.Cols[i].Caption=m_GridItems.Cols[i].Name.Replace("AllFee","合计");	
				}
			}
			catch(Exception ex)
			{
				// On any failure the grid is emptied and the exception message is shown.
				this.m_GridItems.DataSource =null ;
				MessageBox.Show(ex.Message);
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}
		/// <summary>
		/// Returns the same table that LoadData binds but does not bind it; any exception is
		/// swallowed and reported only as a null result.
		/// </summary>
		public System.Data.DataTable GetData(int SortID,bool IsDepend)
		{
			Cursor.Current = Cursors.WaitCursor;

			try
			{
                return getItemdata(SortID, IsDepend);
			}
			catch(Exception)
			{
                return null;
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		public System.Data.DataTable DtAllGys()
		{
			string StrSql="PR_Report_totalGys";
			// The stored procedure name is chosen from the project's RationSortID.
			if (_PMoudle.m_PrjProperty.RationSortID==100) //2007
				StrSql="PR_Report_totalGys_2007";
			try
			{
				for(int i=0;i<=this._CompareDataBaseName.Length-1;i++)
				{
					// Each scheme's database is made current on the shared connection before the
					// procedure is called, because the procedure name carries no database prefix.
					_PMoudle.Connection.ChangeDatabase(_CompareDataBaseName[i]);
					_DtCompareDataBaseName[i]=_PMoudle.ExecuteDataset(CommandType.StoredProcedure,StrSql).Tables[0];
				}
			}
			finally
			{
				// Runs even if a procedure fails, and leaves the connection on the first scheme's
				// database.
				_PMoudle.Connection.ChangeDatabase(_CompareDataBaseName[0]);
			}
             
			// Result shape: Code, Name and Total, then Total1..Total(n-1).
			string strSql="SELECT  '' as Code,'' as Name " +     
				",cast(0 as decimal(18,2)) as Total" ;
			for(int i=1;i<=this._CompareDataBaseName.Length-1;i++)
				strSql=strSql+",cast(0 as decimal(18,2)) as Total"+i.ToString() ;

			DataTable dt=_PMoudle.ExecuteDataset(CommandType.Text,strSql).Tables[0];
			// Drops the placeholder row, as in getItemdata.
			dt.Rows.RemoveAt(0);

			for (int j =0;j<_DtCompareDataBaseName[0].Rows.Count;j++)
			{
				System.Data.DataRow Newdr=dt.NewRow();

				Newdr["Code"]=_DtCompareDataBaseName[0].Rows[j]["Code"];
				Newdr["Name"]=_DtCompareDataBaseName[0].Rows[j]["Name"];
				Newdr["Total"]=_DtCompareDataBaseName[0].Rows[j]["Total"];
				dt.Rows.Add(Newdr);
			}

			for(int i=1;i<=this._DtCompareDataBaseName.Length-1;i++)
			{

					// Other schemes are aligned by row position, not by name. Row j of scheme i
					// fills row j of dt, rows beyond the base table's count are dropped, and base
					// rows with no counterpart keep their default in that column.
					for(int j=0;j<=this._DtCompareDataBaseName[i].Rows.Count-1;j++)
						if (j<dt.Rows.Count) dt.Rows[j]["Total"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["Total"];
			}
			return dt;

		}
		/// <summary>
		/// Follows the same flow as DtAllGys, with a different procedure choice (RationSortID of
		/// 500 or more) and three value columns per scheme.
		/// </summary>
		public System.Data.DataTable DtGys()
		{
			string StrSql="PR_Report_ForMainFoundation";
			if (_PMoudle.m_PrjProperty.RationSortID>=500) //2007
				StrSql="PR_Report_FinalAll";

			try
			{
				for(int i=0;i<=this._CompareDataBaseName.Length-1;i++)
				{
					_PMoudle.Connection.ChangeDatabase(_CompareDataBaseName[i]);
					_DtCompareDataBaseName[i]=_PMoudle.ExecuteDataset(CommandType.StoredProcedure,StrSql).Tables[0];
				}
			}
			finally
			{
				_PMoudle.Connection.ChangeDatabase(_CompareDataBaseName[0]);
			}
			string strSql="SELECT  '' as Code,'' as Name " +     
				",cast(0 as decimal(18,2)) as Total" +
				",cast(0 as decimal(18,2)) as FixtureTotal" +
				",cast(0 as decimal(18,2)) as AllFee";

			for(int i=1;i<=this._CompareDataBaseName.Length-1;i++)
				strSql=strSql+",cast(0 as decimal(18,2)) as Total"+i.ToString() +
					",cast(0 as decimal(18,2)) as FixtureTotal"+i.ToString()+
					",cast(0 as decimal(18,2)) as   AllFee"+i.ToString();
			DataTable dt=_PMoudle.ExecuteDataset(CommandType.Text,strSql).Tables[0];
			dt.Rows.RemoveAt(0);
			for (int j =0;j<_DtCompareDataBaseName[0].Rows.Count;j++)
			{
				System.Data.DataRow Newdr=dt.NewRow();

				// Code is copied only when the procedure's result has that column; the base AllFee
				// is read from the Sumto column.
				if (_DtCompareDataBaseName[0].Columns.IndexOf("Code")>=0) Newdr["Code"]=_DtCompareDataBaseName[0].Rows[j]["Code"];
				Newdr["Name"]=_DtCompareDataBaseName[0].Rows[j]["Name"];
				Newdr["Total"]=_DtCompareDataBaseName[0].Rows[j]["Total"];
				Newdr["FixtureTotal"]=_DtCompareDataBaseName[0].Rows[j]["FixtureTotal"];
				Newdr["AllFee"]=_DtCompareDataBaseName[0].Rows[j]["Sumto"];
				dt.Rows.Add(Newdr);
			}

			for(int i=1;i<=this._DtCompareDataBaseName.Length-1;i++)
			{
				// Suffixed columns are filled by row position, as in DtAllGys; Code and Name
				// always come from the base scheme.
				for(int j=0;j<=this._DtCompareDataBaseName[i].Rows.Count-1;j++)
					if (j<dt.Rows.Count)
					{
						dt.Rows[j]["Total"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["Total"];
						dt.Rows[j]["FixtureTotal"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["FixtureTotal"];
						dt.Rows[j]["AllFee"+i.ToString()]=this._DtCompareDataBaseName[i].Rows[j]["Sumto"];
					}
			}
			return dt;
		}
		/// <summary>
		/// Binds a summary table and captions its columns. Unlike LoadData, it removes no columns,
		/// applies no sort and ignores any exception.
		/// </summary>
		private void LoadDataGys(System.Data.DataTable dt,bool isAll)
		{
            Cursor.Current = Cursors.WaitCursor;
			try
			{
				this.m_GridItems.DataSource =dt ;
				//将不期望出现的隐藏
				m_GridItems.AllowSorting=AllowSortingEnum.None;
				m_GridItems.Cols["Name"].Width=200;

				for ( int i=m_GridItems.Cols.Count-1;i>=m_GridItems.Cols.Fixed;i--)
				{
					//排除数据择段外的 
					string tempstrBackDetail="["+m_GridItems.Cols[i].Name.Replace("1","").Replace("2","").Replace("3","").Replace("4","").Replace("5","").Replace("6","").Replace("7","").Replace("8","").Replace("9","").Replace("0","")+"]";

					// Captions keep the numeric suffix. isAll labels Total as 合计; otherwise Total
					// is labelled 建安工程费.
					if(tempstrBackDetail.Equals("[Code]")) m_GridItems.Cols[i].Caption="编号";
					else if (tempstrBackDetail.Equals("[Name]")) m_GridItems.Cols[i].Caption="项目名称";
					else if (tempstrBackDetail.Equals("[Total]")) if (isAll)  m_GridItems.Cols[i].Caption=m_GridItems.Cols[i].Name.Replace("Total","合计");
						else m_GridItems.Cols[i].Caption=m_GridItems.Cols[i].Name.Replace("Total","建安工程费");	
					else if (tempstrBackDetail.Equals("[FixtureTotal]")) m_GridItems.Cols[i].Caption=m_GridItems.Cols[i].Name.Replace("FixtureTotal","设备购置费");	
					else if (tempstrBackDetail.Equals("[AllFee]")) m_GridItems.Cols[i].Caption=m_GridItems.Cols[i].Name.Replace("AllFee","合计");	
				}
			}
			catch(Exception)
			{
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}

		private void btnAllGys_Click(object sender, System.EventArgs e)
		{
			// Total-estimate view: the rows come from DtAllGys, and isAll selects the total
			// caption.
			LoadDataGys(DtAllGys(),true);
		}

		private void btnGys_Click(object sender, System.EventArgs e)
		{
			LoadDataGys(DtGys(),false);
		}


		/// <summary>
		/// The category buttons pass the SortID values listed in getItemdata's summary; SortID 2
		/// and 3 set IsFix, and SortID 5 sets IsDepend.
		/// </summary>
		private void btnFoundation_Click(object sender, System.EventArgs e)
		{
			LoadData(1,false,false);
		}

		private void btnFix_Click(object sender, System.EventArgs e)
		{
			LoadData(2,true,false);
		}

		private void btnMachine_Click(object sender, System.EventArgs e)
		{
			LoadData(3,true,false);
		}

		private void btnTemp_Click(object sender, System.EventArgs e)
		{
			LoadData(4,false,false);
		}

		private void btnEnv_Click(object sender, System.EventArgs e)
		{
			LoadData(6,false,false);
		}

		private void btnPeople_Click(object sender, System.EventArgs e)
		{
			LoadData(7,false,false);
		}

		private void btnDepend_Click(object sender, System.EventArgs e)
		{
			LoadData(5 ,false,true);
		}

		private void btnCopy_Click(object sender, System.EventArgs e)
		{
			// Copies from row 0, so the caption row is included, through the last row and across
			// every non-fixed column, placing the range's Clip text on the clipboard.
			System.Windows.Forms.Clipboard.SetDataObject(m_GridItems.GetCellRange(0,this.m_GridItems.Cols.Fixed,this.m_GridItems.Rows.Count-1,this.m_GridItems.Cols.Count-1).Clip);
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void btnSumE_Click(object sender, System.EventArgs e)
		{
		
		}

		private void m_GridItems_BeforeEdit(object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			// Cancelling every edit keeps the grid read-only, even for values the merge filled in.
			e.Cancel =true ;
		}


	}
}

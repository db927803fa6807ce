/*
 * A page control that stacks a price-list grid above a tree grid, split by a draggable splitter.
 * LoadInitial builds both grids from the foundation form's settings and modules, and gives each
 * one a toolbar that also serves as its context menu. DataFromSource2UI then fills the upper grid,
 * makes it the tree's parent grid and selects its first data row.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;


using UI;



namespace ZalbeRex.Foundation.PageControls.Manual
{
	public class PManualCalCtrl : ZalbeRex.PageControls.PageControlBase
	{
		#region Vars
		/// <summary>
		/// Lower tree grid; UserData and UserData2 hold the two extra toolbar commands created in
		/// LoadInitial.
		/// </summary>
		BaseTree m_Tree ;
		BaseGrid m_GridManual;

		System.Windows.Forms.Splitter splitter1;
		System.Windows.Forms.Label lblmanPrice;
		System.Windows.Forms.Panel pnlmanprice;
		System.Windows.Forms.Panel pnlmandetail;
		System.Windows.Forms.Label label1;

		private System.ComponentModel.Container components = null;
		#endregion

		public PManualCalCtrl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		#region Component Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// The components container is released only on an explicit dispose, not from the
			// finalizer path.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.m_Tree = new BaseTree();
            this.m_GridManual = new BaseGrid();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.lblmanPrice = new System.Windows.Forms.Label();
            this.pnlmanprice = new System.Windows.Forms.Panel();
            this.pnlmandetail = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.m_Tree)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridManual)).BeginInit();
            this.pnlmanprice.SuspendLayout();
            this.pnlmandetail.SuspendLayout();
            this.SuspendLayout();
            // 
            // m_Tree
            // 
            this.m_Tree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
            this.m_Tree.AutoResize = false;
            this.m_Tree.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Flat;
            this.m_Tree.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
                "ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
                "tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextA" +
                "lignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_Tree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_Tree.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw;
            this.m_Tree.ExtendLastCol = true;
            this.m_Tree.GridCaption = "";
            this.m_Tree.GridName = "";
            this.m_Tree.isFresh = false;
            this.m_Tree.Location = new System.Drawing.Point(0, 23);
            this.m_Tree.Name = "m_Tree";
            this.m_Tree.ParentGrid = null;
            this.m_Tree.PrimaryKeyName = "ID";
            this.m_Tree.Rows.DefaultSize = 18;
            this.m_Tree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.RowRange;
            this.m_Tree.ShowCursor = true;
            this.m_Tree.Size = new System.Drawing.Size(928, 254);
            this.m_Tree.StyleInfo = "Normal{Font:宋体, 9pt;BackColor:Window;}\tAlternate{BackColor:Window;}\tFixed{BackCo" +
                "lor:Control;ForeColor:ControlText;TextAlign:CenterBottom;Border:Flat,1,ControlDa" +
                "rk,Both;}\tHighlight{BackColor:Highlight;ForeColor:HighlightText;}\tFocus{}\tEdito" +
                "r{}\tSearch{BackColor:Highlight;ForeColor:HighlightText;}\tFrozen{BackColor:Beige" +
                ";}\tNewRow{}\tEmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" +
                "\tGrandTotal{BackColor:Black;ForeColor:White;}\tSubtotal0{BackColor:ControlDarkDar" +
                "k;ForeColor:White;}\tSubtotal1{BackColor:ControlDarkDark;ForeColor:White;}\tSubto" +
                "tal2{BackColor:ControlDarkDark;ForeColor:White;}\tSubtotal3{BackColor:ControlDar" +
                "kDark;ForeColor:White;}\tSubtotal4{BackColor:ControlDarkDark;ForeColor:White;}\tS" +
                "ubtotal5{BackColor:ControlDarkDark;ForeColor:White;}\t";
            this.m_Tree.TabIndex = 0;
            this.m_Tree.Tree.Column = 1;
            this.m_Tree.Tree.LineStyle = System.Drawing.Drawing2D.DashStyle.Solid;
            this.m_Tree.UIElement = null;
            this.m_Tree.UserData = null;
            this.m_Tree.UserData2 = null;
            this.m_Tree.UserData3 = null;
            this.m_Tree.UserData4 = null;
            // 
            // m_GridManual
            // 
            this.m_GridManual.AutoResize = false;
            this.m_GridManual.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Flat;
            this.m_GridManual.ColumnInfo = "10,1,0,0,0,75,Columns:0{Width:16;AllowResizing:False;TextAlignFixed:CenterBottom;" +
                "}\t1{TextAlignFixed:CenterBottom;}\t2{TextAlignFixed:CenterBottom;}\t3{TextAlignF" +
                "ixed:CenterBottom;}\t4{TextAlignFixed:CenterBottom;}\t5{TextAlignFixed:CenterBot" +
                "tom;}\t6{TextAlignFixed:CenterBottom;}\t7{TextAlignFixed:CenterBottom;}\t8{TextA" +
                "lignFixed:CenterBottom;}\t9{TextAlignFixed:CenterBottom;}\t";
            this.m_GridManual.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_GridManual.ExtendLastCol = true;
            this.m_GridManual.GridCaption = "";
            this.m_GridManual.GridName = "";
            this.m_GridManual.isFresh = false;
            this.m_GridManual.Location = new System.Drawing.Point(0, 23);
            this.m_GridManual.Name = "m_GridManual";
            this.m_GridManual.ParentGrid = null;
            this.m_GridManual.PrimaryKeyName = "";
            this.m_GridManual.Rows.DefaultSize = 18;
            this.m_GridManual.ShowCursor = true;
            this.m_GridManual.Size = new System.Drawing.Size(928, 201);
            this.m_GridManual.TabIndex = 1;
            this.m_GridManual.UIElement = null;
            this.m_GridManual.UserData = null;
            this.m_GridManual.UserData2 = null;
            this.m_GridManual.UserData3 = null;
            this.m_GridManual.UserData4 = null;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 224);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(928, 3);
            this.splitter1.TabIndex = 2;
            this.splitter1.TabStop = false;
            // 
            // lblmanPrice
            // 
            this.lblmanPrice.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblmanPrice.Location = new System.Drawing.Point(0, 0);
            this.lblmanPrice.Name = "lblmanPrice";
            this.lblmanPrice.Size = new System.Drawing.Size(928, 23);
            this.lblmanPrice.TabIndex = 3;
            this.lblmanPrice.Text = "人工单价列表";
            this.lblmanPrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlmanprice
            // 
            this.pnlmanprice.Controls.Add(this.m_GridManual);
            this.pnlmanprice.Controls.Add(this.lblmanPrice);
            this.pnlmanprice.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlmanprice.Location = new System.Drawing.Point(0, 0);
            this.pnlmanprice.Name = "pnlmanprice";
            this.pnlmanprice.Size = new System.Drawing.Size(928, 224);
            this.pnlmanprice.TabIndex = 4;
            // 
            // pnlmandetail
            // 
            this.pnlmandetail.Controls.Add(this.m_Tree);
            this.pnlmandetail.Controls.Add(this.label1);
            this.pnlmandetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlmandetail.Location = new System.Drawing.Point(0, 227);
            this.pnlmandetail.Name = "pnlmandetail";
            this.pnlmandetail.Size = new System.Drawing.Size(928, 277);
            this.pnlmandetail.TabIndex = 5;
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(928, 23);
            this.label1.TabIndex = 4;
            this.label1.Text = "人工单价明细";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // PManualCalCtrl
            // 
            this.Controls.Add(this.pnlmandetail);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.pnlmanprice);
            this.Name = "PManualCalCtrl";
            this.Size = new System.Drawing.Size(928, 504);
            ((System.ComponentModel.ISupportInitialize)(this.m_Tree)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.m_GridManual)).EndInit();
            this.pnlmanprice.ResumeLayout(false);
            this.pnlmandetail.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion
		#endregion

		/// <summary>
		/// Sets up grids and toolbars once; data is loaded separately in DataFromSource2UI.
		/// </summary>
		protected override void LoadInitial()
		{
			Cursor.Current=Cursors.WaitCursor;
			base.LoadInitial ();

			m_GridManual.InitialBaseGrid(this.ItemFormFoundation.m_PrjGridSetting,ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjManual);

			m_PageName=ZalbeRex.Foundation.Enum.EnumPageName.ManualCal;
			// Concatenating the enum with a string uses its member name, giving
			// "ManualCalGridManual" here.
			m_GridManual.GridName=m_PageName+"GridManual";	
			
			m_Tree.InitialBaseTree(this.ItemFormFoundation.m_PrjTreeSetting,ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjManualCal);
			m_Tree.GridName=m_PageName+"GridTree";
			
			// Each grid gets its own UIElement, but both share the form's command holder.
			m_GridManual.UIElement=new UI.UIElement(this.ItemFormFoundation.c1CmdHolderItem);
			m_Tree.UIElement=new UI.UIElement(this.ItemFormFoundation.c1CmdHolderItem);

			string strTW="添加|删除|同级插入|下级插入|上移|下移|升级|降级";

			// The pipe-separated names are passed to CustmerToolBar, which returns the toolbar for
			// the tree.
			C1.Win.C1Command.C1ToolBar tw=m_Tree.UIElement.CustmerToolBar(strTW);

			C1.Win.C1Command.C1Command loadMRtails=new C1.Win.C1Command.C1Command();
			loadMRtails.Text="加载默认明细";
			loadMRtails.Image=(System.Drawing.Image)(UIResource.ImageList.Images[UIResourceIndex.Option]);
			C1.Win.C1Command.C1CommandLink loadMRtailsLink=new C1.Win.C1Command.C1CommandLink(loadMRtails);
			loadMRtailsLink.ButtonLook=C1.Win.C1Command.ButtonLookFlags.Image|C1.Win.C1Command.ButtonLookFlags.Text;
			// The command is added to the shared holder, and its click is handled by the
			// Fm_PrjManualCal module.
			this.m_ItemFormFoundation.c1CmdHolderItem.Commands.Add(loadMRtails);
			loadMRtails.Click+=new C1.Win.C1Command.ClickEventHandler(this.ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjManualCal.setup_Click);
			// Delimiter draws a separator before this button, setting the extra commands apart
			// from the standard ones.
			loadMRtailsLink.Delimiter=true;
			tw.CommandLinks.Add(loadMRtailsLink);

			C1.Win.C1Command.C1Command loadConstants=new C1.Win.C1Command.C1Command();
			loadConstants.Text="公式常量列表";
			loadConstants.Image=(System.Drawing.Image)(UIResource.ImageList.Images[UIResourceIndex.List]);
			C1.Win.C1Command.C1CommandLink loadConstantsLink=new C1.Win.C1Command.C1CommandLink(loadConstants);
			loadConstantsLink.ButtonLook=C1.Win.C1Command.ButtonLookFlags.Image|C1.Win.C1Command.ButtonLookFlags.Text;
			this.m_ItemFormFoundation.c1CmdHolderItem.Commands.Add(loadConstants);
			loadConstants.Click+=new C1.Win.C1Command.ClickEventHandler(this.ItemFormFoundation.m_PrjModuleFoundation.Fm_PrjManualCal.FormulaConstants_Click);
			tw.CommandLinks.Add(loadConstantsLink);

			this.m_Tree.UserData=loadMRtails;
			this.m_Tree.UserData2=loadConstants;

			// The same toolbar is docked in the detail panel and used as the tree's context menu.
			this.pnlmandetail.Controls.Add(tw); 
			m_Tree.GridContextMenu=tw;

			C1.Win.C1Command.C1ToolBar mw=m_GridManual.UIElement.CustmerToolBar("添加|删除");
			this.pnlmanprice.Controls.Add(mw); 
			m_GridManual.GridContextMenu=mw;	
			Cursor.Current=Cursors.Default;
		}

		protected override void DataFromSource2UI()
		{					
			Cursor.Current=Cursors.WaitCursor;	
			base.DataFromSource2UI();
			// Only the upper grid is filled directly.
			m_GridManual.UpdateData(true,m_ItemFormFoundation.m_PrjModuleFoundation.WorldSelectRationsort,null);	

			// The parent link is set after the upper grid holds data.
			m_Tree.ParentGrid=m_GridManual;

			// Rows.Fixed is the index of the first non-fixed row, so this selects the first data
			// row.
			this.m_GridManual.Row=this.m_GridManual.Rows.Fixed;

			Cursor.Current=Cursors.Default;
		}
		/// <summary>
		/// Nothing extra is done when the page closes.
		/// </summary>
		protected override void DoSomeWhenClosing()
		{
		}
	} 
}

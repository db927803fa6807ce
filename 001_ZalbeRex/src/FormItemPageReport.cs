using System;
using System.Data.OleDb;
using System.Drawing;
using System.Windows.Forms;
using UI;
using ZalbeRex;

namespace ZalbeRex
{
	/// <summary>
	/// 报表
	/// </summary>

	public partial class FormItemPageReport : System.Windows.Forms.Form
	{
		#region Windows 窗体设计器生成的代码

		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormItemPageReport));
            this.tabPage1 = new Crownwood.Magic.Controls.TabPage();
            this.buttonPrintSet = new System.Windows.Forms.Button();
            this.checkedListBoxAssist = new System.Windows.Forms.CheckedListBox();
            this.label5 = new System.Windows.Forms.Label();
            this.treeViewReportMain = new System.Windows.Forms.TreeView();
            this.imageListTree = new System.Windows.Forms.ImageList(this.components);
            this.imageListSmall = new System.Windows.Forms.ImageList(this.components);
            this.gbx_Fbgs = new System.Windows.Forms.GroupBox();
            this.checkedListBoxReport = new System.Windows.Forms.CheckedListBox();
            this.TableStyle = new Crownwood.Magic.Controls.TabPage();
            this.label17 = new System.Windows.Forms.Label();
            this.gbx_BasePrice = new System.Windows.Forms.GroupBox();
            this.checkedListBoxEquipment = new System.Windows.Forms.CheckedListBox();
            this.checkedListBoxBasePrice = new System.Windows.Forms.CheckedListBox();
            this.groupBox5 = new System.Windows.Forms.GroupBox();
            this.checkedListBoxDrive = new System.Windows.Forms.CheckedListBox();
            this.checkedListBoxTemp = new System.Windows.Forms.CheckedListBox();
            this.groupBox4 = new System.Windows.Forms.GroupBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.gbx_Price = new System.Windows.Forms.GroupBox();
            this.tabControlPrice = new System.Windows.Forms.TabControl();
            this.label11 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.label9 = new System.Windows.Forms.Label();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.gbx_Engineer = new System.Windows.Forms.GroupBox();
            this.tabControlEngineer = new System.Windows.Forms.TabControl();
            this.label13 = new System.Windows.Forms.Label();
            this.label15 = new System.Windows.Forms.Label();
            this.gbx_SubItem = new System.Windows.Forms.GroupBox();
            this.checkedListBoxSubReport = new System.Windows.Forms.CheckedListBox();
            this.gbx_Move = new System.Windows.Forms.GroupBox();
            this.checkedListBoxPeopleMoveReport = new System.Windows.Forms.CheckedListBox();
            this.tabControlStyle = new Crownwood.Magic.Controls.TabControl();
            this.TableStyleLeft_none = new Crownwood.Magic.Controls.TabPage();
            this.c1ToolBarStyle = new C1.Win.C1Command.C1ToolBar();
            this.c1CommandLinkStyle = new C1.Win.C1Command.C1CommandLink();
            this.commandHolderStyle = new C1.Win.C1Command.C1CommandHolder();
            this.C1CommandStyle = new C1.Win.C1Command.C1Command();
            this.TableStyleLeft_Page = new Crownwood.Magic.Controls.TabPage();
            this.c1ToolBarStyles = new C1.Win.C1Command.C1ToolBar();
            this.c1CommandLinkStyles = new C1.Win.C1Command.C1CommandLink();
            this.C1CommandStyles = new C1.Win.C1Command.C1Command();
            this.toolBarBasePrice = new MyToolBar.MyToolBar();
            this.label16 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.toolBarPrice = new MyToolBar.MyToolBar();
            this.toolBarEngineer = new MyToolBar.MyToolBar();
            this.c1CommandHolder1 = new C1.Win.C1Command.C1CommandHolder();
            this.C1CommandPrint = new C1.Win.C1Command.C1Command();
            this.toolBarTop = new MyToolBar.MyToolBar();
            this.C1CommandReady = new C1.Win.C1Command.C1Command();
            this.tabPage1.SuspendLayout();
            this.gbx_BasePrice.SuspendLayout();
            this.groupBox5.SuspendLayout();
            this.gbx_Price.SuspendLayout();
            this.gbx_Engineer.SuspendLayout();
            this.gbx_SubItem.SuspendLayout();
            this.gbx_Move.SuspendLayout();
            this.tabControlStyle.SuspendLayout();
            this.TableStyleLeft_none.SuspendLayout();
            this.TableStyleLeft_Page.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.buttonPrintSet);
            this.tabPage1.Controls.Add(this.checkedListBoxAssist);
            this.tabPage1.Controls.Add(this.label5);
            this.tabPage1.Controls.Add(this.treeViewReportMain);
            this.tabPage1.Controls.Add(this.gbx_Fbgs);
            this.tabPage1.Controls.Add(this.checkedListBoxReport);
            this.tabPage1.Controls.Add(this.TableStyle);
            this.tabPage1.Controls.Add(this.gbx_BasePrice);
            this.tabPage1.Controls.Add(this.gbx_Price);
            this.tabPage1.Controls.Add(this.gbx_Engineer);
            this.tabPage1.Controls.Add(this.gbx_SubItem);
            this.tabPage1.Controls.Add(this.gbx_Move);
            this.tabPage1.Location = new System.Drawing.Point(0, 0);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Size = new System.Drawing.Size(736, 373);
            this.tabPage1.TabIndex = 14;
            this.tabPage1.Title = "报表输出";
            // 
            // buttonPrintSet
            // 
            this.buttonPrintSet.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.buttonPrintSet.Image = ((System.Drawing.Image)(resources.GetObject("buttonPrintSet.Image")));
            this.buttonPrintSet.Location = new System.Drawing.Point(200, 140);
            this.buttonPrintSet.Name = "buttonPrintSet";
            this.buttonPrintSet.Size = new System.Drawing.Size(16, 16);
            this.buttonPrintSet.TabIndex = 168;
            this.buttonPrintSet.Visible = false;
            this.buttonPrintSet.Click += new System.EventHandler(this.buttonPrintSet_Click);
            // 
            // checkedListBoxAssist
            // 
            this.checkedListBoxAssist.CheckOnClick = true;
            this.checkedListBoxAssist.Location = new System.Drawing.Point(0, 68);
            this.checkedListBoxAssist.Name = "checkedListBoxAssist";
            this.checkedListBoxAssist.Size = new System.Drawing.Size(160, 80);
            this.checkedListBoxAssist.TabIndex = 129;
            this.checkedListBoxAssist.Visible = false;
            this.checkedListBoxAssist.SelectedIndexChanged += new System.EventHandler(this.checkedListBoxReportSubAssist_SelectedIndexChanged);
            // 
            // label5
            // 
            this.label5.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.label5.BackColor = System.Drawing.Color.DarkKhaki;
            this.label5.Location = new System.Drawing.Point(0, 0);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(734, 20);
            this.label5.TabIndex = 140;
            this.label5.Text = "报表选择";
            // 
            // treeViewReportMain
            // 
            this.treeViewReportMain.CheckBoxes = true;
            this.treeViewReportMain.ImageList = this.imageListTree;
            this.treeViewReportMain.Location = new System.Drawing.Point(448, 152);
            this.treeViewReportMain.Name = "treeViewReportMain";
            this.treeViewReportMain.Size = new System.Drawing.Size(408, 440);
            this.treeViewReportMain.StateImageList = this.imageListSmall;
            this.treeViewReportMain.TabIndex = 141;
            this.treeViewReportMain.Visible = false;
            this.treeViewReportMain.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.treeViewReportMain_AfterCheck);
            // 
            // imageListTree
            // 
            this.imageListTree.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
            this.imageListTree.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListTree.ImageStream")));
            this.imageListTree.TransparentColor = System.Drawing.Color.Transparent;
            this.imageListTree.Images.SetKeyName(0, "");
            this.imageListTree.Images.SetKeyName(1, "");
            this.imageListTree.Images.SetKeyName(2, "");
            this.imageListTree.Images.SetKeyName(3, "");
            this.imageListTree.Images.SetKeyName(4, "");
            this.imageListTree.Images.SetKeyName(5, "");
            this.imageListTree.Images.SetKeyName(6, "");
            this.imageListTree.Images.SetKeyName(7, "");
            this.imageListTree.Images.SetKeyName(8, "");
            this.imageListTree.Images.SetKeyName(9, "");
            this.imageListTree.Images.SetKeyName(10, "");
            // 
            // imageListSmall
            // 
            this.imageListSmall.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
            this.imageListSmall.ImageSize = new System.Drawing.Size(13, 13);
            this.imageListSmall.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // gbx_Fbgs
            // 
            this.gbx_Fbgs.Controls.Add(this.checkedListBoxReport);
            this.gbx_Fbgs.Dock = System.Windows.Forms.DockStyle.Left;
            this.gbx_Fbgs.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.gbx_Fbgs.Location = new System.Drawing.Point(0, 20);
            this.gbx_Fbgs.Name = "gbx_Fbgs";
            this.gbx_Fbgs.Size = new System.Drawing.Size(166, 353);
            this.gbx_Fbgs.TabIndex = 164;
            this.gbx_Fbgs.TabStop = false;
            // 
            // checkedListBoxReport
            // 
            this.checkedListBoxReport.CheckOnClick = true;
            this.checkedListBoxReport.Location = new System.Drawing.Point(0, 16);
            this.checkedListBoxReport.Name = "checkedListBoxReport";
            this.checkedListBoxReport.Size = new System.Drawing.Size(160, 336);
            this.checkedListBoxReport.TabIndex = 128;
            this.checkedListBoxReport.Visible = false;
            // 
            // TableStyle
            // 
            this.TableStyle.Location = new System.Drawing.Point(0, 0);
            this.TableStyle.Name = "TableStyle";
            this.TableStyle.Selected = false;
            this.TableStyle.Size = new System.Drawing.Size(736, 373);
            this.TableStyle.TabIndex = 17;
            this.TableStyle.Title = "表格格式设置";
            // 
            // label17
            // 
            this.label17.Location = new System.Drawing.Point(0, 0);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(0, 0);
            this.label17.TabIndex = 130;
            // 
            // gbx_BasePrice
            // 
            this.gbx_BasePrice.Controls.Add(this.checkedListBoxEquipment);
            this.gbx_BasePrice.Controls.Add(this.checkedListBoxBasePrice);
            this.gbx_BasePrice.Controls.Add(this.groupBox5);
            this.gbx_BasePrice.Controls.Add(this.checkedListBoxTemp);
            this.gbx_BasePrice.Controls.Add(this.groupBox4);
            this.gbx_BasePrice.Controls.Add(this.groupBox1);
            this.gbx_BasePrice.Controls.Add(this.groupBox2);
            this.gbx_BasePrice.Location = new System.Drawing.Point(160, 96);
            this.gbx_BasePrice.Name = "gbx_BasePrice";
            this.gbx_BasePrice.Size = new System.Drawing.Size(192, 272);
            this.gbx_BasePrice.TabIndex = 166;
            this.gbx_BasePrice.TabStop = false;
            this.gbx_BasePrice.Visible = false;
            // 
            // checkedListBoxEquipment
            // 
            this.checkedListBoxEquipment.CheckOnClick = true;
            this.checkedListBoxEquipment.Location = new System.Drawing.Point(0, 16);
            this.checkedListBoxEquipment.Name = "checkedListBoxEquipment";
            this.checkedListBoxEquipment.Size = new System.Drawing.Size(190, 36);
            this.checkedListBoxEquipment.TabIndex = 129;
            this.checkedListBoxEquipment.Visible = false;
            // 
            // checkedListBoxBasePrice
            // 
            this.checkedListBoxBasePrice.CheckOnClick = true;
            this.checkedListBoxBasePrice.Location = new System.Drawing.Point(0, 60);
            this.checkedListBoxBasePrice.Name = "checkedListBoxBasePrice";
            this.checkedListBoxBasePrice.Size = new System.Drawing.Size(190, 116);
            this.checkedListBoxBasePrice.TabIndex = 130;
            this.checkedListBoxBasePrice.Visible = false;
            // 
            // groupBox5
            // 
            this.groupBox5.Controls.Add(this.checkedListBoxDrive);
            this.groupBox5.Location = new System.Drawing.Point(352, 196);
            this.groupBox5.Name = "groupBox5";
            this.groupBox5.Size = new System.Drawing.Size(192, 80);
            this.groupBox5.TabIndex = 162;
            this.groupBox5.TabStop = false;
            this.groupBox5.Visible = false;
            // 
            // checkedListBoxDrive
            // 
            this.checkedListBoxDrive.CheckOnClick = true;
            this.checkedListBoxDrive.Location = new System.Drawing.Point(0, 8);
            this.checkedListBoxDrive.Name = "checkedListBoxDrive";
            this.checkedListBoxDrive.Size = new System.Drawing.Size(190, 68);
            this.checkedListBoxDrive.TabIndex = 131;
            this.checkedListBoxDrive.Visible = false;
            // 
            // checkedListBoxTemp
            // 
            this.checkedListBoxTemp.CheckOnClick = true;
            this.checkedListBoxTemp.Location = new System.Drawing.Point(0, 176);
            this.checkedListBoxTemp.Name = "checkedListBoxTemp";
            this.checkedListBoxTemp.Size = new System.Drawing.Size(190, 96);
            this.checkedListBoxTemp.TabIndex = 132;
            this.checkedListBoxTemp.Visible = false;
            // 
            // groupBox4
            // 
            this.groupBox4.Location = new System.Drawing.Point(352, 68);
            this.groupBox4.Name = "groupBox4";
            this.groupBox4.Size = new System.Drawing.Size(272, 128);
            this.groupBox4.TabIndex = 163;
            this.groupBox4.TabStop = false;
            this.groupBox4.Visible = false;
            // 
            // groupBox1
            // 
            this.groupBox1.Location = new System.Drawing.Point(496, 208);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(152, 80);
            this.groupBox1.TabIndex = 164;
            this.groupBox1.TabStop = false;
            this.groupBox1.Visible = false;
            // 
            // groupBox2
            // 
            this.groupBox2.Location = new System.Drawing.Point(396, 144);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(152, 72);
            this.groupBox2.TabIndex = 163;
            this.groupBox2.TabStop = false;
            this.groupBox2.Visible = false;
            // 
            // gbx_Price
            // 
            this.gbx_Price.Controls.Add(this.tabControlPrice);
            this.gbx_Price.Controls.Add(this.label11);
            this.gbx_Price.Controls.Add(this.label7);
            this.gbx_Price.Controls.Add(this.label9);
            this.gbx_Price.Controls.Add(this.groupBox3);
            this.gbx_Price.Controls.Add(this.toolBarPrice);
            this.gbx_Price.Location = new System.Drawing.Point(232, 16);
            this.gbx_Price.Name = "gbx_Price";
            this.gbx_Price.Size = new System.Drawing.Size(296, 184);
            this.gbx_Price.TabIndex = 166;
            this.gbx_Price.TabStop = false;
            this.gbx_Price.Visible = false;
            // 
            // tabControlPrice
            // 
            this.tabControlPrice.BackColor = System.Drawing.SystemColors.Control;
            this.tabControlPrice.Location = new System.Drawing.Point(0, 72);
            this.tabControlPrice.Name = "tabControlPrice";
            this.tabControlPrice.SelectedIndex = 0;
            this.tabControlPrice.ShowToolTips = true;
            this.tabControlPrice.Size = new System.Drawing.Size(128, 112);
            this.tabControlPrice.TabIndex = 254;
            this.tabControlPrice.Visible = false;
            this.tabControlPrice.MouseUp += new System.Windows.Forms.MouseEventHandler(this.tabControlPriceAfterEdit);
            // 
            // label11
            // 
            this.label11.Location = new System.Drawing.Point(12, 48);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(88, 24);
            this.label11.TabIndex = 252;
            this.label11.Text = "▃▅▆▆▅▃";
            this.label11.Visible = false;
            // 
            // label7
            // 
            this.label7.Location = new System.Drawing.Point(0, 0);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(0, 0);
            this.label7.TabIndex = 130;
            // 
            // label9
            // 
            this.label9.Location = new System.Drawing.Point(0, 0);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(0, 0);
            this.label9.TabIndex = 130;
            // 
            // groupBox3
            // 
            this.groupBox3.Location = new System.Drawing.Point(160, 8);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(128, 168);
            this.groupBox3.TabIndex = 161;
            this.groupBox3.TabStop = false;
            this.groupBox3.Visible = false;
            // 
            // gbx_Engineer
            // 
            this.gbx_Engineer.Controls.Add(this.tabControlEngineer);
            this.gbx_Engineer.Controls.Add(this.label13);
            this.gbx_Engineer.Controls.Add(this.label15);
            this.gbx_Engineer.Location = new System.Drawing.Point(568, 16);
            this.gbx_Engineer.Name = "gbx_Engineer";
            this.gbx_Engineer.Size = new System.Drawing.Size(218, 188);
            this.gbx_Engineer.TabIndex = 166;
            this.gbx_Engineer.TabStop = false;
            this.gbx_Engineer.Visible = false;
            // 
            // tabControlEngineer
            // 
            this.tabControlEngineer.BackColor = System.Drawing.SystemColors.Control;
            this.tabControlEngineer.Location = new System.Drawing.Point(16, 32);
            this.tabControlEngineer.Name = "tabControlEngineer";
            this.tabControlEngineer.SelectedIndex = 0;
            this.tabControlEngineer.ShowToolTips = true;
            this.tabControlEngineer.Size = new System.Drawing.Size(182, 152);
            this.tabControlEngineer.TabIndex = 255;
            this.tabControlEngineer.Visible = false;
            this.tabControlEngineer.MouseUp += new System.Windows.Forms.MouseEventHandler(this.tabControlEngineerAfterEdit);
            // 
            // label13
            // 
            this.label13.Location = new System.Drawing.Point(0, 0);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(0, 0);
            this.label13.TabIndex = 130;
            // 
            // label15
            // 
            this.label15.Location = new System.Drawing.Point(0, 0);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(0, 0);
            this.label15.TabIndex = 130;
            // 
            // gbx_SubItem
            // 
            this.gbx_SubItem.Controls.Add(this.checkedListBoxSubReport);
            this.gbx_SubItem.Dock = System.Windows.Forms.DockStyle.Left;
            this.gbx_SubItem.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.gbx_SubItem.Location = new System.Drawing.Point(166, 20);
            this.gbx_SubItem.Name = "gbx_SubItem";
            this.gbx_SubItem.Size = new System.Drawing.Size(126, 353);
            this.gbx_SubItem.TabIndex = 165;
            this.gbx_SubItem.TabStop = false;
            // 
            // checkedListBoxSubReport
            // 
            this.checkedListBoxSubReport.CheckOnClick = true;
            this.checkedListBoxSubReport.Location = new System.Drawing.Point(0, 16);
            this.checkedListBoxSubReport.Name = "checkedListBoxSubReport";
            this.checkedListBoxSubReport.Size = new System.Drawing.Size(126, 336);
            this.checkedListBoxSubReport.TabIndex = 129;
            this.checkedListBoxSubReport.Visible = false;
            // 
            // gbx_Move
            // 
            this.gbx_Move.Controls.Add(this.checkedListBoxPeopleMoveReport);
            this.gbx_Move.Controls.Add(this.tabControlStyle);
            this.gbx_Move.Location = new System.Drawing.Point(240, 48);
            this.gbx_Move.Name = "gbx_Move";
            this.gbx_Move.Size = new System.Drawing.Size(216, 188);
            this.gbx_Move.TabIndex = 166;
            this.gbx_Move.TabStop = false;
            this.gbx_Move.Visible = false;
            // 
            // checkedListBoxPeopleMoveReport
            // 
            this.checkedListBoxPeopleMoveReport.CheckOnClick = true;
            this.checkedListBoxPeopleMoveReport.Location = new System.Drawing.Point(8, 16);
            this.checkedListBoxPeopleMoveReport.Name = "checkedListBoxPeopleMoveReport";
            this.checkedListBoxPeopleMoveReport.Size = new System.Drawing.Size(200, 85);
            this.checkedListBoxPeopleMoveReport.TabIndex = 131;
            this.checkedListBoxPeopleMoveReport.Visible = false;
            // 
            // tabControlStyle
            // 
            this.tabControlStyle.BackColor = System.Drawing.SystemColors.Control;
            this.tabControlStyle.BoldSelectedPage = true;
            this.tabControlStyle.IDEPixelBorder = true;
            this.tabControlStyle.Location = new System.Drawing.Point(32, 96);
            this.tabControlStyle.Name = "tabControlStyle";
            this.tabControlStyle.PositionTop = true;
            this.tabControlStyle.SelectedIndex = 1;
            this.tabControlStyle.SelectedTab = this.TableStyleLeft_Page;
            this.tabControlStyle.Size = new System.Drawing.Size(152, 56);
            this.tabControlStyle.TabIndex = 166;
            this.tabControlStyle.TabPages.AddRange(new Crownwood.Magic.Controls.TabPage[] {
            this.TableStyleLeft_none,
            this.TableStyleLeft_Page});
            this.tabControlStyle.Visible = false;
            // 
            // TableStyleLeft_none
            // 
            this.TableStyleLeft_none.Controls.Add(this.c1ToolBarStyle);
            this.TableStyleLeft_none.ImageIndex = -1;
            this.TableStyleLeft_none.Location = new System.Drawing.Point(0, 19);
            this.TableStyleLeft_none.Name = "TableStyleLeft_none";
            this.TableStyleLeft_none.Size = new System.Drawing.Size(152, 56);
            this.TableStyleLeft_none.TabIndex = 1;
            this.TableStyleLeft_none.Text = "hide_page";
            // 
            // c1ToolBarStyle
            // 
            this.c1ToolBarStyle.AutoSize = false;
            this.c1ToolBarStyle.ButtonAlign = System.Drawing.StringAlignment.Near;
            this.c1ToolBarStyle.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.Vertical;
            this.c1ToolBarStyle.CommandHolder = this.commandHolderStyle;
            this.c1ToolBarStyle.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.c1CommandLinkStyle});
            this.c1ToolBarStyle.Dock = System.Windows.Forms.DockStyle.Top;
            this.c1ToolBarStyle.Location = new System.Drawing.Point(0, 0);
            this.c1ToolBarStyle.Movable = false;
            this.c1ToolBarStyle.Name = "c1ToolBarStyle";
            this.c1ToolBarStyle.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.c1ToolBarStyle.Size = new System.Drawing.Size(152, 56);
            this.c1ToolBarStyle.Text = "c1ToolBar1";
            // 
            // c1CommandLinkStyle
            // 
            this.c1CommandLinkStyle.Command = this.C1CommandStyle;
            // 
            // C1CommandStyle
            // 
            this.C1CommandStyle.Name = "C1CommandStyle";
            this.C1CommandStyle.Text = "表格样式";
            // 
            // TableStyleLeft_Page
            // 
            this.TableStyleLeft_Page.Controls.Add(this.c1ToolBarStyles);
            this.TableStyleLeft_Page.ImageIndex = -1;
            this.TableStyleLeft_Page.Location = new System.Drawing.Point(0, 19);
            this.TableStyleLeft_Page.Name = "TableStyleLeft_Page";
            this.TableStyleLeft_Page.Size = new System.Drawing.Size(152, 37);
            this.TableStyleLeft_Page.TabIndex = 0;
            this.TableStyleLeft_Page.Text = "表格样式";
            // 
            // c1ToolBarStyles
            // 
            this.c1ToolBarStyles.AutoSize = false;
            this.c1ToolBarStyles.ButtonAlign = System.Drawing.StringAlignment.Near;
            this.c1ToolBarStyles.ButtonLayoutVert = C1.Win.C1Command.ButtonLayoutEnum.Vertical;
            this.c1ToolBarStyles.CommandHolder = this.commandHolderStyle;
            this.c1ToolBarStyles.CommandLinks.AddRange(new C1.Win.C1Command.C1CommandLink[] {
            this.c1CommandLinkStyles});
            this.c1ToolBarStyles.Location = new System.Drawing.Point(0, 0);
            this.c1ToolBarStyles.Movable = false;
            this.c1ToolBarStyles.Name = "c1ToolBarStyles";
            this.c1ToolBarStyles.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.c1ToolBarStyles.Size = new System.Drawing.Size(152, 37);
            this.c1ToolBarStyles.Text = "c1ToolBar1";
            // 
            // c1CommandLinkStyles
            // 
            this.c1CommandLinkStyles.Command = this.C1CommandStyles;
            // 
            // C1CommandStyles
            // 
            this.C1CommandStyles.Name = "C1CommandStyles";
            // 
            // toolBarBasePrice
            // 
            this.toolBarBasePrice.AutoSize = false;
            this.toolBarBasePrice.BorderStyle = Crownwood.Magic.Common.BorderStyle.FixedSingle;
            this.toolBarBasePrice.ImageList = null;
            this.toolBarBasePrice.Location = new System.Drawing.Point(200, 0);
            this.toolBarBasePrice.Name = "toolBarBasePrice";
            this.toolBarBasePrice.ShowToolTips = true;
            this.toolBarBasePrice.Size = new System.Drawing.Size(536, 24);
            this.toolBarBasePrice.TabIndex = 170;
            this.toolBarBasePrice.Visible = false;
            this.toolBarBasePrice.ButtonClick += new MyToolBar.MyToolBar.ClickEventHandler(this.toolBarBasePrice_ButtonClick);
            this.toolBarBasePrice.ComboSelectionChanged += new MyToolBar.MyToolBar.SelectionChangedEventHandler(this.toolBarReportSubBasePrice_ComboSelectionChanged);
            // 
            // label16
            // 
            this.label16.Location = new System.Drawing.Point(0, 0);
            this.label16.Name = "label16";
            this.label16.Size = new System.Drawing.Size(0, 0);
            this.label16.TabIndex = 130;
            // 
            // label6
            // 
            this.label6.Location = new System.Drawing.Point(0, 0);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(0, 0);
            this.label6.TabIndex = 130;
            // 
            // label8
            // 
            this.label8.Location = new System.Drawing.Point(0, 0);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(0, 0);
            this.label8.TabIndex = 130;
            // 
            // toolBarPrice
            // 
            this.toolBarPrice.AutoSize = false;
            this.toolBarPrice.BorderStyle = Crownwood.Magic.Common.BorderStyle.FixedSingle;
            this.toolBarPrice.ImageList = null;
            this.toolBarPrice.Location = new System.Drawing.Point(160, 0);
            this.toolBarPrice.Name = "toolBarPrice";
            this.toolBarPrice.ShowToolTips = true;
            this.toolBarPrice.Size = new System.Drawing.Size(136, 24);
            this.toolBarPrice.TabIndex = 169;
            this.toolBarPrice.Visible = false;
            this.toolBarPrice.ButtonClick += new MyToolBar.MyToolBar.ClickEventHandler(this.toolBarPrice_ButtonClick);
            this.toolBarPrice.ComboSelectionChanged += new MyToolBar.MyToolBar.SelectionChangedEventHandler(this.toolBarReportSubPrice_ComboSelectionChanged);
            // 
            // toolBarEngineer
            // 
            this.toolBarEngineer.AutoSize = false;
            this.toolBarEngineer.BorderStyle = Crownwood.Magic.Common.BorderStyle.FixedSingle;
            this.toolBarEngineer.ImageList = null;
            this.toolBarEngineer.Location = new System.Drawing.Point(416, 0);
            this.toolBarEngineer.Name = "toolBarEngineer";
            this.toolBarEngineer.ShowToolTips = true;
            this.toolBarEngineer.Size = new System.Drawing.Size(320, 24);
            this.toolBarEngineer.TabIndex = 170;
            this.toolBarEngineer.Visible = false;
            this.toolBarEngineer.ButtonClick += new MyToolBar.MyToolBar.ClickEventHandler(this.toolBarEngineering_ButtonClick);
            this.toolBarEngineer.ComboSelectionChanged += new MyToolBar.MyToolBar.SelectionChangedEventHandler(this.toolBarReportSubEngineer_ComboSelectionChanged);
            // 
            // c1CommandHolder1
            // 
            this.c1CommandHolder1.Commands.AddRange(new C1.Win.C1Command.C1Command[] {
            this.C1CommandReady,
            this.C1CommandPrint});
            // 
            // C1CommandPrint
            // 
            this.C1CommandPrint.Name = "C1CommandPrint";
            this.C1CommandPrint.Text = "打印";
            this.C1CommandPrint.Click += new C1.Win.C1Command.ClickEventHandler(this.C1CommandPrint_Click);
            // 
            // toolBarTop
            // 
            this.toolBarTop.BorderStyle = Crownwood.Magic.Common.BorderStyle.FixedSingle;
            this.toolBarTop.ImageList = null;
            this.toolBarTop.Location = new System.Drawing.Point(0, 0);
            this.toolBarTop.Name = "toolBarTop";
            this.toolBarTop.ShowToolTips = true;
            this.toolBarTop.Size = new System.Drawing.Size(426, 48);
            this.toolBarTop.TabIndex = 134;
            this.toolBarTop.ButtonClick += new MyToolBar.MyToolBar.ClickEventHandler(this.toolBarTop_ButtonClick);
            this.toolBarTop.ComboSelectionChanged += new MyToolBar.MyToolBar.SelectionChangedEventHandler(this.toolBarTop_ComboSelectionChanged);
            // 
            // C1CommandReady
            // 
            this.C1CommandReady.Image = ((System.Drawing.Image)(resources.GetObject("C1CommandReady.Image")));
            this.C1CommandReady.Name = "C1CommandReady";
            this.C1CommandReady.Text = "预览";
            this.C1CommandReady.Click += new C1.Win.C1Command.ClickEventHandler(this.C1CommandReady_Click);
            // 
            // FormItemPageReport
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(6, 14);
            this.BackColor = System.Drawing.SystemColors.Control;
            this.ClientSize = new System.Drawing.Size(736, 373);
            this.Controls.Add(this.toolBarTop);
            this.Controls.Add(this.label17);
            this.Controls.Add(this.label16);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.toolBarEngineer);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.toolBarBasePrice);
            this.Controls.Add(this.gbx_Engineer);
            this.Controls.Add(this.gbx_Price);
            this.Controls.Add(this.gbx_BasePrice);
            this.Controls.Add(this.gbx_Move);
            this.Controls.Add(this.gbx_SubItem);
            this.Controls.Add(this.gbx_Fbgs);
            this.Name = "FormItemPageReport";
            this.Text = "FormItemPageReport";
            this.tabPage1.ResumeLayout(false);
            this.gbx_BasePrice.ResumeLayout(false);
            this.groupBox5.ResumeLayout(false);
            this.gbx_Price.ResumeLayout(false);
            this.gbx_Engineer.ResumeLayout(false);
            this.gbx_SubItem.ResumeLayout(false);
            this.gbx_Move.ResumeLayout(false);
            this.tabControlStyle.ResumeLayout(false);
            this.TableStyleLeft_none.ResumeLayout(false);
            this.TableStyleLeft_Page.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

	}
}

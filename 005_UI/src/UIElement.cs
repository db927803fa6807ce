/*
 * Builds one fixed set of C1 commands for a grid editor, a tree editor and a report view, and
 * wires them into toolbars. The constructor needs a command holder: it stores it, runs
 * InitializeUI and then attaches the grid, tree and report toolbars to the holder. InitializeUI
 * gives each command its text, image and sometimes a shortcut, and registers many of them in the
 * holder. It also builds the three toolbars, a merged grid-plus-tree toolbar and two lookup
 * tables. LinksTable maps text keys to command links, so CustmerToolBar can build toolbars from a
 * "key:text|key:text" string, and SetContextMenu can copy a toolbar into a right-click menu
 * attached through the holder.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using C1.Win.C1Command;
using VbLibrary;

namespace UI
{
	/// <summary>
	/// Each instance owns its own commands and toolbars. All of them are filled in while the
	/// constructor runs, so the tables and toolbars are complete once construction returns.
	/// </summary>
	public class UIElement
	{
		#region 菜单

		/// <summary>
		/// Commands are created empty with the field, and InitializeUI later gives them their text,
		/// image and holder registration.
		/// </summary>
		public readonly C1Command COMM_ADD = new C1Command();
		public readonly C1Command COMM_DELETE = new C1Command();
		public readonly C1Command COMM_COPY = new C1Command();
		public readonly C1Command COMM_CUT = new C1Command();
		public readonly C1Command COMM_PASTE = new C1Command();
		public readonly C1Command COMM_REPLACE = new C1Command();
		public readonly C1Command COMM_IMPORT = new C1Command();
		public readonly C1Command COMM_IMPORTOTHER = new C1Command();
		public readonly C1Command COMM_EXPORT = new C1Command();
		public readonly C1Command COMM_IMPORT_FROMBASERATION = new C1Command();
		public readonly C1Command COMM_TREE_INSERTBROTHER = new C1Command();
		public readonly C1Command COMM_TREE_INSERTSUBST = new C1Command();
		public readonly C1Command COMM_TREE_UPGRADE = new C1Command();
		public readonly C1Command COMM_TREE_DEGRADE = new C1Command();
		public readonly C1Command COMM_TREE_MOVEUP = new C1Command();
		public readonly C1Command COMM_TREE_MOVEDOWN = new C1Command();
		public readonly C1Command COMM_ANALYSE_PRICE = new C1Command();
		public readonly C1Command COMM_SUM = new C1Command();
		/// <summary>
		/// Unlike most of its neighbours, this field is a C1CommandMenu, so it can hold child
		/// links. It is exposed through CommandsTable under the key 运杂费.
		/// </summary>
		public readonly C1CommandMenu COMM_DRIVE_FEE = new C1CommandMenu();
		public readonly C1Command COMM_INSTFEE = new C1Command();
		public readonly C1Command COMM_IMPORT_MACHINE_NUM = new C1Command();
		public readonly C1Command COMM_REPORTREBUILD = new C1Command();
		public readonly C1Command COMM_REPORTSAVE = new C1Command();
		public readonly C1Command COMM_RPORTOUTPUT = new C1Command();
		public readonly C1Command COMM_REPORTSETPAGE = new C1Command();
		public readonly C1Command COMM_REPORTPREVIEW = new C1Command();
		public readonly C1Command COMM_REPORTSELECTION = new C1Command();
		public readonly C1Command COMM_REPORTMODULE = new C1Command();
		public readonly C1Command COMM_GOTODETAIL = new C1Command();   //查看引用

		public readonly C1Command COMM_UNSort = new C1Command();  //未分类
		public readonly C1Command COMM_Drag = new C1Command();  //拖动
		public readonly C1Command COMM_CancelSort = new C1Command();  //取消分类

		public readonly C1Command COMM_CopyToClipBoard = new C1Command();
		public readonly C1Command COMM_Excel_00 = new C1Command();
		public readonly C1Command COMM_Word_00 = new C1Command();
		public readonly C1Command COMM_help_00 = new C1Command();
		public readonly C1CommandMenu COMM_LEVEL = new C1CommandMenu();

		/// <summary>
		/// The nine commands become the entries of the COMM_LEVEL menu. The label loop in
		/// InitializeUI indexes this array by label position, so the array must have at least as
		/// many entries as there are labels.
		/// </summary>
		public C1Command[] cmds = { new C1Command(), new C1Command(), new C1Command(), new C1Command(), new C1Command(),
				 new C1Command(), new C1Command(), new C1Command(), new C1Command() };

		/// <summary>
		/// Maps Chinese keys to C1CommandLink objects. CustmerToolBar reads links from it. A key is
		/// usually the command's text, but not always: the machine-coefficient link is stored under
		/// 导入机械系数 while its text is 导入系数.
		/// </summary>
		public readonly Hashtable LinksTable = new Hashtable();
		/// <summary>
		/// Maps keys to commands, and only a subset of the commands is put here. A missing key
		/// yields null from the Hashtable indexer.
		/// </summary>
		public readonly Hashtable CommandsTable = new Hashtable();

		#endregion

		#region 工具栏

		public readonly C1ToolBar COMM_GRIDTOOLBAR = new C1ToolBar();
		public readonly C1ToolBar COMM_TREETOOLBAR = new C1ToolBar();
		/// <summary>
		/// Stays null until InitializeUI merges the grid and tree toolbars. It also stays null if
		/// that merge throws, because Connect2ToolBar returns null on an exception.
		/// </summary>
		public C1ToolBar COMM_GRIDTREETOOLBAR = null;
		public readonly C1ToolBar COMM_REPORTTOOLBAR = new C1ToolBar();
		#endregion

		public UIElement(C1CommandHolder holder)
		{
			string strUpdateTag = Resource.Items["WAR_NEED_UPDATE"];
			// The check runs before any field is assigned, so a null holder leaves no partly built
			// commands in any holder.
			if (holder == null) throw (new Exception(Resource.Items["UIENUM_NEEDHOLDER"]));
			// Must be assigned before InitializeUI, which calls m_Holder.Commands.Add for many
			// commands.
			m_Holder = holder;

			InitializeUI();
			// The toolbars get their holder only after InitializeUI has returned, so inside
			// InitializeUI their CommandHolder is still unset.
			COMM_GRIDTOOLBAR.CommandHolder = holder;
			COMM_GRIDTOOLBAR.Dock = DockStyle.Top;
			COMM_TREETOOLBAR.CommandHolder = holder;
			COMM_TREETOOLBAR.Dock = DockStyle.Top;
			COMM_REPORTTOOLBAR.CommandHolder = holder;
			COMM_REPORTTOOLBAR.Dock = DockStyle.Top;
		}


		/// <summary>
		/// Static, so every instance shares this field and each constructor call reassigns it from
		/// UIResource.ImageList.
		/// </summary>
		private static ImageList ImageList = null;

		/// <summary>
		/// Configures every command and link in a fixed order. The grid and tree toolbars must be
		/// filled before Connect2ToolBar copies them near the end.
		/// </summary>
		private void InitializeUI()
		{
			ImageList = UIResource.ImageList;

            COMM_ADD.Text = "添加";
            COMM_ADD.Name = "添加";

			// Images are picked by position in the shared image list, using the UIResourceIndex
			// values.
			COMM_ADD.Image = ImageList.Images[UIResourceIndex.Insert];
			m_Holder.Commands.Add(COMM_ADD);

            COMM_DELETE.Text = "删除";
            COMM_DELETE.Name = "删除";
			COMM_DELETE.Image = ImageList.Images[UIResourceIndex.Delete];
			m_Holder.Commands.Add(COMM_DELETE);

            COMM_COPY.Text = "复制";
            COMM_COPY.Name = "复制";
			COMM_COPY.Image = ImageList.Images[UIResourceIndex.Copy];
			m_Holder.Commands.Add(COMM_COPY);

            COMM_PASTE.Text = "粘贴";
            COMM_PASTE.Name = "粘贴";
			COMM_PASTE.Image = ImageList.Images[UIResourceIndex.Paste];
			// Paste starts disabled, so its grid toolbar button appears unavailable until
			// something sets Enabled to true.
			COMM_PASTE.Enabled = false;
			m_Holder.Commands.Add(COMM_PASTE);

            COMM_REPLACE.Text = "替换";
            COMM_REPLACE.Name = "替换";
			COMM_REPLACE.Image = ImageList.Images[UIResourceIndex.Replace];
			m_Holder.Commands.Add(COMM_REPLACE);

            COMM_IMPORT.Text = "从文件导入";
            COMM_IMPORT.Name = "从文件导入";
			COMM_IMPORT.Image = ImageList.Images[UIResourceIndex.ImportFromFile];
			m_Holder.Commands.Add(COMM_IMPORT);

            COMM_IMPORTOTHER.Text = "从其他项目导入";
            COMM_IMPORTOTHER.Name = "从其他项目导入";
			COMM_IMPORTOTHER.Image = ImageList.Images[UIResourceIndex.ImportFromOther];
			m_Holder.Commands.Add(COMM_IMPORTOTHER);

            COMM_EXPORT.Text = "导出";
            COMM_EXPORT.Name = "导出";
			COMM_EXPORT.Image = ImageList.Images[UIResourceIndex.ExportToFile];
			m_Holder.Commands.Add(COMM_EXPORT);

			#region 初始化 工具条

			// One variable is reused for every link. Each new link is stored in a toolbar, a menu
			// or LinksTable before the variable is overwritten.
			C1CommandLink ctlLink = null;

			ctlLink = new C1CommandLink(COMM_ADD);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_GRIDTOOLBAR.CommandLinks.Add(ctlLink);
			LinksTable["添加"] = ctlLink;

			ctlLink = new C1CommandLink(COMM_DELETE);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_GRIDTOOLBAR.CommandLinks.Add(ctlLink);
			LinksTable["删除"] = ctlLink;

			ctlLink = new C1CommandLink(COMM_COPY);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_GRIDTOOLBAR.CommandLinks.Add(ctlLink);
			LinksTable["复制"] = ctlLink;

			ctlLink = new C1CommandLink(COMM_PASTE);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_GRIDTOOLBAR.CommandLinks.Add(ctlLink);
			LinksTable["粘贴"] = ctlLink;

			// This link goes only into LinksTable and not onto any toolbar, so Replace appears
			// only on toolbars built by CustmerToolBar.
			ctlLink = new C1CommandLink(COMM_REPLACE);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			LinksTable["替换"] = ctlLink;

			// A local drop-down groups file import and import from another project. It is
			// registered in the holder, and the grid toolbar shows it as a single 导入 button.
			C1CommandMenu COMM_IMPORT_OTHER = new C1CommandMenu();
			COMM_IMPORT_OTHER.Text = "导入";
			COMM_IMPORT_OTHER.Image = ImageList.Images[UIResourceIndex.ImportFromFile];

			ctlLink = new C1CommandLink(COMM_IMPORT);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_IMPORT_OTHER.CommandLinks.Add(ctlLink);
			LinksTable["从文件导入"] = ctlLink;

			ctlLink = new C1CommandLink(COMM_IMPORTOTHER);
			COMM_IMPORT_OTHER.CommandLinks.Add(ctlLink);
			m_Holder.Commands.Add(COMM_IMPORT_OTHER);
			LinksTable["从其他项目导入"] = ctlLink;

			ctlLink = new C1CommandLink(COMM_IMPORT_OTHER);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			// Delimiter draws a separator before this link, which sets the drop-down apart from
			// the edit buttons.
			ctlLink.Delimiter = true;
			COMM_GRIDTOOLBAR.CommandLinks.Add(ctlLink);
			LinksTable["导入"] = ctlLink;

			ctlLink = new C1CommandLink(COMM_EXPORT);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_GRIDTOOLBAR.CommandLinks.Add(ctlLink);
			LinksTable["导出"] = ctlLink;

			#endregion

			#region 目录树工具栏
			COMM_TREE_INSERTBROTHER.Text = "同级插入";
            COMM_TREE_INSERTBROTHER.Name = "同级插入";

			COMM_TREE_INSERTBROTHER.Image = ImageList.Images[UIResourceIndex.InsertSlib];
			COMM_TREE_INSERTBROTHER.Shortcut = System.Windows.Forms.Shortcut.CtrlB;

			m_Holder.Commands.Add(COMM_TREE_INSERTBROTHER);

			COMM_TREE_INSERTSUBST.Text = "下级插入";
            COMM_TREE_INSERTSUBST.Name = "下级插入";

			COMM_TREE_INSERTSUBST.Image = ImageList.Images[UIResourceIndex.InsertSub];
			COMM_TREE_INSERTSUBST.Shortcut = System.Windows.Forms.Shortcut.CtrlA;

			m_Holder.Commands.Add(COMM_TREE_INSERTSUBST);

			COMM_TREE_UPGRADE.Text = "升级";
            COMM_TREE_UPGRADE.Name = "升级";

			COMM_TREE_UPGRADE.Shortcut = System.Windows.Forms.Shortcut.CtrlL;
			COMM_TREE_UPGRADE.Image = ImageList.Images[UIResourceIndex.MoveLeft];
			m_Holder.Commands.Add(COMM_TREE_UPGRADE);

			COMM_TREE_DEGRADE.Text = "降级";
            COMM_TREE_DEGRADE.Name = "降级";

			COMM_TREE_DEGRADE.Image = ImageList.Images[UIResourceIndex.MoveRight];
			COMM_TREE_DEGRADE.Shortcut = System.Windows.Forms.Shortcut.CtrlR;
			m_Holder.Commands.Add(COMM_TREE_DEGRADE);

			COMM_TREE_MOVEUP.Text = "上移";
            COMM_TREE_MOVEUP.Name = "上移";

			COMM_TREE_MOVEUP.Shortcut = System.Windows.Forms.Shortcut.CtrlU;
			COMM_TREE_MOVEUP.Image = ImageList.Images[UIResourceIndex.MoveUp];
			m_Holder.Commands.Add(COMM_TREE_MOVEUP);

			COMM_TREE_MOVEDOWN.Text = "下移";
            COMM_TREE_MOVEDOWN.Name = "下移";

			COMM_TREE_MOVEDOWN.Shortcut = System.Windows.Forms.Shortcut.CtrlD;
			COMM_TREE_MOVEDOWN.Image = ImageList.Images[UIResourceIndex.MoveDown];
			m_Holder.Commands.Add(COMM_TREE_MOVEDOWN);

			// The tree toolbar gets new links to the same add and delete commands. These links are
			// not stored in LinksTable, so the keys 添加 and 删除 keep pointing at the grid toolbar's
			// links.
			ctlLink = new C1CommandLink(COMM_ADD);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_TREETOOLBAR.CommandLinks.Add(ctlLink);

			ctlLink = new C1CommandLink(COMM_DELETE);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_TREETOOLBAR.CommandLinks.Add(ctlLink);

			ctlLink = new C1CommandLink(COMM_TREE_INSERTBROTHER);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			ctlLink.Delimiter = true;
			COMM_TREETOOLBAR.CommandLinks.Add(ctlLink);
			LinksTable["同级插入"] = ctlLink;

			ctlLink = new C1CommandLink(COMM_TREE_INSERTSUBST);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_TREETOOLBAR.CommandLinks.Add(ctlLink);
			LinksTable["下级插入"] = ctlLink;

			ctlLink = new C1CommandLink(COMM_TREE_UPGRADE);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_TREETOOLBAR.CommandLinks.Add(ctlLink);
			LinksTable["升级"] = ctlLink;

			ctlLink = new C1CommandLink(COMM_TREE_DEGRADE);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_TREETOOLBAR.CommandLinks.Add(ctlLink);
			LinksTable["降级"] = ctlLink;

			ctlLink = new C1CommandLink(COMM_TREE_MOVEUP);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_TREETOOLBAR.CommandLinks.Add(ctlLink);
			LinksTable["上移"] = ctlLink;
			// Setting Delimiter after Add still affects the link, because the toolbar holds the
			// same link object.
			ctlLink.Delimiter = true;

			ctlLink = new C1CommandLink(COMM_TREE_MOVEDOWN);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_TREETOOLBAR.CommandLinks.Add(ctlLink);
			LinksTable["下移"] = ctlLink;

			#endregion

			#region 初始化报表工具栏

			COMM_REPORTMODULE.Text = "模板管理";
            COMM_REPORTMODULE.Name = "模板管理";

			COMM_REPORTMODULE.Image = ImageList.Images[UIResourceIndex.EditCell];
			COMM_REPORTMODULE.ToolTipText = "修改报表模板";
			m_Holder.Commands.Add(COMM_REPORTMODULE);

			COMM_REPORTPREVIEW.Text = "预览并打印";
            // Name and Text differ here (预览 and 预览并打印). Lookups by Name must use the shorter
            // string.
            COMM_REPORTPREVIEW.Name = "预览";
			COMM_REPORTPREVIEW.ToolTipText = "预览并打印";

			COMM_REPORTPREVIEW.Image = ImageList.Images[UIResourceIndex.Preview];
			m_Holder.Commands.Add(COMM_REPORTPREVIEW);

			COMM_REPORTREBUILD.Text = "重新生成";
            COMM_REPORTREBUILD.Name = "重新生成";

			COMM_REPORTREBUILD.Image = ImageList.Images[UIResourceIndex.Refresh];
			m_Holder.Commands.Add(COMM_REPORTREBUILD);

			COMM_REPORTSAVE.Text = "保存";
            // The Name 报表保存 keeps this command apart from other commands whose Text is 保存.
            COMM_REPORTSAVE.Name = "报表保存";

			COMM_REPORTSAVE.Image = ImageList.Images[UIResourceIndex.Save];
			m_Holder.Commands.Add(COMM_REPORTSAVE);

			COMM_REPORTSELECTION.Text = "报表选项";
            COMM_REPORTSELECTION.Name = "报表选项";

			COMM_REPORTSELECTION.Image = ImageList.Images[UIResourceIndex.ReportOption];
			m_Holder.Commands.Add(COMM_REPORTSELECTION);

            COMM_REPORTSETPAGE.Text = "页面设置";
            COMM_REPORTSETPAGE.Name = "页面设置";

            COMM_REPORTSETPAGE.ToolTipText = "设置当前报表的选项";
            
			COMM_REPORTSETPAGE.Image = ImageList.Images[UIResourceIndex.PageSetup];
			m_Holder.Commands.Add(COMM_REPORTSETPAGE);

			COMM_RPORTOUTPUT.Text = "导出";
            COMM_RPORTOUTPUT.Name = "报表导出";
			COMM_RPORTOUTPUT.ToolTipText = "导出为Excel文件";

			COMM_RPORTOUTPUT.Image = ImageList.Images[UIResourceIndex.ExportToFile];
			m_Holder.Commands.Add(COMM_RPORTOUTPUT);

			// The report toolbar ends up as 重新生成, 保存, 导出, then a separator before 页面设置 and 预览并打印,
			// then another separator before 报表选项 and 模板管理.
			ctlLink = new C1CommandLink(COMM_REPORTREBUILD);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_REPORTTOOLBAR.CommandLinks.Add(ctlLink);

			ctlLink = new C1CommandLink(COMM_REPORTSAVE);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_REPORTTOOLBAR.CommandLinks.Add(ctlLink);

			ctlLink = new C1CommandLink(COMM_RPORTOUTPUT);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_REPORTTOOLBAR.CommandLinks.Add(ctlLink);

			ctlLink = new C1CommandLink(COMM_REPORTSETPAGE);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_REPORTTOOLBAR.CommandLinks.Add(ctlLink);
			ctlLink.Delimiter = true;

			ctlLink = new C1CommandLink(COMM_REPORTPREVIEW);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_REPORTTOOLBAR.CommandLinks.Add(ctlLink);

			ctlLink = new C1CommandLink(COMM_REPORTSELECTION);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_REPORTTOOLBAR.CommandLinks.Add(ctlLink);
			LinksTable["报表选项"] = ctlLink;
			ctlLink.Delimiter = true;

			ctlLink = new C1CommandLink(COMM_REPORTMODULE);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			COMM_REPORTTOOLBAR.CommandLinks.Add(ctlLink);

			#endregion

			// From here on, most commands are not placed on any built-in toolbar and are reachable
			// only through LinksTable or CommandsTable. The Name 计算器 has a trailing space, but the
			// table keys do not.
			COMM_CopyToClipBoard.Text = "计算器";
            COMM_CopyToClipBoard.Name = "计算器 ";
			COMM_CopyToClipBoard.Image = ImageList.Images[UIResourceIndex._Cal];
			m_Holder.Commands.Add(COMM_CopyToClipBoard);
			CommandsTable["计算器"] = COMM_CopyToClipBoard;
			ctlLink = new C1CommandLink(COMM_CopyToClipBoard);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			ctlLink.Delimiter = true;
			LinksTable["计算器"] = ctlLink;

			COMM_Excel_00.Text = "Excel";
            COMM_Excel_00.Name = "Excel ";
			COMM_Excel_00.Image = ImageList.Images[UIResourceIndex._Excel];
			m_Holder.Commands.Add(COMM_Excel_00);
			CommandsTable["Excel"] = COMM_Excel_00;
			ctlLink = new C1CommandLink(COMM_Excel_00);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			LinksTable["Excel"] = ctlLink;

			COMM_Word_00.Text = "Word";
            COMM_Word_00.Name = "Word ";
			COMM_Word_00.Image = ImageList.Images[UIResourceIndex._Word];
			m_Holder.Commands.Add(COMM_Word_00);
			CommandsTable["Word"] = COMM_Word_00;
			ctlLink = new C1CommandLink(COMM_Word_00);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			LinksTable["Word"] = ctlLink;

			COMM_help_00.Text = "说明文档";
            COMM_help_00.Name = "help";
			COMM_help_00.Image = ImageList.Images[UIResourceIndex.help00];
			m_Holder.Commands.Add(COMM_help_00);
			// The key help00 differs from both the Text 说明文档 and the Name help, so callers must
			// use help00.
			CommandsTable["help00"] = COMM_help_00;
			ctlLink = new C1CommandLink(COMM_help_00);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			LinksTable["help00"] = ctlLink;


			COMM_ANALYSE_PRICE.Text = "单价分析";
            COMM_ANALYSE_PRICE.Name = "单价分析";
			COMM_ANALYSE_PRICE.Image = ImageList.Images[UIResourceIndex.ComputeOne];
			m_Holder.Commands.Add(COMM_ANALYSE_PRICE);
			CommandsTable["单价分析"] = COMM_ANALYSE_PRICE;
			ctlLink = new C1CommandLink(COMM_ANALYSE_PRICE);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			LinksTable["单价分析"] = ctlLink;

			COMM_SUM.Text = "汇总";
            COMM_SUM.Name = "汇总";
			COMM_SUM.Image = ImageList.Images[UIResourceIndex.zz_icon7];
			m_Holder.Commands.Add(COMM_SUM);

			ctlLink = new C1CommandLink(COMM_SUM);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			LinksTable["汇总"] = ctlLink;
			ctlLink.Delimiter = true;


			// The two fee commands are not added to the holder's command collection here, unlike
			// most commands above. They are reached only through the two tables.
			COMM_DRIVE_FEE.Text = "运杂费";
            
			COMM_INSTFEE.Text = "安装费";

			COMM_DRIVE_FEE.Image = ImageList.Images[UIResourceIndex.Drive];

			COMM_INSTFEE.Image = ImageList.Images[UIResourceIndex.Install];

			CommandsTable["运杂费"] = COMM_DRIVE_FEE;
			CommandsTable["安装费"] = COMM_INSTFEE;

			ctlLink = new C1CommandLink(COMM_DRIVE_FEE);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			LinksTable["运杂费"] = ctlLink;

			ctlLink = new C1CommandLink(COMM_INSTFEE);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			LinksTable["安装费"] = ctlLink;

			COMM_IMPORT_FROMBASERATION.Text = "从定额导入";

			COMM_IMPORT_FROMBASERATION.Image = ImageList.Images[UIResourceIndex.ImportRation];
			m_Holder.Commands.Add(COMM_IMPORT_FROMBASERATION);

			CommandsTable["从定额导入"] = COMM_IMPORT_FROMBASERATION;
			ctlLink = new C1CommandLink(COMM_IMPORT_FROMBASERATION);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			LinksTable["从定额导入"] = ctlLink;

			COMM_IMPORT_MACHINE_NUM.Text = "导入系数";
			COMM_IMPORT_MACHINE_NUM.Image = ImageList.Images[UIResourceIndex.ImportFromOther];
			ctlLink = new C1CommandLink(COMM_IMPORT_MACHINE_NUM);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			// Callers must ask for 导入机械系数, because the key does not match the text 导入系数.
			LinksTable["导入机械系数"] = ctlLink;

			COMM_GOTODETAIL.Text = "查看";
            COMM_GOTODETAIL.Name = "查看引用";
			COMM_GOTODETAIL.ToolTipText = "查看明细";
			COMM_GOTODETAIL.Image = ImageList.Images[UIResourceIndex.Hand];
			ctlLink = new C1CommandLink(COMM_GOTODETAIL);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			ctlLink.Delimiter = true;
			LinksTable["查看"] = ctlLink;

			COMM_UNSort.Text = "未分类";
			COMM_UNSort.ToolTipText = "查看未分类数据";
			COMM_UNSort.Image = ImageList.Images[UIResourceIndex.Filter];
			ctlLink = new C1CommandLink(COMM_UNSort);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			ctlLink.Delimiter = true;
			LinksTable["未分类"] = ctlLink;

			COMM_Drag.Text = "拖动";
			COMM_Drag.ToolTipText = "拖动数据行";
			COMM_Drag.Image = ImageList.Images[UIResourceIndex.DragLock];
			ctlLink = new C1CommandLink(COMM_Drag);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			ctlLink.Delimiter = true;
			LinksTable["拖动"] = ctlLink;

			COMM_CancelSort.Text = "取消分类";
			COMM_CancelSort.ToolTipText = "取消数据的分类";
			COMM_CancelSort.Image = ImageList.Images[UIResourceIndex.UnSort];
			ctlLink = new C1CommandLink(COMM_CancelSort);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			LinksTable["取消分类"] = ctlLink;

			// COMM_LEVEL is a menu whose child links are the nine cmds entries filled in below.
			COMM_LEVEL.Text = "级别";
			COMM_LEVEL.Image = ImageList.Images[UIResourceIndex.Tree];
			CommandsTable["级别"] = COMM_LEVEL;
			ctlLink = new C1CommandLink(COMM_LEVEL);
			ctlLink.ButtonLook = ButtonLookFlags.TextAndImage;
			LinksTable["级别"] = ctlLink;

			// Splitting on '|' gives nine labels. The loop writes label i into cmds[i] and adds a
			// link for it to COMM_LEVEL, so the menu shows 一级 through 九级 in order.
			string str = "一级|二级|三级|四级|五级|六级|七级|八级|九级";
			string[] tmpStr = str.Split('|');
			for (int i = 0; i < tmpStr.Length; i++)
			{
				cmds[i].Text = tmpStr[i];
				ctlLink = new C1CommandLink(cmds[i]);
				COMM_LEVEL.CommandLinks.Add(ctlLink);
			}

			// The merged bar gets the grid's six links (添加, 删除, 复制, 粘贴, 导入, 导出) followed by the
			// tree's eight, 14 in all, so add and delete appear twice. The only separator is the
			// one Connect2ToolBar puts before the first tree link.
			COMM_GRIDTREETOOLBAR = Connect2ToolBar(COMM_GRIDTOOLBAR, COMM_TREETOOLBAR);

			COMM_GRIDTOOLBAR.Size = new System.Drawing.Size(200, 24);
			COMM_TREETOOLBAR.Size = new System.Drawing.Size(200, 24);
			COMM_REPORTTOOLBAR.Size = new System.Drawing.Size(200, 24);

			// 初始化工具条的显示方式 为可移动
			COMM_GRIDTOOLBAR.Movable = true;
			COMM_TREETOOLBAR.Movable = true;
			COMM_REPORTTOOLBAR.Movable = true;
			// The null check covers a failed merge. The holder is set here because the merged bar
			// copied the grid toolbar's CommandHolder before the constructor assigned it.
			if (COMM_GRIDTREETOOLBAR != null)
			{
				COMM_GRIDTREETOOLBAR.CommandHolder = m_Holder;
				COMM_GRIDTREETOOLBAR.Size = new System.Drawing.Size(400, 24);
				COMM_GRIDTREETOOLBAR.Dock = DockStyle.Top;
			}

		}

		/// <summary>
		/// 连接两个工具条
		/// </summary>
		/// <param name="bar1">工具条1</param>
		/// <param name="bar2">工具条2</param>
		public C1ToolBar Connect2ToolBar(C1ToolBar bar1, C1ToolBar bar2)
		{
			try
			{
				if (bar1 == null) return bar2;
				if (bar2 == null) return bar1;
				C1ToolBar bar3 = new C1ToolBar();
				// This copies bar1's holder as it is at call time. From InitializeUI that holder
				// is still unset.
				bar3.CommandHolder = bar1.CommandHolder;
				C1CommandLink cmdNew;
				bool bFirst = true;
				foreach (C1CommandLink cmdLink in bar1.CommandLinks)
				{
					cmdNew = new C1CommandLink(cmdLink.Command);
					cmdNew.ButtonLook = ButtonLookFlags.TextAndImage;
					bar3.CommandLinks.Add(cmdNew);
				}
				bFirst = true;
				foreach (C1CommandLink cmdLink in bar2.CommandLinks)
				{
					cmdNew = new C1CommandLink(cmdLink.Command);
					// A separator goes only on the first copied link of bar2, which marks where
					// the second bar's commands begin.
					if (bFirst) cmdNew.Delimiter = true;
					cmdNew.ButtonLook = ButtonLookFlags.TextAndImage;
					bar3.CommandLinks.Add(cmdNew);
					bFirst = false;
				}
				return bar3;

			}
			catch (Exception e)
			{
				e.ToString();
				return null;
			}
			finally
			{
			}
		}

		/// <summary>
		/// 按照 名称:文字|名称:文字|名称:文字
		///　定制工具条
		/// </summary>
		public C1ToolBar CustmerToolBar(string links)
		{
			if (links == null) return null;
			C1ToolBar bar = new C1ToolBar();
			System.Drawing.Size sz = new System.Drawing.Size(200, 24);
			bar.Dock = DockStyle.Top;
			bar.Size = sz;

			foreach (string one in links.Split('|'))
			{
				string[] item = one.Split(':');
				// A key absent from LinksTable yields null, so reading Command throws a
				// NullReferenceException, and nothing here catches it.
				C1CommandLink link = new C1CommandLink(((C1CommandLink)LinksTable[item[0]]).Command);
				// Delimiter is not copied, so toolbars built this way have no separators.
				link.ButtonLook = ButtonLookFlags.TextAndImage;
				if (item.Length > 1) link.Text = item[1];
				if (link != null) bar.CommandLinks.Add(link);
			}
			return bar;
		}

		/// <summary>
		/// Builds the same toolbar from the same string format as the overload above, but uses the
		/// caller's ButtonLookFlags for every button instead of TextAndImage.
		/// </summary>
		public C1ToolBar CustmerToolBar(string links, ButtonLookFlags b)
		{
			if (links == null) return null;
			C1ToolBar bar = new C1ToolBar();
			System.Drawing.Size sz = new System.Drawing.Size(200, 24);
			bar.Dock = DockStyle.Top;
			bar.Size = sz;

			foreach (string one in links.Split('|'))
			{
				string[] item = one.Split(':');
				C1CommandLink link = new C1CommandLink(((C1CommandLink)LinksTable[item[0]]).Command);
				link.ButtonLook = b;
				if (item.Length > 1) link.Text = item[1];
				if (link != null) bar.CommandLinks.Add(link);
			}
			return bar;
		}


		/// <summary>
		/// Set once by the constructor. InitializeUI registers commands in it and SetContextMenu
		/// attaches menus through it.
		/// </summary>
		private C1CommandHolder m_Holder = null;


		#region 右键菜单

		/// <summary>
		/// A null control or menu returns without doing anything. Exceptions from the holder are
		/// discarded, so a failed attach is silent.
		/// </summary>
		public virtual void SetContextMenu(Control ctrl, C1ContextMenu menu)
		{
			try
			{
				if (ctrl == null) return;
				if (menu == null) return;
				m_Holder.SetC1ContextMenu(ctrl, menu);
			}
			catch (Exception e)
			{
				e.ToString();
			}
			finally
			{
			}

		}

		/// <summary>
		/// Each call builds a new context menu with fresh links to the toolbar's commands, keeping
		/// each link's Delimiter so the menu separators match the toolbar. A null toolBar throws
		/// when its CommandLinks are read, and the catch block swallows it, so no menu is attached.
		/// </summary>
		public virtual void SetContextMenu(Control ctrl, C1ToolBar toolBar)
		{
			try
			{
				C1ContextMenu menu = new C1ContextMenu();
				foreach (C1CommandLink link in toolBar.CommandLinks)
				{
					C1CommandLink link2 = new C1CommandLink(link.Command);
					link2.ButtonLook = ButtonLookFlags.TextAndImage;
					link2.Delimiter = link.Delimiter;
					menu.CommandLinks.Add(link2);
				}
				SetContextMenu(ctrl, menu);
			}
			catch (Exception e)
			{
				e.ToString();
			}
			finally
			{
			}
		}

		#endregion

	}
}

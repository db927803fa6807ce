/*
 * Base user control for task pages: it hooks a page into its item form's tabs, runs a load
 * sequence and applies edit rights from the module's permission mask. Subclasses override the
 * empty virtual hooks, and the base decides when each one runs. Setting ItemForm or
 * ItemFormFoundation subscribes Load once. On Load the page initializes, reads its data while
 * keeping grid rows, activates the selected tab's page and restores the panel bounds that Dispose
 * saved under m_PageName. PurviewAuthentication then sets CanDo and, through AllowEdit, enables or
 * disables nested grids and toolbar commands.
 */
using System;

using System.Drawing;
using System.Windows.Forms;
using System.Collections;
using VbLibrary;
using UI.Setting;

namespace ZalbeRex.PageControls
{
	/// <summary>
	/// PageControlBase 的摘要说明。
	/// </summary>
	public class PageControlBase : UserControl,IPageControl
	{
        
		# region # 构造析构
		public PageControlBase()
		{
		}

		/// <summary> 
		/// 清理所有正在使用的资源。
		/// </summary>
        protected override void Dispose(bool disposing)
        {
            // The closing hook runs first. Panel bounds are saved only when m_PageName is
            // non-empty, under the same key that setControlsInfo reads.
            DoSomeWhenClosing();
            if( ""!=m_PageName) ConfigManager.Write(m_PageName + "_ControlInfo", getControlsInfo());
            base.Dispose(disposing);
        }
        protected virtual void DoSomeWhenClosing()
        {		
		}
        # endregion 构造析构

        # region # 窗口管理控制

        protected FormItem m_ItemForm = null;
        protected ZalbeRex.Foundation.FormItemFoundation m_ItemFormFoundation = null;
        private int[] ArrRow;
        public string m_PageName = "";

        private CanDoEnum _CandoFlag = CanDoEnum.CanDoNon;
        //2007.06.07 添加，各任务共用的数据，一个任务设定其他任务可以使用
        public object UserData = null;

        /// <summary>
        /// 当前任务是否允许多用户登陆
        /// </summary>
        public bool MultiUser = false;
        /// <summary>
        /// 所在任务的单项工程
        /// </summary>
        public UI.UIElement m_PrjUIElement = null;

        /// <summary>
        /// Write-only. The control walk runs before the subclass hook, so EnableAllowEdit or
        /// DisableAllowEdit can adjust single controls afterwards.
        /// </summary>
        public bool AllowEdit
        {
            set
            {                
                //当前任务在单项工程中的权限为非编辑任务,则使整个任务不可操作
                enableAll(this, value);

                if (value) EnableAllowEdit();
                else DisableAllowEdit();
            }
        }
        /// <summary>
        /// Recurses through child controls. Grids and trees get the flag directly and are not
        /// searched further. A toolbar itself stays enabled while its commands follow the flag. Any
        /// other control is searched for nested ones.
        /// </summary>
        private void enableAll(Control ctrl, bool enable)
        {
            foreach (Control ctl in ctrl.Controls)
                if (ctl is BaseGrid || ctl is BaseTree)
                {
                    BaseGrid gd = (BaseGrid)ctl;

                    gd.Enabled = enable;
                }
                else if (ctl is C1.Win.C1Command.C1ToolBar)//工具栏不可用的话则工具栏中的图标菜单也不可以用
                {
                    //toolbar本身可以用但toolbar上的可点击图表将根据TOOLbar是否可用来判断
                    //在项目属性中权限不可编辑时，对应工具栏上的菜单项（单价分析、查看引用）按钮可以使用。
                    ctl.Enabled = true;
                    C1.Win.C1Command.C1ToolBar tb = (C1.Win.C1Command.C1ToolBar)ctl;
					// Every command except the two named ones takes the flag; those two keep
					// whatever state they already have.
					for (int i = 0; i < tb.CommandLinks.Count; i++)
						if (((!tb.CommandLinks[i].Command.Name.Equals("单价分析"))
							&& (!tb.CommandLinks[i].Command.Name.Equals("查看引用"))))
							tb.CommandLinks[i].Command.Enabled = enable;
                }
                else
                {
                    enableAll(ctl, enable);
                }
        }
        protected virtual void EnableAllowEdit()
        {
        }

        protected virtual void DisableAllowEdit()
        {
        }
        private void InitializeComponent()
        {
            // 
            // PageControlBase
            // 
            this.Name = "PageControlBase";
            this.Size = new System.Drawing.Size(368, 176);
        }

        /// <summary>
        /// 本页的权限标志
        /// </summary>
        public virtual CanDoEnum CandoFlag
        {
            get
            {
                return _CandoFlag;
            }
            set
            {
                _CandoFlag = value;
            }
        }

        public FormItem ItemForm
        {
            get { return m_ItemForm; }
            set
            {
                m_ItemForm = value;
                // haveAdvised is shared with the ItemFormFoundation setter, so whichever setter
                // runs first subscribes Load. Only this path also subscribes the tab events.
                // Setting the property again, even to another form, adds no handlers.
                if( !haveAdvised)
                {
                    //监视工程项目窗口的切换消息，充分用TabControl

                    m_ItemForm.tabControl.SelectionChanging +=
                        new EventHandler(tabControl_SelectionChanging);
                    m_ItemForm.tabControl.SelectionChanged += 
                        new EventHandler(tabControl_SelectionChanged);
                    //监视本用户控件的Load消息，给TAB分配加载内容的机会
                    haveAdvised = true;
                    this.Load += new EventHandler(PageControlBase_Load);
                }
            }
        }

        public ZalbeRex.Foundation.FormItemFoundation ItemFormFoundation
        {
            get { return m_ItemFormFoundation; }
            set
            {
                m_ItemFormFoundation = value;
                if (!haveAdvised)
                {
                    //监视本用户控件的Load消息，给TAB分配加载内容的机会
                    this.Load += new EventHandler(PageControlBase_Load);
                    haveAdvised = true;
                }
            }
        }
        /// <summary>
        /// Reads the selected tab from ItemForm when it is set, otherwise from ItemFormFoundation.
        /// Returns the first PageControlBase placed directly on that tab. Any exception, such as
        /// neither form being set, gives null.
        /// </summary>
        private PageControlBase getActiveControl()
        {
            try
            {
                Crownwood.Magic.Controls.TabPage tmpPage = null;

                if (m_ItemForm == null) tmpPage = ItemFormFoundation.tabControlFoundation.SelectedTab;
                else tmpPage = ItemForm.tabControl.SelectedTab;

                foreach (Control c in tmpPage.Controls)
                {
                    if (c is PageControlBase)
                    {
                        PageControlBase ActiveControl = (PageControlBase)c;
                        return ActiveControl;
                    }
                }
                return null;
            }
            catch (System.Exception)
            {
                return null;
            }
        }
        private bool haveAdvised = false;
        /// <summary>
        /// Before the switch, the page still selected is deactivated. After the switch,
        /// SelectionChanged activates the newly selected page, so pages get DeActiveUI and then
        /// ActiveUI.
        /// </summary>
        private void tabControl_SelectionChanging(object sender,System.EventArgs e)
        {
            PageControlBase ActiveControl = getActiveControl();
            if (null == ActiveControl)
                return;
            ActiveControl.DeActiveUI();
        }
        private void tabControl_SelectionChanged(object sender,System.EventArgs e)
        {
            PageControlBase ActiveControl = getActiveControl();
            if (null == ActiveControl)
                return;
            ActiveControl.ActiveUI();
        }

        protected virtual bool ActiveUI()
        {
            return true;
        }
        protected virtual bool DeActiveUI()
        {
            return true;
        }
        #endregion
        //页面已被首次加载
        public bool TheFirstLoad = true;
        protected virtual void ConstructionInitial()
        {

        }
        protected virtual void LoadInitial()
        {

        }

        /// <summary>
        /// With read=true, each sorted grid's current row is saved before the UI is reloaded from
        /// the source and restored afterwards. With read=false, UI edits are only written back.
        /// </summary>
        public void UpdateData(bool read)
        {
            if (read)
            {	// 读数据
                SaveGridInfo();
                DataFromSource2UI();
                RestoreGridInfo();
            }
            else
            {	// 写数据
                DataFromUI2Source();
            }
        }
        protected virtual void DataFromSource2UI()
        {
        }

        protected virtual void DataFromUI2Source()
        {
        }

        #region Resize and locate control
        /// <summary>
        /// Records bounds only for named Panel controls that sit directly on this control; nested
        /// panels are skipped. Right and Bottom are stored so that width and height can be worked
        /// out when the bounds are restored.
        /// </summary>
        private ControlInfo[] getControlsInfo()
        {
            int i = this.Controls.Count;

            System.Collections.IList arrInfo = new ArrayList();
            ControlInfo info;
            foreach (Control ctrl in this.Controls)
            {
                if (ctrl.Name.Equals("")) continue;
                if (!(ctrl is System.Windows.Forms.Panel))
                {
                    continue;
                }
                info = new ControlInfo();
                info.ControlName = ctrl.Name;
                info.left = ctrl.Left;
                info.right = ctrl.Right;
                info.top = ctrl.Top;
                info.bottom = ctrl.Bottom;
                arrInfo.Add(info);
            }
            ControlInfo[] arrReturn = new ControlInfo[arrInfo.Count];
            arrInfo.CopyTo(arrReturn, 0);
            return arrReturn;
        }

        private void setControlsInfo()
        {
            // Returns unchanged when nothing is stored. A stored entry whose name matches no
            // current panel is ignored.
            ControlInfo[] arrInfo = (ControlInfo[])ConfigManager.Read(m_PageName + "_ControlInfo");
            if (arrInfo == null) return;

            int i = arrInfo.Length;
            int j;
            ControlInfo info;
            foreach (Control ctrl in this.Controls)
            {
                if (ctrl.Name.Equals("")) continue;
                if (!(ctrl is System.Windows.Forms.Panel))
                {
                    continue;
                }
                for (j = 0; j < i; j++)
                {
                    info = (ControlInfo)arrInfo[j];
                    if (ctrl.Name.Equals(info.ControlName))
                    {
                        ctrl.Left = info.left;
                        // Example: left 10 and right 210 restore Width 200.
                        ctrl.Width = info.right - info.left;
                        ctrl.Top = info.top;
                        ctrl.Height = info.bottom - info.top;
                    }
                }
            }
        }
        #endregion

        #region Authentication
        private bool cando = false;
        public bool CanDo
        {
            get { return cando; }
        }
        /// <summary>
        /// 本页的权限验证
        /// </summary>
        public virtual void PurviewAuthentication()
        {
            try
            {
                // BugID:1011 验证完前一个再执行后一个页面的权限验证
                if (ItemForm.ActivePage != null)
                {
                    if (ItemForm.ActivePage.CanDo)
                    {
                        // If the previously active page could edit, its flag and MultiUser value
                        // are passed to the module's DisableCanDo before this page is checked.
                        ItemForm.m_PrjModule.DisableCanDo(ItemForm.ActivePage.CandoFlag, ItemForm.ActivePage.MultiUser);
                    }
                }

                RefreshDataForSelected();
                // Any bit shared by the module's UserCanDo mask and this page's CandoFlag grants
                // editing. Mask 6 with flag 4 gives 4, so true; flag 1 gives 0, so false.
                cando = (ItemForm.m_PrjModule.UserCanDo & (int)this.CandoFlag) == 0 ? false : true;
                if (cando)	// 是本人锁定的模块
                {
                }
                else		// 不是本人锁定的模块
                {
                    ItemForm.labelReadOnly.Text = Resource.Items["READONLY_CANNTDO"];
                }
                // 将该TabPage重新加入
                if (cando)
                    ItemForm.labelReadOnly.Visible = false;
                else
                {	// Add the static text "label readonly" into the page
                    ItemForm.labelReadOnly.Visible = true;
                    // The form has one shared label, and adding it here makes it a child of this
                    // page. It therefore ends up on the last page that failed the check.
                    this.Controls.Add(ItemForm.labelReadOnly);
                }
                //允许区域内的任何控件对其进行操作
                this.AllowEdit = cando;
                TheFirstLoad = false;
            }
            finally
            {
                // BugID:1015 记录当前激活的页，记录是从该页进入任务的
                ItemForm.ActivePage = this;
                // Runs in finally together with the ActivePage assignment, so both happen even if
                // a step above throws. The next page checked then sees this page as the one to
                // pass to DisableCanDo.
                SaveCurrentPageName2XML(this.CandoFlag);

            }
        }

        /// <summary>
        /// Writes the flag under PageName in ItemListConfig.xml inside the configured backup
        /// folder. If the file is not found there, the default folder is used instead.
        /// </summary>
        private void SaveCurrentPageName2XML(object _CandoFlag)
        {
            string ItemListConfigXML = "ItemListConfig.xml";

            string m_Dir = GetFileDirFromXML(true);
            if (!System.IO.File.Exists(m_Dir + @"\" + ItemListConfigXML))
                m_Dir = GetFileDirFromXML(false);

            string path = m_Dir + @"\" + ItemListConfigXML;

            ConfigManager.Write(path, "PageName", _CandoFlag, false);//取消对配置文件中的原有声明的依赖
        }

        /// <summary>
        /// With def true and a stored ItemBackUpDir, returns the stored value. Otherwise it stores
        /// StartupPath\ItembackUp and returns it, so a call with false resets the setting.
        /// </summary>
        public static string GetFileDirFromXML(bool def)
        {
            string defaultStr = Application.StartupPath + @"\ItembackUp";
            object str = ConfigManager.Read("ItemBackUpDir");

            if (str != null && def != false)
            {
                return str.ToString();
            }
            else
            {
                ConfigManager.Write("ItemBackUpDir", defaultStr);

                return defaultStr;
            }
        }
        /// <summary>
        /// The wait cursor is reset on both exits. If no active page is found, the method returns
        /// after loading data and skips the bounds restore and ConstructionInitial. ActiveUI goes
        /// to the selected tab's page, which need not be this control.
        /// </summary>
        private void PageControlBase_Load(object sender,System.EventArgs e)
        {
            this.Cursor = Cursors.WaitCursor;
            LoadInitial();
            UpdateData(true);
            PageControlBase ActiveControl = getActiveControl();

            if (null == ActiveControl)
            {
                this.Cursor = Cursors.Default;
                return;
            }
            ActiveControl.ActiveUI();
            setControlsInfo();
            ConstructionInitial();
            this.Cursor = Cursors.Default;
        }

        protected virtual void FuncRefreshDataForSelected()
        {

        }

        protected virtual void FuncCalcluteAll()
        { }

        protected virtual void AfterFuncCalcluteAll()
        { }

        protected virtual void BeforeFuncCalcluteAll()
        { }

        public virtual BaseGrid[] SortedBaseGrid
        {
            get { return null; }
        }
        /// <summary>
        /// ArrRow takes SortedBaseGrid's length at save time, and RestoreGridInfo reads it by the
        /// same positions. The property must keep its length between the two calls. A null entry
        /// leaves its slot at 0.
        /// </summary>
        private void SaveGridInfo()
        {
            if (SortedBaseGrid == null)
                return;
            ArrRow = new int[SortedBaseGrid.Length];
            for (int index = 0; index < SortedBaseGrid.Length; index++)
            {
                if (SortedBaseGrid[index] != null)
                    ArrRow[index] = SortedBaseGrid[index].Row;
            }
        }
        private void RestoreGridInfo()
        {
            if (SortedBaseGrid == null)
                return;
            for (int index = 0; index < SortedBaseGrid.Length; index++)
            {
                if (SortedBaseGrid[index] != null)
                {
                    // A saved row below the first data row is raised to it. With a saved row of 0
                    // and 1 fixed row, Row becomes 1.
                    if (SortedBaseGrid[index].Row != ArrRow[index])
                        SortedBaseGrid[index].Row = Math.Max(ArrRow[index], SortedBaseGrid[index].Rows.Fixed);
                }
            }
        }
        #endregion
        #region 为UI的相应金额计算的

        /// <summary>
        /// These public wrappers let outside code run the protected hooks. PurviewAuthentication
        /// also calls RefreshDataForSelected.
        /// </summary>
        public void RefreshDataForSelected()
        {
            FuncRefreshDataForSelected();
        }
        public void CalcluteAll()
        {
            FuncCalcluteAll();
        }

        public void BaseAfterFuncCalcluteAll()
        {
            AfterFuncCalcluteAll();
        }

        public void BasebeforeFuncCalcluteAll()
        {
            BeforeFuncCalcluteAll();
        }
        #endregion
    }

}

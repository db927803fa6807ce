/*
 * Shows the first table of the data access object's dataset as a C1FlexGrid outline tree. BindData
 * rebuilds one column per data column and one node row per data row, giving each row a level taken
 * from the length of its tree code. It then runs the data access hooks and any OnAfterDataBind
 * subscribers, and shows the tree down to a chosen depth. After that it restores saved column
 * widths, picks the tree column and shades the rows that have children. Get_Status captures the
 * column widths that BindData restores on later binds.
 */
using System;
using System.Data;
using C1.Win.C1FlexGrid;
using MagicLocalLibrary.Setting;
using UI.Setting;
using ZalbeRex.Function;

namespace ZalbeRex
{
    public class BaseTree : BaseGrid
    {
        /// <summary>
        /// Name of the column whose text length gives each row's level; when null, SetTreeNode puts
        /// every row at level 0.
        /// </summary>
        public string TreeCodeField = "TreeCode";
        /// <summary>
        /// At -1, BindData expands the tree to the deepest level found in the data; any other value
        /// is passed straight to Tree.Show.
        /// </summary>
        public int LevelShowTree = -1;

        public BaseTree()
        {
            SetGridTreeFace();
        }

        /// <summary>
        /// Tree styling runs after InitialBaseGrid, so the tree settings are applied on top of it;
        /// the primary key name is then fixed to "TreeID".
        /// </summary>
        public void InitialBaseTree(GridTreeSetting treeSetting, PrjDataAccess _prjAccess)
        {
            InitialBaseGrid(treeSetting, _prjAccess);

            SetGridTreeFace(treeSetting);

            this._PrimaryKeyName = "TreeID";
        }

        protected void SetGridTreeFace()
        {
            // 使用默认设置
            SetGridTreeFace(null);
        }

        protected void SetGridTreeFace(GridTreeSetting treeSetting)
        {
            // The parameterless constructor comes through here with null, so a default
            // GridTreeSetting supplies the look.
            if(treeSetting == null)
            {
                treeSetting = new GridTreeSetting();
            }

            SetGridFace(treeSetting);

            base.SelectionMode = treeSetting.SelectionMode;
            this.Tree.LineStyle = treeSetting.LineStyle;

        }

        public override UI.UIElement UIElement
        {
            get
            {
                return base.UIElement;
            }
            set
            {
                if (value == null) return;
                // Null values and any assignment after the first are ignored, so the tree context
                // menu is attached only once.
                if (_UIElement != null) return;
                base.UIElement = value;
                _UIElement.SetContextMenu(this, _UIElement.COMM_TREETOOLBAR);
            }
        }

        #region Function public

        public void OnAfterTreeStructChanged(Node root,ZalbeRex.Function.EnumTreeOperate op)
        {
            // Every non-leaf row gets the read-only background, but rows that have become leaves
            // keep any colour they already had.
            for (int i = this.Rows.Fixed; i < this.Rows.Count; i++)
			{
                Node node=this.Rows[i].Node;
                 if(node==null)
                 {
                    continue;
                 }
                //记录非叶子结点,在树形编辑后进行颜色的设置
                 if(!TreeFunction.NodeIsLeaf(node))
                    node.Row.StyleNew.BackColor = Colors.RowReadOblyBack;	
			}

             if (_PrjDataAccess != null)
             {
                 _PrjDataAccess.OnAfterTreeStructChanged(root, op);
             }

        }

        #endregion

        public override event OnAfterDataBindFunc OnAfterDataBind;

        #region Function override form BaseGrid class

        /// <summary>
        /// Bind data
        /// </summary>
        public override void BindData(DataTable _table = null)
        {
            // Clears all data rows and suspends drawing until the rebuild finishes at the end of
            // the method.
            this.Rows.RemoveRange(this.Rows.Fixed, this.Rows.Count - this.Rows.Fixed);
            this.Redraw=false;
            //Get the saved display setting from config
            if (m_Status == null)
            {
                // Saved settings are read only on the first bind; if the read fails, m_Status
                // stays null and no widths are restored.
                try
                {
                    m_Status = (UI.Setting.GridStatus)VbLibrary.ConfigManager.Read(GridName);
                }
                catch (Exception exption)
                {
                    ExceptionFinction.HandleBaseGridExption(this, exption);
                }
            }

            DataTable dataTable = _PrjDataAccess.m_DataSet.Tables[0];
            Row addRow;
            this.Cols[0].Width = 10;
            int treeLevel = 0;


            // 获取列说明文字
            string[] captions = GridCaption.Split('|');

            // ***********窗体添加列，因为标题行已经存在，我们仅仅需要添加列，
            this.Cols.RemoveRange(1, this.Cols.Count - 1);
            // Column 0 is kept as the fixed column. Captions come from the pipe-separated
            // GridCaption by ordinal, so "A|B" over three columns leaves the third caption blank.
            foreach (DataColumn dataColumn in dataTable.Columns)
            {
                Column newColumn = this.Cols.Add();

                newColumn.DataType = dataColumn.DataType;
                newColumn.Caption = dataColumn.Ordinal < captions.Length ? captions[dataColumn.Ordinal] : "";

            }

            // ******************窗体添加行*********
            // 只有固定行之后的行才添加
            // 在此处设置固定列
            SetFixedColsInfo();

            this.Rows.Count = this.Rows.Fixed ;
            int iIndex = this.Rows.Fixed;
            foreach (DataRow dataRow in dataTable.Rows)
            {
                addRow = AddItem(dataRow.ItemArray, iIndex, ColFixed);//加上第三参数表示第ColFixed列的数据已经在itemarray中
                addRow.UserData = dataRow;
                addRow.IsNode = true;
                // treeLevel keeps the deepest level seen, which Tree.Show uses when LevelShowTree
                // is -1.
                int curTreeLevel = SetTreeNode(dataRow);
                addRow.Node.Level = curTreeLevel;
                treeLevel = treeLevel > curTreeLevel ? treeLevel : curTreeLevel;
                iIndex++;
            }

            #region 数据导入完毕之前显示前的操作

            if (_PrjDataAccess != null)
            {
                _PrjDataAccess.OnBeforeShowGrid(this);
                //因为OnBeforeShowGrid是继承的，所以此处将限价的部分提取成独立方法
                try
                {
                    // Any exception here is swallowed, leaving DisplayLimitPrice unchanged so the
                    // bind carries on.
                    _PrjDataAccess.DisplayLimitPrice = _PrjDataAccess.TheModule.m_PrjProperty.LimitPrice;
                }
                catch (Exception)
                {
                    //捕获异常，避免运行时控制台调用停止下来
                }               
            }


            #endregion

            if (this.OnAfterDataBind != null)
                this.OnAfterDataBind(this); 


            #region 设置树型表格
            //如果数据是没有使用树型表达的设置即LevelShowTree等于-1,
            //这时我们将让网格的树显示全部的级数，这样可以避免数据中的树级没有全部显示出来
            if (-1 == this.LevelShowTree) this.Tree.Show(treeLevel); 
            else this.Tree.Show(this.LevelShowTree);


            #endregion
            #region Set the Display Setting
            // Only widths present both in the saved array and in the current grid are restored, so
            // a change in the column count does not overrun either.
            if (m_Status != null && m_Status.colWidths != null)
            {
                for (int i = 0; (i < m_Status.colWidths.Length) && (i < this.Cols.Count); i++)
                    this.Cols[i].Width = m_Status.colWidths[i];
            }
            #endregion

            #region Initial tree node			
            // The tree column is the first non-fixed column with a non-blank caption in row 0 and
            // a nonzero width, possibly one just restored. That column is then autosized; if none
            // qualifies, the tree column is left as it was.
            for( int i=ColFixed;i<this.Cols.Count;i++)
            {
                string icaption =this[0,i].ToString();
                if(icaption.Trim()!=""&&this.Cols[i].Width!=0)
                {
                    this.Tree.Column=i;
                    this.AutoSizeCol(i);	    
                    break;
                }
            }
            #endregion
            

            // Set Node color
            for (int i = this.Rows.Fixed; i < this.Rows.Count; i++)
            {                
                // Same shading rule as OnAfterTreeStructChanged, applied after Tree.Show so that
                // node children are settled.
                Node node = this.Rows[i].Node;
                if (node == null)
                {
                    continue;
                }
                //记录非叶子结点
                if(!TreeFunction.NodeIsLeaf(node))
                    node.Row.StyleNew.BackColor = Colors.RowReadOblyBack;
            }

            this.Redraw=true;
        }

        /// <summary>
        /// Get the grid current display setting
        /// </summary>
        /// <returns>The grid current display setting</returns>
        public override GridStatus Get_Status()
        {
            try
            {
                // Only column widths are recorded, one per column including the fixed one.
                GridTreeStatus status = new GridTreeStatus();

                //Get the column's width
                status.colWidths = new int[this.Cols.Count];
                for (int i = 0; i < this.Cols.Count; i++)
                    status.colWidths[i] = this.Cols[i].Width;

                return status;
            }
            catch (Exception exption)
            {
                ExceptionFinction.HandleBaseGridExption(this, exption);
                return null;
            }

        }

        #endregion

        #region Function private

        /// <summary>
        /// Get the tree level of the row from the length of its tree code
        /// </summary>
        /// <param name="_Row">the current row</param>
        /// <returns>the tree level of the row, 0 when it can not be determined</returns>
        private int SetTreeNode(DataRow _Row)
        {
            try
            {
                if (TreeCodeField == null) return 0;
                string treeCode=_Row[TreeCodeField].ToString();
                // Each level takes four characters: "0001" gives 0 and "00010002" gives 1. Integer
                // division drops extra characters, so a code of length 10 gives 1.
                return treeCode.Length / 4 - 1;
            }
            catch (Exception exption)
            {
                ExceptionFinction.HandleBaseGridExption(this, exption);
                return 0;
            }
        }

        #endregion

        #region attribuate

        /// <summary>
        /// Get the grid type
        /// </summary>
        public override EnumGridType GridType
        {
            // Always TREE, whatever the settings.
            get { return EnumGridType.TREE; }
        }

        #endregion
    }
}

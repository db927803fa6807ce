using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Xunit;
using ZalbeRex;
using ZalbeRex.Dialog.DlgInsertDetail.AssortChange;
using ZalbeRex.Dialog.StepGys;
using ZalbeRex.PrjDfShui;
using ZalbeRex.PrjMachine;
using ZalbeRex.PrjStepGys;

namespace WaterCost.Tests
{
    /// <summary>
    /// 001_ZalbeRex: the electricity price of the 水电 pages (PrjDParCal) and the component lines
    /// of the 机械 page (PrjMachineDetail). No database.
    /// </summary>
    [Collection("CalcluteNormalExpress")]
    public class ZalbeRexDetailRuleTests
    {
        [Fact]
        public void ElectricityPriceMixesGridAndGeneratorPricesByTheirShares()
        {
            // The 电价 page's parameter grid bound to its PrjDParCal, as LoadInitial does, with
            // the page's total box and 手输 check box. The module has no database, so the hour
            // number of the generators' unit reads nothing and stays 1, and the computed cells
            // go back to their old values when their save fails; the total box shows the price.
            PrjModule module = (PrjModule)FormatterServices.GetUninitializedObject(typeof(PrjModule));
            module.TheDataAccessList = new ArrayList();
            PrjDParCal dpar = new PrjDParCal();
            dpar.TheModule = module;
            BaseGrid grid = new BaseGrid();
            grid.InitialBaseGrid(null, dpar);
            TextBox total = new TextBox();
            grid.UserData = total;
            grid.UserData2 = new CheckBox();
            grid.Cols.Count = grid.Cols.Fixed + PrjDParCalCols.Colsort + 1;
            grid.Rows.Count = grid.Rows.Fixed;
            string[] spells = { "_baseDFee", "_HighpressLineLost", "_Change35KVLost", "_RepareFeeWithoutChanged",
                "_EngineTotalFee", "_EngineSelfNumber", "_K", "_FactoryUsedNum", "_ChangeLost", "_DfeeforCooling",
                "_RepareFeeWithChanged", "_DnetFeeNum", "_EngineDFeeNum", "_DnetFee", "_EngineDfee", "_DFeeAll" };
            double[] values = { 0.5, 5, 3, 0.02, 100, 2, 0, 5, 3, 0.1, 0.05, 80, 20, 0, 0, 0 };
            for (int i = 0; i < spells.Length; i++)
            {
                Row r = grid.Rows.Add();
                r[grid.Cols.Fixed + PrjDParCalCols.ColFldEle_SPell] = spells[i];
                r[grid.Cols.Fixed + PrjDParCalCols.ColFldEle_Num] = values[i];
            }

            // 电网 0.5÷((1-5%)×(1-3%))+0.02 = 0.562594; K 0 counts as 0.8, so 自发电
            // 100÷(2×0.8×1×(1-5%)×(1-3%))+0.1+0.05 = 67.97421; 80% and 20% of them give 14.045.
            dpar.ComputeDfee(grid);
            Assert.Equal("14.045", total.Text);

            // Without generators their price is 0 and only the grid's share remains.
            grid[dpar.getRow("_EngineSelfNumber", grid), grid.Cols.Fixed + PrjDParCalCols.ColFldEle_Num] = 0;
            dpar.ComputeDfee(grid);
            Assert.Equal("0.45", total.Text);
        }

        [Fact]
        public void MachineMaterialInTonnesIsShownInKilogramsWithBothPricesPerKilogram()
        {
            // 机械明细 (PrjMachineDetail.MapCustRow2C1Row): a material line stored in t goes to the
            // grid in kg, its 预算单价 and 基价 divided by 1000 and its amount multiplied by 1000.
            DataTable lines = new DataTable();
            foreach (string name in new[] { "parentGljCode", "代号", "名称", "单位" })
                lines.Columns.Add(name);
            lines.Columns.Add("GljType", typeof(int));
            foreach (string name in new[] { "预算单价", "基价", "数量" })
                lines.Columns.Add(name, typeof(double));
            lines.Columns.Add("类型", typeof(int));
            DataRow line = lines.Rows.Add("J1001", "C0001", "钢材", "t", ZalbeRex.Static.GljType.Meterial, 3000d, 2500d, 2d, 2);
            BaseGrid grid = new BaseGrid();
            grid.Cols.Count = grid.ColFixed + PrjMachineDetailCols.ColType + 1;
            Row row = grid.Rows.Add();

            new PrjMachineDetail().MapCustRow2C1Row(ref row, grid.ColFixed, line);

            Assert.Equal(new object[] { "kg", 3d, 2.5, 2000d }, new[] {
                row[grid.ColFixed + PrjMachineDetailCols.ColUnit],
                row[grid.ColFixed + PrjMachineDetailCols.ColPrice],
                row[grid.ColFixed + PrjMachineDetailCols.ColLimitPrice],
                row[grid.ColFixed + PrjMachineDetailCols.ColOldAmount] });
        }
    }

    /// <summary>
    /// 001_ZalbeRex commands that open a dialog: what the dialog hands back to the command. The
    /// work after it is SQL on the project database, which is not here.
    /// </summary>
    [Collection("WinForms")]
    public class ZalbeRexDialogCommandTests
    {
        // Runs command on an STA thread; a timer hands each modal window that opens to answer.
        private static void Run(Action command, Action<Form> answer)
        {
            StartTests.OnUiThread(command, () =>
            {
                foreach (Form open in Application.OpenForms.Cast<Form>().ToList())
                    if (open.Modal && open.Visible)
                        answer(open);
            }, 60);
        }

        [Fact]
        public void AssortAdjustmentOkHandsItsSchemeFactorAndScopeToTheCommandAndCancelDoesNot()
        {
            // 配合比调整 (PAssortCtrl's command, PrjAssortDetail.cmd_Click) goes on only when the
            // dialog reports OK: 确定 with the second scheme ticked and factor 1.05, then 取消.
            ArrayList shown = new ArrayList();
            ZalbeRex.PrjAssort.PrjAssortDetail detail = new ZalbeRex.PrjAssort.PrjAssortDetail();
            Run(() => { detail.cmd_Click(null, null); detail.cmd_Click(null, null); }, form =>
            {
                AssortChange dlg = (AssortChange)form;
                shown.Add(dlg);
                if (shown.Count == 1)
                {
                    BaseGrid ways = dlg.m_Grid_ChangeMain;
                    ways.Rows.Count = ways.Rows.Fixed + 2;
                    ways[ways.Rows.Fixed + 1, ways.ColFixed + ZalbeRex.Dialog.PrjAssortChangeCol.CalID] = 7;
                    ways[ways.Rows.Fixed + 1, ways.ColFixed + ZalbeRex.Dialog.PrjAssortChangeCol.CalisSelect] = true;
                    dlg.Controls["txtNum"].Text = "1.05";
                }
                ((Button)dlg.Controls[shown.Count == 1 ? "btnOK" : "btnCancel"]).PerformClick();
            });

            AssortChange ok = (AssortChange)shown[0];
            Assert.Equal(DialogResult.OK, ok.DialogResult);
            Assert.Equal(7, ok.ChangeWayID);
            Assert.Equal(1.05, ok.ChangeNum, 9);
            Assert.True(ok.ISALL);
            Assert.Equal(DialogResult.Cancel, ((AssortChange)shown[1]).DialogResult);
        }

        [Fact]
        public void ExcelImportNumbersTheNewRowsAfterTheLastChildOfTheChosenRow()
        {
            // 从Excel导入 on a 概算 step page under 0001, whose children end at 00010002: the
            // dialog gets the prefix 0001 and starts at 3.
            BasePrjStepGys step = new BasePrjStepGys();
            BaseTree tree = new BaseTree();
            tree.InitialBaseTree(null, step);
            tree.Cols.Count = tree.ColFixed + PrjStepGysCols.colAssortcode + 1;
            tree.Rows.Count = tree.Rows.Fixed;
            foreach (string code in new[] { "0001", "00010001", "00010002", "0002" })
            {
                Row r = tree.Rows.Add();
                r.IsNode = true;
                r.Node.Level = code.Length / ZalbeRex.Function.TreeFunction.TreeCodeLength - 1;
                r[tree.ColFixed + PrjStepGysCols.colTreeCode] = code;
            }
            tree.Row = tree.Rows.Fixed;
            PrjModule module = (PrjModule)FormatterServices.GetUninitializedObject(typeof(PrjModule));
            module.TheDataAccessList = new ArrayList();
            module.TheItemForm = (FormItem)FormatterServices.GetUninitializedObject(typeof(FormItem));
            GC.SuppressFinalize(module.TheItemForm);
            module.TheItemForm._type = ZalbeRex.PageControls.DFSCal.ItemType.MainDb;
            module.TheItemForm.ctrlStepGYS = new ZalbeRex.PageControls.StepGYS.StepGYSControl();
            step.TheModule = module;
            string file = Path.Combine(Path.GetTempPath(), "step-import.xls");
            using (FileStream fs = File.Create(file))
            {
                NPOI.HSSF.UserModel.HSSFWorkbook book = new NPOI.HSSF.UserModel.HSSFWorkbook();
                book.CreateSheet("Sheet1");
                book.Write(fs);
            }
            MethodInfo importExcel = typeof(BasePrjStepGys).GetMethod("ImportExcel_Click", BindingFlags.Instance | BindingFlags.NonPublic);
            ImportExcelDlg import = null;

            Run(() => importExcel.Invoke(step, new object[] { null, null }), form =>
            {
                import = form as ImportExcelDlg;
                if (import != null)
                {
                    form.DialogResult = DialogResult.Cancel;
                    return;
                }
                // The file dialog: the file's name typed, then 打开.
                form.Controls.OfType<ComboBox>().First(c => c.GetType() == typeof(ComboBox) && c.Text == "").Text = file;
                form.AcceptButton.PerformClick();
            });
            File.Delete(file);

            Assert.Equal("0001", import.TreecodePre);
            Assert.Equal(3, import.Treeint);
        }
    }
}

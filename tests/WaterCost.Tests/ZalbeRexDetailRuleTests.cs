using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Threading;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using Xunit;
using ZalbeRex;
using ZalbeRex.Dialog.DlgInsertDetail.AssortChange;
using ZalbeRex.Dialog.StepGys;
using ZalbeRex.PrjDfShui;
using ZalbeRex.PrjStepGys;

namespace WaterCost.Tests
{
    /// <summary>
    /// 001_ZalbeRex: the electricity price of the 水电 pages (PrjDParCal). No database.
    /// </summary>
    [Collection("CalcluteNormalExpress")]
    public class ZalbeRexDetailRuleTests
    {
        [Fact]
        public void ElectricityPriceMixesGridAndGeneratorPricesByTheirShares()
        {
            // 电网: 0.5 ÷ ((1-5%)×(1-3%)) + 0.02
            double net = PrjDParCal.NetDFee(0.5, 5, 3, 0.02);
            // 自发电: 1000 ÷ (2×0.8×8×(1-5%)×(1-3%)) + 0.1 + 0.05
            double engine = PrjDParCal.EngineDFee(1000, 2, 0.8, 8, 5, 3, 0.1, 0.05);

            Assert.Equal(0.562594, net, 6);
            Assert.Equal(84.93025, engine, 5);
            Assert.Equal(net * 0.8 + engine * 0.2, PrjDParCal.AllDFee(net, 80, engine, 20), 9);
            // Without generators the generator price is 0, not a division by zero.
            Assert.Equal(0d, PrjDParCal.EngineDFee(1000, 0, 0.8, 8, 5, 3, 0.1, 0.05));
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
            Exception failure = null;
            Thread thread = new Thread(() =>
            {
                System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 100 };
                timer.Tick += delegate
                {
                    foreach (Form open in Application.OpenForms.Cast<Form>().ToList())
                        if (open.Modal && open.Visible)
                            answer(open);
                };
                timer.Start();
                try { command(); }
                catch (Exception ex) { failure = ex; }
                finally { timer.Dispose(); }
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            Assert.True(thread.Join(60000), "the dialogs did not close in time");
            if (failure != null) throw new Exception("failed on the UI thread", failure);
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
                r.Node.Level = code.Length / 4 - 1;
                r[tree.ColFixed + PrjStepGysCols.colTreeCode] = code;
            }
            tree.Row = tree.Rows.Fixed;
            PrjModule module = (PrjModule)FormatterServices.GetUninitializedObject(typeof(PrjModule));
            module.TheDataAccessList = new ArrayList();
            module.TheItemForm = (FormItem)FormatterServices.GetUninitializedObject(typeof(FormItem));
            GC.SuppressFinalize(module.TheItemForm);
            module.TheItemForm._type = 1;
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

using System;
using System.Data;
using System.IO;
using System.Reflection;
using C1.Win.C1FlexGrid;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using Xunit;
using ZalbeRex.PageControls.FinalGYS;

namespace WaterCost.Tests
{
    /// <summary>
    /// 方案比选 page (PrjItemCompare): 数据导出 saves 分部概算比选 and then 总概算比选 into the one
    /// .xls the user chose. The tables it exports come from the project database, so the page's
    /// own two export grids are bound to small tables here and saved as btnOutput_Click saves them.
    /// </summary>
    [Collection("WinForms")]
    public class ItemCompareExportTests
    {
        [Fact]
        public void ExportWritesBothComparisonSheetsIntoTheChosenWorkbook()
        {
            using (PrjItemCompare page = new PrjItemCompare())
            {
                C1FlexGrid detail = ExportGrid(page, "m_Grid_forOutput");
                C1FlexGrid total = ExportGrid(page, "m_Grid_forOutputAll");
                string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".xls");
                try
                {
                    // A second export to the same file replaces both sheets and keeps their order.
                    foreach (string code in new[] { "0001", "0002" })
                    {
                        detail.DataSource = Table("编号", code);
                        total.DataSource = Table("项目名称", "建筑工程" + code);
                        detail.SaveExcel(file, "分部概算比选", FileFlags.IncludeFixedCells);
                        total.SaveExcel(file, "总概算比选", FileFlags.IncludeFixedCells);
                    }

                    using (FileStream stream = File.OpenRead(file))
                    {
                        IWorkbook book = new HSSFWorkbook(stream);
                        Assert.Equal(2, book.NumberOfSheets);
                        Assert.Equal("分部概算比选", book.GetSheetName(0));
                        Assert.Equal("总概算比选", book.GetSheetName(1));
                        // Row 0 holds the captions, column 0 the grid's fixed column.
                        Assert.Equal("0002", book.GetSheetAt(0).GetRow(1).GetCell(1).StringCellValue);
                        Assert.Equal("建筑工程0002", book.GetSheetAt(1).GetRow(1).GetCell(1).StringCellValue);
                    }
                }
                finally
                {
                    File.Delete(file);
                }
            }
        }

        private static C1FlexGrid ExportGrid(PrjItemCompare page, string name)
        {
            return (C1FlexGrid)typeof(PrjItemCompare).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(page);
        }

        private static DataTable Table(string column, string value)
        {
            DataTable table = new DataTable();
            table.Columns.Add(column);
            table.Rows.Add(value);
            return table;
        }
    }
}

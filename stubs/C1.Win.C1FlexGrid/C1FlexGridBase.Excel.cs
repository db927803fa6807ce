// Stand-in for ComponentOne C1FlexGrid written for this project (not the vendor's code):
// SaveExcel, handed on to NPOI.
using System;
using System.IO;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;

namespace C1.Win.C1FlexGrid
{
    public partial class C1FlexGridBase
    {
        /// <summary>
        /// Writes the grid's cells to a sheet of an .xls (or, for an .xlsx name, .xlsx) workbook.
        /// With a sheet name an existing workbook keeps its other sheets and that sheet is added or
        /// replaced in place; without one the file becomes a new workbook of one sheet.
        /// Fixed rows/columns are written only with <see cref="FileFlags.IncludeFixedCells"/>;
        /// numbers stay numbers, other values are written as their displayed text.
        /// </summary>
        public void SaveExcel(string fileName, string sheetName, FileFlags flags)
        {
            FinishEditing();
            bool xlsx = string.Equals(Path.GetExtension(fileName), ".xlsx", StringComparison.OrdinalIgnoreCase);
            IWorkbook wb;
            if (!string.IsNullOrEmpty(sheetName) && File.Exists(fileName))
                using (var fs = new FileStream(fileName, FileMode.Open, FileAccess.Read)) wb = WorkbookFactory.Create(fs);
            else
                wb = xlsx ? (IWorkbook)new XSSFWorkbook() : new HSSFWorkbook();
            string name = string.IsNullOrEmpty(sheetName) ? "Sheet1" : sheetName;
            foreach (var ch in new[] { '\\', '/', '?', '*', '[', ']', ':' }) name = name.Replace(ch, '_');
            if (name.Length > 31) name = name.Substring(0, 31);
            int old = wb.GetSheetIndex(name);
            if (old >= 0) wb.RemoveSheetAt(old);
            var sheet = wb.CreateSheet(name);
            if (old >= 0) wb.SetSheetOrder(name, old);
            bool withFixed = (flags & FileFlags.IncludeFixedCells) != 0;
            EnsureLayout();
            int outRow = 0;
            for (int r = withFixed ? 0 : _rows.Fixed; r < _rows.Count; r++)
            {
                IRow xr = sheet.CreateRow(outRow);
                int outCol = 0;
                for (int c = withFixed ? 0 : _cols.Fixed; c < _cols.Count; c++)
                {
                    object v = GetData(r, c);
                    if (v != null && !(v is DBNull))
                    {
                        var cell = xr.CreateCell(outCol);
                        bool mapped = r >= _rows.Fixed && GetCellDataMap(r, c) != null;
                        if (!mapped && (v is int || v is long || v is short || v is byte || v is decimal || v is double || v is float))
                            cell.SetCellValue(Convert.ToDouble(v, System.Globalization.CultureInfo.InvariantCulture));
                        else if (!mapped && v is bool b)
                            cell.SetCellValue(b);
                        else
                            cell.SetCellValue(GetDataDisplay(r, c));
                    }
                    if (r == 0 || outRow == 0) sheet.SetColumnWidth(outCol, Math.Min(255 * 256, Math.Max(1, ColWidthDisplay(_cols[c])) * 256 / 7));
                    outCol++;
                }
                outRow++;
            }
            using (var fs = new FileStream(fileName, FileMode.Create, FileAccess.Write))
                wb.Write(fs);
        }
    }
}

// Part of the maker's library "CommonCSharp", written for this build from its callers in
// 001_ZalbeRex (choosing rations by model value and copying data rows).
using System;
using System.Collections;
using System.Data;

namespace CommonCSharp
{
    /// <summary>
    /// Helpers for choosing rations by model value (型号, e.g. capacity or haul distance).
    /// The rows come from the ration list: NumberSort names the model kind ("增…" marks an
    /// increment ration, such as "每增运1km"), Number holds the model value, or for an
    /// increment ration the size of one step.
    /// </summary>
    public static class LocalFunction
    {
        /// <summary>
        /// Copies the values of the columns that both rows have (matched by name).
        /// </summary>
        public static void CopySameRow2Row(DataRow source, DataRow target)
        {
            foreach (DataColumn col in target.Table.Columns)
            {
                if (source.Table.Columns.Contains(col.ColumnName))
                    target[col.ColumnName] = source[col.ColumnName];
            }
        }

        /// <summary>
        /// Adds to table the rations that make up the model value, each with its factor in
        /// rowsAmount (keyed by the new row):
        /// a ration whose model equals the value, factor 1;
        /// between two models a and b, linear interpolation: (b - v)/(b - a) of a and (v - a)/(b - a) of b;
        /// beyond the last (or first) model, that ration with factor 1 plus the increment
        /// ration with (v - last)/step, or, without an increment ration, extrapolation over the
        /// two outermost models; with a single model and no increment ration, v/model of it.
        /// </summary>
        public static void CalcluteInterpolateRows(double model, DataRowCollection rows, DataTable table, ref Hashtable rowsAmount)
        {
            ArrayList models = new ArrayList();
            DataRow stepRow = null;
            double step = double.NaN;
            foreach (DataRow row in rows)
            {
                double number = Function.ToDouble(row["Number"], double.NaN);
                if (double.IsNaN(number))
                    continue;
                if (row["NumberSort"].ToString().StartsWith("增"))
                {
                    if (stepRow == null && number != 0)
                    {
                        stepRow = row;
                        step = number;
                    }
                    continue;
                }
                // A model given more than once (several rations of one size) uses the first.
                bool known = false;
                foreach (ModelRow m in models)
                    if (Math.Abs(m.Number - number) < 1e-6)
                        known = true;
                if (!known)
                    models.Add(new ModelRow(number, row));
            }
            if (models.Count == 0)
            {
                if (stepRow != null)
                    AddRow(stepRow, model / step, table, rowsAmount);
                return;
            }
            models.Sort();

            ModelRow first = (ModelRow)models[0];
            ModelRow last = (ModelRow)models[models.Count - 1];

            foreach (ModelRow m in models)
            {
                if (Math.Abs(m.Number - model) < 1e-6)
                {
                    AddRow(m.Row, 1.0, table, rowsAmount);
                    return;
                }
            }

            if (model > first.Number && model < last.Number)
            {
                for (int i = 1; i < models.Count; i++)
                {
                    ModelRow a = (ModelRow)models[i - 1];
                    ModelRow b = (ModelRow)models[i];
                    if (model < b.Number)
                    {
                        Interpolate(a, b, model, table, rowsAmount);
                        return;
                    }
                }
            }

            ModelRow edge = model > last.Number ? last : first;
            if (stepRow != null)
            {
                AddRow(edge.Row, 1.0, table, rowsAmount);
                AddRow(stepRow, (model - edge.Number) / step, table, rowsAmount);
            }
            else if (models.Count == 1)
            {
                AddRow(edge.Row, model / edge.Number, table, rowsAmount);
            }
            else if (edge == last)
            {
                Interpolate((ModelRow)models[models.Count - 2], last, model, table, rowsAmount);
            }
            else
            {
                Interpolate(first, (ModelRow)models[1], model, table, rowsAmount);
            }
        }

        static void Interpolate(ModelRow a, ModelRow b, double model, DataTable table, Hashtable rowsAmount)
        {
            double span = b.Number - a.Number;
            AddRow(a.Row, (b.Number - model) / span, table, rowsAmount);
            AddRow(b.Row, (model - a.Number) / span, table, rowsAmount);
        }

        static void AddRow(DataRow source, double amount, DataTable table, Hashtable rowsAmount)
        {
            DataRow dr = table.NewRow();
            CopySameRow2Row(source, dr);
            table.Rows.Add(dr);
            rowsAmount[dr] = amount;
        }

        class ModelRow : IComparable
        {
            public readonly double Number;
            public readonly DataRow Row;

            public ModelRow(double number, DataRow row)
            {
                Number = number;
                Row = row;
            }

            public int CompareTo(object obj)
            {
                return Number.CompareTo(((ModelRow)obj).Number);
            }
        }
    }
}

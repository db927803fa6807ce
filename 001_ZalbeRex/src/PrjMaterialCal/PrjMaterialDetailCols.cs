/*
 * Defines the column positions of the material detail table. Columns 0 to 5 are fixed. Next comes
 * one column for each row of the PriceMaterialCalFormula table. All later columns are shifted
 * right by that row count. The count is fetched through TheModule and cached until NeedRefresh is
 * set again.
 */
using System;
using ZalbeRex.Function;

using System.Data;

namespace ZalbeRex.PrjMaterialCal
{
    /// <summary>
    /// 材料明细表的列定义
    /// </summary>
    public class PrjMaterialDetailCols
    {
        /// <summary>
        /// ColItemFromFormula queries through this module, so it must be assigned before that
        /// property is read while a refresh is pending.
        /// </summary>
        public static PrjModule TheModule = null;

        /// <summary>
        /// Holds the cached formula column indexes; it stays null when nothing is loaded or the
        /// table has no rows.
        /// </summary>
        private static int[] _ColItemFromFormula = null;
        /// <summary>
        /// Starts true so that the first read of ColItemFromFormula runs the query.
        /// </summary>
        private static bool _NeedRefresh = true;
        public static bool NeedRefresh
        {
            // Any assignment clears the cache. Assigning false leaves it null without requerying,
            // so every later column falls back to its base position.
            set { _NeedRefresh = value; _ColItemFromFormula = null; }
        }

        public static int[] ColItemFromFormula
        {
            get
            {
                if (_NeedRefresh)
                {
                    try
                    {
                        //从数据库中动态获取列
                        string sql = "select count(*) from PriceMaterialCalFormula";
                        object count = TheModule.ExecuteScalar(CommandType.Text, sql);
                        // The flag is cleared before the count is converted, so a failure past
                        // this point is not retried on the next read.
                        _NeedRefresh = false;
                        int n_line;
                        n_line = (int)count;
                        // With zero rows no array is built and the cached value stays null.
                        if (n_line > 0)
                        {
                            _ColItemFromFormula = new Int32[n_line];
                            for (int i = 0; i < n_line; i++)
                                _ColItemFromFormula[i] = ColUnit + i + 1;
                        }
                        return _ColItemFromFormula;
                    }
                    catch (Exception exc)
                    {
                        // A failure before the flag is cleared leaves it true, so the next read
                        // retries the query.
                        ExceptionFinction.HandleOtherExption(exc, null);
                    }
                }
                return _ColItemFromFormula;          
            }
        }


        /// <summary>
        /// These fixed indexes do not depend on the formula count.
        /// </summary>
        public static int ColAllowDelete = 0;
        public static int ColTreeId = 1;
        public static int ColGLjCode = 2;
        public static int ColName = 3;
        public static int ColSpell = 4;
        public static int ColUnit = 5;
        /// <summary>
        /// The base index is 6 when there are no formula columns. With three formula rows it
        /// becomes 9.
        /// </summary>
        public static int ColDriveSortID
        {
            get
            {
                // Each of these getters reads ColItemFromFormula, so any of them can trigger the
                // database query while a refresh is pending.
                if (ColItemFromFormula == null)
                    return 6;
                return ColItemFromFormula.Length + 6;
            }

        }
        public static int ColDriveFee
        {
            get
            {
                if (ColItemFromFormula == null)
                    return 7;
                return ColItemFromFormula.Length + 7;
            }

        }
        public static int ColDriveSortFeeName
        {
            get
            {
                if (ColItemFromFormula == null)
                    return 8;
                return ColItemFromFormula.Length + 8;
            }

        }
        public static int ColPrice
        {
            get
            {
                if (ColItemFromFormula == null)
                    return 9;
                return ColItemFromFormula.Length + 9;
            }

        }
        public static int ColLimitPrice
        {
            get
            {
                if (ColItemFromFormula == null)
                    return 10;
                return ColItemFromFormula.Length + 10;
            }

        }
        public static int ColIsMainMaterial
        {
            get
            {
                if (ColItemFromFormula == null)
                    return 11;
                return ColItemFromFormula.Length + 11;
            }
        }

        public static int MasterGive
        {
            get
            {
                if (ColItemFromFormula == null)
                    return 12;
                return ColItemFromFormula.Length + 12;
            }
        }

        public static int NotAdjust
        {
            get
            {
                if (ColItemFromFormula == null)
                    return 13;
                return ColItemFromFormula.Length + 13;
            }            
        }


        public static int MasterGive2016
        {
            get
            {
                if (ColItemFromFormula == null)
                    return 14;
                return ColItemFromFormula.Length + 14;
            }
        }

        public static int ColMemo
        {
            get
            {
                if (ColItemFromFormula == null)
                    return 15;
                return ColItemFromFormula.Length + 15;
            }
        }
        public static int ColOrderPrice
        {
            get
            {
                if (ColItemFromFormula == null)
                    return 16;
                return ColItemFromFormula.Length + 16;
            }
        }

        /// <summary>
        /// This is the highest index. With n formula rows it is 17 plus n, so the table needs 18
        /// plus n columns.
        /// </summary>
        public static int ColUsed
        {
            get
            {
                if (ColItemFromFormula == null)
                    return 17;
                return ColItemFromFormula.Length + 17;
            }
        }
    }

}

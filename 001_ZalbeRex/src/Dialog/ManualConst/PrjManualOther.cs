/*
 * Supplies the PrjDataAccess base with grid settings and SQL Server stored-procedure commands for
 * one table of manual values: a three-heading caption, one frozen column, a select and an update
 * built from the edited row. Commands are only built here, on the inherited m_Connection, and run
 * by the caller.
 */
using System;
using C1.Win.C1FlexGrid;

namespace ZalbeRex.Dialog.ManualConst
{
    public class PrjManualOther : PrjDataAccess
    {
        public PrjManualOther()
            : base()
        {

        }

        public override int DataColFrozen
        {
            get
            {
                return 1;
            }
        }

        public override string GridCaption
        {
            get
            {
                // Pipe-separated headings, one per grid column.
                string s = "ID|名称|数值";
                return s;
            }
        }


        /// <summary>
        /// The row argument is not used, so every call builds the same command with no parameters.
        /// </summary>
        public override System.Data.SqlClient.SqlCommand Get_SelectCommand(object row)
        {
            System.Data.SqlClient.SqlCommand command = new System.Data.SqlClient.SqlCommand();

            command.Connection = this.m_Connection;
            command.CommandType = System.Data.CommandType.StoredProcedure;
            command.CommandText = "Gs_Manual_Other_Select";

            return command;
        }
        public override System.Data.SqlClient.SqlCommand Get_UpdateCommand(object row)
        {
            System.Data.SqlClient.SqlCommand command = new System.Data.SqlClient.SqlCommand();

            command.Connection = this.m_Connection;
            command.CommandType = System.Data.CommandType.StoredProcedure;
            command.CommandText = "[DBO].[Gs_Manual_Other_Update]".Trim();

            // ParameterDefine turns the row into parameters, which are added in the order it
            // returns them.
            System.Data.SqlClient.SqlParameter[] pms = ZalbeRex.Static.ParameterDefine.get_UPDATE_MANUAL_Other(row);

            for (int i = 0; i < pms.Length; ++i)
            {
                command.Parameters.Add(pms[i]);
            }
            return command;
        }

        /// <summary>
        /// Both hooks only call the base behaviour.
        /// </summary>
        public override void OnBeforeShowGrid(BaseGrid grid)
        {
            base.OnBeforeShowGrid(grid);
        }

        public override void OnDrawOwnerCell(BaseGrid grid, OwnerDrawCellEventArgs e)
        {
            base.OnDrawOwnerCell(grid, e);
        }
    }
}

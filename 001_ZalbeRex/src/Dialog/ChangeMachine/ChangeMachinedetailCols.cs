/*
 * Lists column offsets for a change-detail grid that pairs an original material code, name and
 * unit with an added one, followed by a category column and a remark column.
 */
using System.Data.SqlClient;
using ZalbeRex.Function;

namespace ZalbeRex.Dialog.ChangeMachine
{
    public class ChangeMachinedetailCols
    {
        public static readonly int ID = 0; //明细ID
        public static readonly int ChangeSort = 1; //变更工程量类别
        public static readonly int GljcodeOld = 2; //原工料机代码
        public static readonly int OldName = 3;  //原工料机名称
        public static readonly int Oldunit = 4;   //原工料机单位
        public static readonly int Gljcodenew = 5; //增加工料机代码
        public static readonly int GljcodenewName = 6; //增加工料机名称
        public static readonly int newunit = 7; //增加材料单位
        public static readonly int type = 8; //材料类别
        public static readonly int memo = 9;  //备注
    }

}

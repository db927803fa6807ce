/*
 * Data access class for the engineering cost table; its only own behaviour is setting the nine
 * pipe-separated grid column captions.
 */
using System.Data.SqlClient;
using ZalbeRex.Function; 
using System.Windows.Forms;

namespace ZalbeRex.EngineePrice
{
    /// <summary>
    /// 工程造价表数据处理逻辑类。
    /// </summary>
    public class EngineePrice : PrjDataAccess
    {
        public EngineePrice()
            : base()
        {
            //设置字段标题的形式。
            GridCaption = @"Id|编号|名称及规格|单位|数量|单价|合价|Custom|GljSort";

        }
    }
}

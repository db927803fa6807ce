/*
 * Holds descriptive settings for one item as public fields. Every string starts empty and the
 * height starts at 0, so an unset field reads as an empty string rather than null unless a caller
 * assigns null.
 */
namespace ZalbeRex.Struct
{
    public class ItemManagerSet
    {
        public ItemManagerSet()
        {
            
        }

        public string RiverRegion = "";

        public string Item = "";

        public string Region = "";

        public string State = "";

        public string ItemName = "";

        public double RegionHight = 0 ;

        public string ItemSummery = "";

        public string RegionType = "";

        /// <summary>
        /// 加载项的基础表名
        /// </summary>
        public string ItemDatabaseName = "";
    }
}

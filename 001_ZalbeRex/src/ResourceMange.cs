/*
 * Exposes, as shared images, the image list of one static RasourceContants instance that is
 * created when ResourceMange is first used.
 */
using System.Windows.Forms;

namespace ZalbeRex
{
    /// <summary>
    /// 资源管理
    /// </summary>
    public class ResourceMange
    {
        #region 图片集合
        /// <summary>
        /// 图片集合
        /// </summary>
        public static ImageList.ImageCollection Images
        {
            get { return m_RasourceContants.imageList.Images; }
        }
        #endregion

        #region 由成员变量
        private static RasourceContants m_RasourceContants = new RasourceContants();
        #endregion
    }
}

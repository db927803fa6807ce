/*
 * Wraps one label. The constructor empties and hides it, and every setter checks for a null label
 * first, so a Message built without a label ignores all calls. No value can be read back.
 */
using System.Drawing;
using System.Windows.Forms;

namespace ZalbeRex.EngineePrice
{
	/// <summary>
	/// 单价页面底部的提示行：显示或隐藏一条提示，err 为提示级别(0 普通，其他为警告)。
	/// </summary>
	public class Message
	{
		private Label _label = null;
		private int _err = 0;

		public Message(Label label)
		{
			_label = label;
			if (_label != null)
			{
				_label.Text = "";
				_label.Visible = false;
			}
		}

		/// <summary>
		/// 是否显示提示
		/// </summary>
		public bool Visable
		{
			set
			{
				if (_label != null)
					_label.Visible = value;
			}
		}

		/// <summary>
		/// 提示级别：0 为普通提示，其他为警告(红色)
		/// </summary>
		public int err
		{
			set
			{
				_err = value;
				if (_label != null)
					_label.ForeColor = _err == 0 ? SystemColors.ControlText : Color.Red;
			}
		}

		/// <summary>
		/// 提示内容
		/// </summary>
		public string strMessage
		{
			set
			{
				if (_label != null)
					_label.Text = value == null ? "" : value;
			}
		}
	}
}

using System.Windows.Forms;

namespace ZalbeRex
{
	public partial class BaseForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Defaults to 0 until assigned.
		/// </summary>
		private int formID;
		private System.Windows.Forms.Control controlFocus = null;
		/// <summary>
		/// Only stores the control. Nothing here moves focus to it.
		/// </summary>
		public System.Windows.Forms.Control ActiveFocusControl
		{
			get{return controlFocus;}
			set{controlFocus = value;}
		}

		

		public int FormID 
		{
			get
			{ 
				return formID;
			}
			set
			{
				formID = value;
			}
		}

		// The constructor of this class stands in BaseForm.cs (the fuller copy).
#if BASEFORM_EMPTY_CTOR
		public BaseForm()
		{
		}
#endif

		
	}
}

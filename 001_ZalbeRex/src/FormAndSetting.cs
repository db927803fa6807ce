/*
 * Pairs a BaseForm with back and fore colours. The copy constructor copies all three fields.
 * Equality and hashing look only at the form, so two settings for one form match whatever their
 * colours, and with no form the hash falls back to object identity.
 */
using System.Windows.Forms ;
using System.Drawing ;

namespace ZalbeRex
{
	public class FormAndSetting
	{        
        public BaseForm form;
        public Color BackColor = SystemColors.Window;
        public Color ForeColor = Color.Black;

        public FormAndSetting(BaseForm fm) {
            form = fm;
        }

		public FormAndSetting(FormAndSetting setting) 
		{
			this.form = setting.form ;
			this.BackColor = setting.BackColor ;
			this.ForeColor = setting.ForeColor ;
		}
		
		public override bool Equals(object obj)
		{
			if (obj ==null) return false;
			if (form == null) return false ;
			if (!(obj is FormAndSetting)) return false ;
			return ((FormAndSetting) obj).form.Equals(form);
		}
		
		public override int GetHashCode()
		{
			return form != null ? form.GetHashCode () : base.GetHashCode ();
		}

        
    }
}

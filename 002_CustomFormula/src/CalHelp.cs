using System;

using AxMSScriptControl;

namespace CustomFormula
{
    /// <summary>
    /// Owns the script control that CalcluteNormalExpress runs its expressions in; one
    /// instance is shared by all calculations.
    /// </summary>
    public class CalHelp
    {
        private AxScriptControl m_axScriptControl;

        public CalHelp()
        {
            m_axScriptControl = new AxScriptControl();
            m_axScriptControl.Language = "JScript";
            m_axScriptControl.AllowUI = false;
        }

        public AxScriptControl axScriptControl
        {
            get { return m_axScriptControl; }
        }
    }
}

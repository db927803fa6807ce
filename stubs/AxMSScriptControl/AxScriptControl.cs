// Stand-in for the MSScriptControl ActiveX wrapper AxMSScriptControl.AxScriptControl; it is not
// Microsoft's control. Only the members the program calls are here. The script code is run by
// the Jint JavaScript interpreter (NuGet package Jint), which takes the JScript the program sends.
using System;
using System.ComponentModel;
using Jint;
using Jint.Native;

namespace AxMSScriptControl
{
    public class AxScriptControl : Component
    {
        private Engine engine;
        private string language = "";
        private bool allowUI = true;

        /// <summary>
        /// The script language; only JScript (JavaScript) can be run.
        /// </summary>
        public string Language
        {
            get { return language; }
            set
            {
                // Another language starts a new, empty script engine.
                string lang = value == null ? "" : value;
                if (lang != language)
                    engine = null;
                language = lang;
            }
        }

        /// <summary>
        /// Whether scripts may show UI; the interpreter has no UI functions in any case.
        /// </summary>
        public bool AllowUI
        {
            get { return allowUI; }
            set { allowUI = value; }
        }

        private Engine Engine
        {
            get
            {
                string lang = language.Trim();
                if (!lang.Equals("JScript", StringComparison.OrdinalIgnoreCase)
                    && !lang.Equals("JavaScript", StringComparison.OrdinalIgnoreCase))
                    throw new NotSupportedException("脚本语言不受支持: " + language);
                if (engine == null)
                    engine = new Engine();
                return engine;
            }
        }

        /// <summary>
        /// Adds code to the global script; a function declared again replaces the earlier one.
        /// </summary>
        public void AddCode(string code)
        {
            Engine.Execute(code);
        }

        /// <summary>
        /// Calls the global function procedureName with the given arguments and returns its
        /// result as a .NET value (a number as double).
        /// </summary>
        public object Run(string procedureName, ref object[] parameters)
        {
            Engine e = Engine;
            object[] args = parameters ?? new object[0];
            JsValue result = e.Invoke(procedureName, args);
            return result.ToObject();
        }
    }
}

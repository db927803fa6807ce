// Stand-in for ComponentOne C1Input written for this project (not the vendor's code):
// C1TextBox, a text box with a Value that a grid can host as its cell editor.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;

namespace C1.Win.C1Input
{
    public class C1TextBox : TextBox, ISupportInitialize, C1.Win.IC1EmbeddedEditor
    {
        private object _value;
        private bool _settingText;

        /// <summary>The edited value; setting it shows its text, typing replaces it with the text.</summary>
        public object Value
        {
            get => _value ?? Text;
            set
            {
                _value = value;
                _settingText = true;
                try { Text = value == null || value is DBNull ? "" : value.ToString(); }
                finally { _settingText = false; }
            }
        }

        protected override void OnTextChanged(EventArgs e)
        {
            if (!_settingText) _value = Text;
            base.OnTextChanged(e);
        }

        public void BeginInit() { }
        public void EndInit() { }

        #region IC1EmbeddedEditor

        public virtual void C1EditorInitialize(object value, IDictionary editorAttributes) => Value = value is DBNull ? null : value;
        public virtual object C1EditorGetValue() => Value;
        public virtual void C1EditorSetValue(object value) => Value = value;
        public virtual bool C1EditorValueIsValid() => true;
        public virtual void C1EditorUpdateBounds(Rectangle rc) => Bounds = rc;
        public virtual string C1EditorFormat(object value, string mask) => value == null ? "" : value.ToString();
        public virtual UITypeEditorEditStyle C1EditorGetStyle() => UITypeEditorEditStyle.None;

        public virtual bool C1EditorKeyDownFinishEdit(KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Enter: case Keys.Tab: case Keys.Escape: return true;
                case Keys.Up: case Keys.Down: return !Multiline;
            }
            return false;
        }

        #endregion
    }
}

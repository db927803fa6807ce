// Stand-in for ComponentOne C1Input written for this project (not the vendor's code):
// C1DropDownControl (a text box with a drop-down button) and the DropDownForm it opens.
using System;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;

namespace C1.Win.C1Input
{
    [Flags]
    public enum DropDownControlButtonFlags { DropDown = 2 }

    /// <summary>Text box with a button that opens its <see cref="DropDownForm"/> under it.</summary>
    public class C1DropDownControl : C1TextBox
    {
        private DropDownForm _form;
        private DropDownControlButtonFlags _buttons = DropDownControlButtonFlags.DropDown;
        private readonly Button _button;

        public C1DropDownControl()
        {
            _button = new Button { Text = "▼", Dock = DockStyle.Right, Width = 16, TabStop = false, FlatStyle = FlatStyle.Flat, Cursor = Cursors.Default };
            _button.FlatAppearance.BorderSize = 0;
            _button.Font = new Font(Control.DefaultFont.FontFamily, 6f);
            _button.Click += (s, e) => { if (DroppedDown) CloseDropDown(); else OpenDropDown(); };
            Controls.Add(_button);
        }

        public DropDownForm DropDownForm
        {
            get => _form;
            set
            {
                _form = value;
                if (_form != null) _form.OwnerControl = this;
            }
        }

        public DropDownControlButtonFlags VisibleButtons
        {
            get => _buttons;
            set { _buttons = value; _button.Visible = (value & DropDownControlButtonFlags.DropDown) != 0; }
        }

        private bool DroppedDown => _form != null && _form.Visible;

        /// <summary>Shows the drop-down form below the control (raising its Open event first).</summary>
        private void OpenDropDown()
        {
            if (_form == null || DroppedDown) return;
            _form.OwnerControl = this;
            var p = PointToScreen(new Point(0, Height));
            var screen = Screen.FromControl(this).WorkingArea;
            _form.StartPosition = FormStartPosition.Manual;
            _form.RaiseOpen();
            if (p.Y + _form.Height > screen.Bottom) p.Y = PointToScreen(Point.Empty).Y - _form.Height;
            _form.Location = p;
            var owner = FindForm();
            if (owner != null && _form.Owner == null && owner != _form) _form.Owner = owner;
            _form.Show();
            _form.Activate();
            _form.FocusControl?.Focus();
        }

        private void CloseDropDown() => _form?.CloseDropDown(true);

        protected override bool IsInputKey(Keys keyData)
        {
            if ((keyData & Keys.KeyCode) == Keys.F4 || keyData == (Keys.Alt | Keys.Down)) return true;
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.F4 || (e.Alt && e.KeyCode == Keys.Down))
            {
                OpenDropDown();
                e.Handled = true;
                return;
            }
            base.OnKeyDown(e);
        }

        public override UITypeEditorEditStyle C1EditorGetStyle() => UITypeEditorEditStyle.DropDown;

        public override bool C1EditorKeyDownFinishEdit(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.F4 || (e.Alt && e.KeyCode == Keys.Down)) return false;
            return base.C1EditorKeyDownFinishEdit(e);
        }
    }

    /// <summary>
    /// Borderless form that drops down under a <see cref="C1DropDownControl"/>. Open is raised
    /// before it shows; PostChanges when it closes with the changes kept.
    /// </summary>
    public class DropDownForm : Form
    {
        private bool _closing;

        public DropDownForm()
        {
            FormBorderStyle = FormBorderStyle.None;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            KeyPreview = true;
            ControlBox = false;
        }

        /// <summary>The control the form drops down from.</summary>
        public C1DropDownControl OwnerControl { get; internal set; }

        /// <summary>The control that gets the focus when the form opens.</summary>
        public Control FocusControl { get; set; }

        public event EventHandler Open;
        public event EventHandler PostChanges;

        internal void RaiseOpen() => OnOpen(EventArgs.Empty);
        protected virtual void OnOpen(EventArgs e) => Open?.Invoke(this, e);
        protected virtual void OnPostChanges(EventArgs e) => PostChanges?.Invoke(this, e);

        /// <summary>Hides the form; with <paramref name="doPost"/> PostChanges is raised first.</summary>
        public void CloseDropDown(bool doPost)
        {
            if (_closing || !Visible) return;
            _closing = true;
            try
            {
                if (doPost) OnPostChanges(EventArgs.Empty);
                Hide();
                if (OwnerControl != null && OwnerControl.CanFocus) OwnerControl.Focus();
            }
            finally { _closing = false; }
        }

        protected override void OnDeactivate(EventArgs e)
        {
            base.OnDeactivate(e);
            CloseDropDown(true);
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            // Closing by the user only hides the form, so it can drop down again.
            if (e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                CloseDropDown(true);
            }
            base.OnFormClosing(e);
        }
    }
}

// Stand-in for the Cell ActiveX control (AxCELL50Lib), written for this project; not the vendor's code.
// The small dialogs AxCell opens: a one-line input, cell format, find/replace, sheet order, the print
// preview (pages drawn on screen; printing is a device and is not done) and the page settings.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using CELL50Lib;

namespace AxCELL50Lib
{
	internal static class DialogLayout
	{
		public static Button AddButton(Form f, string text, int x, int y, DialogResult result)
		{
			Button b = new Button();
			b.Text = text;
			b.Bounds = new Rectangle(x, y, 80, 26);
			b.DialogResult = result;
			f.Controls.Add(b);
			return b;
		}

		public static Label AddLabel(Form f, string text, int x, int y, int width)
		{
			Label l = new Label();
			l.Text = text;
			l.AutoSize = false;
			l.Bounds = new Rectangle(x, y + 4, width, 20);
			f.Controls.Add(l);
			return l;
		}

		public static void Setup(Form f, string title, int width, int height)
		{
			f.Text = title;
			f.FormBorderStyle = FormBorderStyle.FixedDialog;
			f.MaximizeBox = false;
			f.MinimizeBox = false;
			f.ShowInTaskbar = false;
			f.StartPosition = FormStartPosition.CenterParent;
			f.ClientSize = new Size(width, height);
		}
	}

	/// <summary>Asks for one line of text.</summary>
	internal sealed class InputForm : Form
	{
		private readonly TextBox _box = new TextBox();

		private InputForm(string title, string prompt, string text)
		{
			DialogLayout.Setup(this, title, 360, 100);
			DialogLayout.AddLabel(this, prompt, 10, 8, 340);
			_box.Bounds = new Rectangle(10, 34, 340, 22);
			_box.Text = text ?? "";
			Controls.Add(_box);
			AcceptButton = DialogLayout.AddButton(this, "确定", 180, 66, DialogResult.OK);
			CancelButton = DialogLayout.AddButton(this, "取消", 270, 66, DialogResult.Cancel);
		}

		/// <summary>The text entered, or null when cancelled.</summary>
		public static string Ask(IWin32Window owner, string title, string prompt, string text)
		{
			using (InputForm f = new InputForm(title, prompt, text))
				return f.ShowDialog(owner) == DialogResult.OK ? f._box.Text : null;
		}
	}

	/// <summary>Edits a copy of a format; ApplyChanges puts only the changed parts on another format.</summary>
	internal sealed class CellFormatForm : Form
	{
		private readonly CllFormat _before;
		private readonly CllFormat _edit;
		private readonly Label _fontLabel;
		private readonly ComboBox _hAlign = new ComboBox();
		private readonly ComboBox _vAlign = new ComboBox();
		private readonly CheckBox _wrap = new CheckBox();
		private readonly NumericUpDown _digits = new NumericUpDown();
		private readonly ComboBox _border = new ComboBox();
		private bool _borderChanged;

		private static readonly CllAlign[] HValues = { CllAlign.General, CllAlign.Left, CllAlign.Center, CllAlign.Right };
		private static readonly CllAlign[] VValues = { CllAlign.Top, CllAlign.Middle, CllAlign.Bottom };

		public CellFormatForm(CllFormat format)
		{
			_before = format.Clone();
			_edit = format.Clone();
			DialogLayout.Setup(this, "单元格格式", 380, 270);

			DialogLayout.AddLabel(this, "字体:", 10, 10, 80);
			_fontLabel = DialogLayout.AddLabel(this, "", 90, 10, 190);
			Button font = DialogLayout.AddButton(this, "字体...", 290, 10, DialogResult.None);
			font.Click += delegate { ChooseFont(); };

			DialogLayout.AddLabel(this, "水平对齐:", 10, 44, 80);
			_hAlign.DropDownStyle = ComboBoxStyle.DropDownList;
			_hAlign.Items.AddRange(new object[] { "常规", "左对齐", "居中", "右对齐" });
			_hAlign.Bounds = new Rectangle(90, 44, 120, 22);
			_hAlign.SelectedIndex = Math.Max(0, Array.IndexOf(HValues, format.HorizontalAlign));
			Controls.Add(_hAlign);

			DialogLayout.AddLabel(this, "垂直对齐:", 10, 76, 80);
			_vAlign.DropDownStyle = ComboBoxStyle.DropDownList;
			_vAlign.Items.AddRange(new object[] { "靠上", "居中", "靠下" });
			_vAlign.Bounds = new Rectangle(90, 76, 120, 22);
			int v = Array.IndexOf(VValues, format.VerticalAlign);
			_vAlign.SelectedIndex = v < 0 ? 1 : v;
			Controls.Add(_vAlign);

			_wrap.Text = "自动换行";
			_wrap.Bounds = new Rectangle(230, 44, 120, 22);
			_wrap.Checked = format.Wrap;
			Controls.Add(_wrap);

			DialogLayout.AddLabel(this, "小数位数:", 10, 108, 80);
			_digits.Minimum = -1;
			_digits.Maximum = 10;
			_digits.Value = Math.Max(-1, Math.Min(10, format.Digits));
			_digits.Bounds = new Rectangle(90, 108, 60, 22);
			Controls.Add(_digits);
			DialogLayout.AddLabel(this, "(-1 为常规)", 155, 108, 100);

			DialogLayout.AddLabel(this, "边框:", 10, 140, 80);
			_border.DropDownStyle = ComboBoxStyle.DropDownList;
			_border.Items.AddRange(new object[] { "无", "细线", "粗线", "虚线" });
			_border.Bounds = new Rectangle(90, 140, 120, 22);
			_border.SelectedIndex = (int)format.Left >= 0 && (int)format.Left < 4 ? (int)format.Left : 0;
			_border.SelectedIndexChanged += delegate { _borderChanged = true; };
			Controls.Add(_border);

			Button fore = DialogLayout.AddButton(this, "文字颜色...", 10, 176, DialogResult.None);
			fore.Click += delegate { _edit.ForeColor = ChooseColor(_edit.ForeColor); };
			Button back = DialogLayout.AddButton(this, "背景颜色...", 100, 176, DialogResult.None);
			back.Click += delegate { _edit.BackColor = ChooseColor(_edit.BackColor); };
			Button noBack = DialogLayout.AddButton(this, "无背景", 190, 176, DialogResult.None);
			noBack.Click += delegate { _edit.BackColor = -1; };

			AcceptButton = DialogLayout.AddButton(this, "确定", 190, 230, DialogResult.OK);
			CancelButton = DialogLayout.AddButton(this, "取消", 280, 230, DialogResult.Cancel);
			ShowFont();
		}

		private void ShowFont()
		{
			_fontLabel.Text = _edit.FontName + " " + _edit.FontSize + (_edit.Bold ? " 粗体" : "") + (_edit.Italic ? " 斜体" : "");
		}

		private void ChooseFont()
		{
			using (FontDialog d = new FontDialog())
			{
				d.Font = SheetPainter.GetFont(_edit);
				if (d.ShowDialog(this) != DialogResult.OK)
					return;
				_edit.FontName = d.Font.Name;
				_edit.FontSize = d.Font.SizeInPoints;
				_edit.Bold = d.Font.Bold;
				_edit.Italic = d.Font.Italic;
				_edit.Underline = d.Font.Underline;
				ShowFont();
			}
		}

		private int ChooseColor(int current)
		{
			using (ColorDialog d = new ColorDialog())
			{
				d.Color = SheetPainter.ToColor(current, Color.Black);
				if (d.ShowDialog(this) != DialogResult.OK)
					return current;
				return (d.Color.R << 16) | (d.Color.G << 8) | d.Color.B;
			}
		}

		/// <summary>Puts what the dialog changed on the given format.</summary>
		public void ApplyChanges(CllFormat f)
		{
			int h = (int)HValues[Math.Max(0, _hAlign.SelectedIndex)];
			int v = (int)VValues[Math.Max(0, _vAlign.SelectedIndex)];
			if (h != (int)_before.HorizontalAlign)
				f.Align = (f.Align & (int)CllAlign.VerticalMask) | h;
			if (v != (int)_before.VerticalAlign && !(_before.VerticalAlign == CllAlign.General && v == (int)CllAlign.Middle))
				f.Align = (f.Align & (int)CllAlign.HorizontalMask) | v;
			if (_wrap.Checked != _before.Wrap) f.Wrap = _wrap.Checked;
			if ((int)_digits.Value != _before.Digits) f.Digits = (int)_digits.Value;
			if (_edit.FontName != _before.FontName) f.FontName = _edit.FontName;
			if (_edit.FontSize != _before.FontSize) f.FontSize = _edit.FontSize;
			if (_edit.Bold != _before.Bold) f.Bold = _edit.Bold;
			if (_edit.Italic != _before.Italic) f.Italic = _edit.Italic;
			if (_edit.Underline != _before.Underline) f.Underline = _edit.Underline;
			if (_edit.ForeColor != _before.ForeColor) f.ForeColor = _edit.ForeColor;
			if (_edit.BackColor != _before.BackColor) f.BackColor = _edit.BackColor;
			if (_borderChanged)
				f.Left = f.Top = f.Right = f.Bottom = (CllBorder)Math.Max(0, _border.SelectedIndex);
		}
	}

	/// <summary>Find (and replace when a replace text is given) over the current sheet.</summary>
	internal sealed class FindForm : Form
	{
		private readonly AxCell _cell;
		private readonly TextBox _find = new TextBox();
		private readonly TextBox _replace = new TextBox();
		private readonly CheckBox _case = new CheckBox();
		private readonly Label _status;

		public FindForm(AxCell cell, string find, string replace)
		{
			_cell = cell;
			bool withReplace = replace != null;
			DialogLayout.Setup(this, withReplace ? "替换" : "查找", 400, withReplace ? 150 : 120);
			DialogLayout.AddLabel(this, "查找内容:", 10, 10, 80);
			_find.Bounds = new Rectangle(90, 10, 200, 22);
			_find.Text = find ?? "";
			Controls.Add(_find);
			int y = 42;
			if (withReplace)
			{
				DialogLayout.AddLabel(this, "替换为:", 10, y, 80);
				_replace.Bounds = new Rectangle(90, y, 200, 22);
				_replace.Text = replace;
				Controls.Add(_replace);
				y += 32;
			}
			_case.Text = "区分大小写";
			_case.Bounds = new Rectangle(90, y, 120, 22);
			Controls.Add(_case);
			_status = DialogLayout.AddLabel(this, "", 10, y + 26, 280);

			Button next = DialogLayout.AddButton(this, "查找下一个", 305, 10, DialogResult.None);
			next.Click += delegate { _status.Text = _cell.FindNext(_find.Text, _case.Checked) ? "" : "找不到 \"" + _find.Text + "\""; };
			AcceptButton = next;
			int by = 42;
			if (withReplace)
			{
				Button one = DialogLayout.AddButton(this, "替换", 305, by, DialogResult.None);
				one.Click += delegate { _status.Text = _cell.ReplaceCurrent(_find.Text, _replace.Text, _case.Checked) ? "" : "找不到 \"" + _find.Text + "\""; };
				by += 32;
				Button all = DialogLayout.AddButton(this, "全部替换", 305, by, DialogResult.None);
				all.Click += delegate { _status.Text = "替换了 " + _cell.ReplaceAll(_find.Text, _replace.Text, _case.Checked) + " 处"; };
				by += 32;
			}
			CancelButton = DialogLayout.AddButton(this, "关闭", 305, by, DialogResult.Cancel);
		}
	}

	/// <summary>Puts the sheets in another order.</summary>
	internal sealed class SheetOrderForm : Form
	{
		private readonly ListBox _list = new ListBox();
		private readonly List<int> _order = new List<int>();
		private readonly List<string> _labels;

		public SheetOrderForm(List<string> labels)
		{
			_labels = labels;
			for (int i = 0; i < labels.Count; i++)
				_order.Add(i);
			DialogLayout.Setup(this, "表页排序", 320, 260);
			_list.Bounds = new Rectangle(10, 10, 200, 240);
			Controls.Add(_list);
			Button up = DialogLayout.AddButton(this, "上移", 225, 10, DialogResult.None);
			up.Click += delegate { Move(-1); };
			Button down = DialogLayout.AddButton(this, "下移", 225, 42, DialogResult.None);
			down.Click += delegate { Move(1); };
			AcceptButton = DialogLayout.AddButton(this, "确定", 225, 190, DialogResult.OK);
			CancelButton = DialogLayout.AddButton(this, "取消", 225, 222, DialogResult.Cancel);
			Fill(0);
		}

		/// <summary>The old index of each sheet in its new place.</summary>
		public List<int> Order
		{
			get { return _order; }
		}

		private void Fill(int selected)
		{
			_list.Items.Clear();
			foreach (int i in _order)
				_list.Items.Add(_labels[i]);
			if (_list.Items.Count > 0)
				_list.SelectedIndex = Math.Max(0, Math.Min(selected, _list.Items.Count - 1));
		}

		private void Move(int step)
		{
			int i = _list.SelectedIndex;
			int j = i + step;
			if (i < 0 || j < 0 || j >= _order.Count)
				return;
			int t = _order[i];
			_order[i] = _order[j];
			_order[j] = t;
			Fill(j);
		}
	}

	/// <summary>Print preview: the pages of a sheet drawn on screen, one at a time. Printing is a
	/// device; this stand-in sends nothing to a printer.</summary>
	internal sealed class PreviewForm : Form
	{
		private readonly CllSheet _sheet;
		private readonly List<PrintPage> _pages;
		private readonly PictureBox _picture = new PictureBox();
		private readonly Label _status;
		private int _page;

		public PreviewForm(CllSheet sheet)
		{
			_sheet = sheet;
			_pages = PageLayout.Paginate(sheet);
			Text = "打印预览 - " + sheet.Label;
			StartPosition = FormStartPosition.CenterScreen;
			ShowInTaskbar = false;
			ClientSize = new Size(860, 700);
			Panel top = new Panel();
			top.Dock = DockStyle.Top;
			top.Height = 36;
			Controls.Add(top);
			Panel view = new Panel();
			view.Dock = DockStyle.Fill;
			view.AutoScroll = true;
			view.BackColor = Color.Gray;
			_picture.SizeMode = PictureBoxSizeMode.AutoSize;
			_picture.Location = new Point(10, 10);
			view.Controls.Add(_picture);
			Controls.Add(view);
			view.BringToFront();

			Button prev = new Button();
			prev.Text = "上一页";
			prev.Bounds = new Rectangle(6, 5, 80, 26);
			prev.Click += delegate { Show(_page - 1); };
			Button next = new Button();
			next.Text = "下一页";
			next.Bounds = new Rectangle(92, 5, 80, 26);
			next.Click += delegate { Show(_page + 1); };
			Button close = new Button();
			close.Text = "关闭";
			close.Bounds = new Rectangle(178, 5, 80, 26);
			close.DialogResult = DialogResult.Cancel;
			_status = new Label();
			_status.Bounds = new Rectangle(270, 10, 200, 20);
			top.Controls.AddRange(new Control[] { prev, next, close, _status });
			CancelButton = close;
			Show(0);
		}

		private void Show(int page)
		{
			if (_pages.Count == 0)
			{
				_status.Text = "没有可打印的内容";
				return;
			}
			_page = Math.Max(0, Math.Min(page, _pages.Count - 1));
			Image old = _picture.Image;
			_picture.Image = PageLayout.Render(_sheet, _pages[_page]);
			if (old != null)
				old.Dispose();
			_status.Text = "第 " + (_page + 1) + " 页 / 共 " + _pages.Count + " 页";
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && _picture.Image != null)
				_picture.Image.Dispose();
			base.Dispose(disposing);
		}
	}

	/// <summary>Page settings of a sheet: paper, orientation and margins (stand-in for the printer's
	/// page setup).</summary>
	internal sealed class PageSetupForm : Form
	{
		private readonly CllPage _page;
		private readonly ComboBox _paper = new ComboBox();
		private readonly RadioButton _portrait = new RadioButton();
		private readonly RadioButton _landscape = new RadioButton();
		private readonly NumericUpDown[] _margins = new NumericUpDown[4];

		public PageSetupForm(CllPage page)
		{
			_page = page.Clone();
			DialogLayout.Setup(this, "页面设置", 330, 230);
			DialogLayout.AddLabel(this, "纸张:", 10, 10, 70);
			_paper.DropDownStyle = ComboBoxStyle.DropDownList;
			_paper.Items.AddRange(new object[] { "A4", "A3", "B5", "Letter" });
			_paper.Bounds = new Rectangle(80, 10, 100, 22);
			int i = _paper.Items.IndexOf(_page.Paper);
			_paper.SelectedIndex = i < 0 ? 0 : i;
			Controls.Add(_paper);
			_portrait.Text = "纵向";
			_portrait.Bounds = new Rectangle(80, 40, 70, 22);
			_landscape.Text = "横向";
			_landscape.Bounds = new Rectangle(160, 40, 70, 22);
			_portrait.Checked = !_page.Landscape;
			_landscape.Checked = _page.Landscape;
			Controls.Add(_portrait);
			Controls.Add(_landscape);
			string[] names = { "左边距(mm):", "上边距(mm):", "右边距(mm):", "下边距(mm):" };
			int[] values = { _page.MarginLeft, _page.MarginTop, _page.MarginRight, _page.MarginBottom };
			for (int k = 0; k < 4; k++)
			{
				DialogLayout.AddLabel(this, names[k], 10 + (k % 2) * 160, 74 + (k / 2) * 32, 80);
				NumericUpDown n = new NumericUpDown();
				n.Minimum = 0;
				n.Maximum = 100;
				n.Value = Math.Max(0, Math.Min(100, values[k]));
				n.Bounds = new Rectangle(90 + (k % 2) * 160, 74 + (k / 2) * 32, 60, 22);
				_margins[k] = n;
				Controls.Add(n);
			}
			AcceptButton = DialogLayout.AddButton(this, "确定", 140, 190, DialogResult.OK);
			CancelButton = DialogLayout.AddButton(this, "取消", 230, 190, DialogResult.Cancel);
		}

		public CllPage Result
		{
			get
			{
				CllPage p = _page.Clone();
				p.Paper = (string)_paper.SelectedItem;
				p.Landscape = _landscape.Checked;
				p.MarginLeft = (int)_margins[0].Value;
				p.MarginTop = (int)_margins[1].Value;
				p.MarginRight = (int)_margins[2].Value;
				p.MarginBottom = (int)_margins[3].Value;
				return p;
			}
		}
	}
}

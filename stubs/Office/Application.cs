// Stand-ins for the Word and Excel host programs, not Microsoft's: Word.Application and
// Excel.Application, the classes that VbLibrary's OpenOffice makes with CreateObject("Word.Application")
// and CreateObject("Excel.Application") (without COM the Visual Basic run-time makes the class of the
// program whose full name fits). Only the members OpenOffice calls: Visible shows the program's
// window, Documents.Add and Workbooks.Add open a new, empty file in it, named as the program names it.
using System.Windows.Forms;

namespace Office
{
	public class HostProgram
	{
		private readonly Form window = new Form();

		protected HostProgram(string program, string newFileName)
		{
			window.Text = program;
			Files = new NewFiles(window, program, newFileName);
		}

		public bool Visible
		{
			get { return window.Visible; }
			set { window.Visible = value; }
		}

		protected NewFiles Files { get; private set; }
	}

	public class NewFiles
	{
		private readonly Form window;
		private readonly string program;
		private readonly string newFileName;
		private int count;

		internal NewFiles(Form window, string program, string newFileName)
		{
			this.window = window;
			this.program = program;
			this.newFileName = newFileName;
		}

		// The window shows the name of the new file, as "文档1 - Word".
		public void Add()
		{
			count++;
			window.Text = newFileName + count + " - " + program;
		}
	}
}

namespace Word
{
	public class Application : Office.HostProgram
	{
		public Application() : base("Word", "文档")
		{
		}

		public Office.NewFiles Documents
		{
			get { return Files; }
		}
	}
}

namespace Excel
{
	public class Application : Office.HostProgram
	{
		public Application() : base("Excel", "工作簿")
		{
		}

		public Office.NewFiles Workbooks
		{
			get { return Files; }
		}
	}
}

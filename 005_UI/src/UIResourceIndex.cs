/*
 * Gives each image in UIResource.ImageList a named index, so controls can pick an image by
 * constant instead of by position. Each value is the position of the matching entry in
 * UIResource.ImgName, running from 0 to 87 with no gaps. A constant's name need not match its
 * resource name, as with _Word for 00Word or Install for install.gif, because the two lists are
 * linked only by these numbers.
 */
using System.Resources;
using System.Windows.Forms;

namespace UI
{
    public class UIResourceIndex
	{
		/// <summary>
		/// Inserting or removing a name anywhere except the end of ImgName shifts every later
		/// image, so each constant from that point on must move by one. For example, inserting a
		/// name before Save.bmp puts Save at 57, SaveAs at 58, and so on up to 综合流量 at 88.
		/// </summary>
		public static int Assort = 0;
		public static int Chapter = 1;
		public static int ComputeAll = 2;
		public static int ComputeOne = 3;
		public static int Copy = 4;
		public static int Delete = 5;
		public static int DeleteNode = 6;
		public static int DlgTital = 7;
		public static int DragLock = 8;
		public static int EditCell = 9;
		public static int EditGG = 10;
		public static int Excel = 11;
		public static int Exit = 12;
		public static int ExportToFile = 13;
		public static int Fee = 14;
		public static int FetchFee = 15;
		public static int Filter = 16;
		public static int Hand = 17;
		public static int help = 18;
		public static int ImportFromFile = 19;
		public static int ImportFromOther = 20;
		public static int ImportRation = 21;
		public static int Insert = 22;
		public static int InsertSlib = 23;
		public static int InsertSlib_First = 24;
		public static int InsertSub = 25;
		public static int InsertSub_First = 26;
		public static int ItemProperty = 27;
		public static int Kiyun1 = 28;
		public static int KiYun2 = 29;
		public static int List = 30;
		public static int Lock = 31;
		public static int Log = 32;
		public static int Machine = 33;
		public static int MachTreeId = 34;
		public static int Manual = 35;
		public static int ManualNew = 36;
		public static int MatchFee = 37;
		public static int Material = 38;
		public static int MoveDown = 39;
		public static int MoveLeft = 40;
		public static int MoveRight = 41;
		public static int MoveUp = 42;
		public static int New = 43;
		public static int NewRation = 44;
		public static int OneNum = 45;
		public static int Open = 46;
		public static int OpenCell = 47;
		public static int Option = 48;
		public static int PageSetup = 49;
		public static int Paste = 50;
		public static int Preview = 51;
		public static int RedDownTh = 52;
		public static int Refresh = 53;
		public static int Replace = 54;
		public static int ReportOption = 55;
		public static int Save = 56;
		public static int SaveAs = 57;
		public static int Semi = 58;
		public static int ShowHideLeft = 59;
		public static int Sum = 60;
		public static int test = 61;
		public static int Tree = 62;
		public static int UnSort = 63;
		public static int zz_icon000 = 64;
		public static int zz_icon3 = 65;
		public static int zz_icon5 = 66;
		public static int zz_icon6 = 67;
		public static int zz_icon7 = 68;
		public static int zz_icon8 = 69;
		/// <summary>
		/// This maps to zz-icon2.ico, spelled with a hyphen. It comes after zz_icon8 because that
		/// is its place in ImgName, not because of the number in its name.
		/// </summary>
		public static int zz_icon2 = 70;
        public static int downarrow = 71;
        public static int uparrow = 72;
        public static int Question = 73;
        public static int Install = 74;
 		public static int Drive = 75;
		public static int _Word = 76;
		public static int _Excel = 77;
		public static int _Cal = 78;
        public static int PageBasePrice = 79;
        /// <summary>
        /// ImgName stores this entry as " PageGs01" with a leading space, and the trimmed lookup
        /// still loads it at position 80.
        /// </summary>
        public static int PageGs01 = 80;
        public static int PagePeopleMove = 81;
        public static int PagePrice = 82;
        public static int PageProperty = 83;
        public static int PageSum = 84;
        public static int PageReport = 85;
        /// <summary>
        /// Highest index is 87 (综合流量), so ImgName must hold at least 88 names; a shorter list makes
        /// the last indexes point past the end of the image list.
        /// </summary>
        public static int help00 = 86;
        public static int 综合流量 = 87;
    }
}

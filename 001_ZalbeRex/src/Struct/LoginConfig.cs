/*
 * Keeps login window options, auto-login and server settings as public fields, plus a list of
 * recent servers and an array of recent user names that AddRecentUsers maintains.
 */
using System;
using System.Collections;

namespace ZalbeRex.Struct
{
	public class LoginConfig
	{
		public bool m_ShowTitle = true ;
		public bool m_ShowTool = true ;
		public bool m_showStatus = true ;

        public bool m_showLeft = false;

        public bool m_AutoOpenPrj = false;

        public bool m_AutoLogin = false;
        public string m_DefaultUser="";
        public string m_DefaultPass="";

        public string m_SqlServName="";
        public string m_SqlServPass="";
        public string m_SqlServUser="";

		public readonly int MIN_HEIGHT = 140 ;
		public readonly int MAX_HEIGHT = 310 ;

		public bool m_SoftS = true ;

		public string[] m_RecentUsers = new string[10] ;
		public int NextAddIdex = 0 ;
		public ArrayList m_RecentServers = new ArrayList() ;		

		public LoginConfig()
		{
		}

		public void AddRecentUsers(string user)
		{
			if (user==null) return ;
			if (user.Trim().Length==0) return ;

			// A name already present, compared after trimming, moves to index 0 and the entries
			// before it shift down one. A new name grows the array by one and is stored trimmed at
			// NextAddIdex, which wraps from 9 to 0. On a fresh config, "bob" lands at index 0 and
			// the length becomes 11.
			for (int i=0; i<m_RecentUsers.Length;i++) if (user.Trim().Equals(m_RecentUsers[i]))
			{
				string t = user ;
				
				for (int j=i;j>0;j--) m_RecentUsers[j]=m_RecentUsers[j-1] ;				

				m_RecentUsers[0] = user ;

				return ;
			}

			string[] newList = m_RecentUsers ;

			this.m_RecentUsers = new string[m_RecentUsers.Length+1] ;
			
			newList.CopyTo(m_RecentUsers,0);		
			
			m_RecentUsers[NextAddIdex] = user.Trim();	

			NextAddIdex++;
			
			NextAddIdex %= 10;

		}
	}
}

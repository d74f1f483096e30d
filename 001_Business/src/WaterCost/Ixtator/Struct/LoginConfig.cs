/*
 * Stores login options, default credentials, SQL Server settings, height limits and up to ten
 * recent user names. AddRecentUsers skips null or blank names and moves a name that is already
 * listed to the front. Otherwise it writes the trimmed name at a rotating slot.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using C1 .Win .C1FlexGrid ;
using C1 .Win .C1FlexGrid .Util ;
using System.Runtime.CompilerServices ;
using WaterCost.Ixtator;
using WaterCost.Ixtator.Struct;


namespace WaterCost.Ixtator.Struct
{
	/// <summary>
	/// 登录配置
	/// </summary>
	public class LoginConfig
	{
		public bool m_AutoOpenPrj = false;
		public bool m_AutoLogin = false;
		public string m_DefaultUser= "";
		public string m_DefaultPass= "";
		public string m_SqlServName= "";
		public string m_SqlServPass= "";
		public string m_SqlServUser= "";
		public readonly int MIN_HEIGHT = 140;
		public readonly int MAX_HEIGHT = 310 ;
		public string[] m_RecentUsers= new string[10] ;
		public int NextAddIdex=0 ;
		public ArrayList m_RecentServers = new ArrayList();
		public LoginConfig()
		{


		}
		public void AddRecentUsers(string user)
		{
			if( user == null ) return ;
			if( user.Trim().Length == 0 ) return ;
			
			for( int i = 0 ; i < this.m_RecentUsers.Length ; i ++ )
			{
				if( user.Trim().Equals( this.m_RecentUsers[i]) )
				{
					// Entries 0 to i-1 move down one slot and overwrite the match at i, so the
					// name ends up only at index 0.
					for( int n = i ; n > 0 ; n -- )
						this.m_RecentUsers[n] = this.m_RecentUsers[n - 1] ;
					this.m_RecentUsers[0] = user ;
				
					return ;
				}
			}
			
			this.m_RecentUsers[this.NextAddIdex] = user.Trim() ;
			this.NextAddIdex ++ ;
			// Wraps after slot 9 (9 + 1 = 10, and 10 % 10 = 0), so slot 0 is overwritten next.
			this.NextAddIdex = this.NextAddIdex % 10 ;
			
		}
	}
}

using System;

using System.Collections.Generic;
using System.DirectoryServices.AccountManagement;
using System.Linq;

namespace SELVOLIO.SA.Core
{
	public class WindowsAccountHelper
	{		
		#region 'Add'
		public static void AddUserToGroup(PrincipalContext context, UserPrincipal user, string groupName)
		{
			using (var group = GroupPrincipal.FindByIdentity(context, groupName))
			{
				// Members.Contains keeps the group from being saved again when the user is already
				// a member. A missing group is skipped silently.
				if (group != null && !group.Members.Contains(user))
				{
					group.Members.Add(user);
					group.Save();
				}
			}
		}
		#endregion

		#region 'Delete'
		public static void DeleteUser(PrincipalContext context, string userName)
		{
			if (context == null)
				context = GetDefaultContext();

			// When the name matches more than one account, FindUser returns null, so nothing is
			// deleted.
			var user = FindUser(context, userName);
			if (user != null)
			{
				// The UserPrincipal is not disposed here.
				user.Delete();
			}
		}
		#endregion

		#region 'Exists'
		public static bool ExistsUser(PrincipalContext context, string userName)
		{
			bool result = false;

			try
			{
				using (var user = UserPrincipal.FindByIdentity(context, userName))
				{
					result = (user != null);
				}
			}
			catch (MultipleMatchesException)
			{
				result = true;
			}

			return result;
		}
		#endregion
	       
		#region "Find User"
		private static UserPrincipal FindUser(PrincipalContext context, string userName)
		{
			UserPrincipal result = null;

			try
			{
				result = UserPrincipal.FindByIdentity(context, userName);
			}
			catch (MultipleMatchesException)
			{ 
				
			}

			return result;
		}
		#endregion

		#region "Contexts"
		/// <summary>
		/// Uspoređuje samo sa Windows accountima
		/// </summary>
		/// <returns></returns>
		public static PrincipalContext GetDefaultContext()
		{
			// A Machine context with a null name means the local computer's SAM. Domain accounts
			// are not found through it.
			return new PrincipalContext(ContextType.Machine, null);
		}


		public static PrincipalContext GetDomainContext(string domain)
		{
			return new PrincipalContext(ContextType.Domain, domain);
		}		
		#endregion
		
		#region "Groups"
		public static List<string> GetGroups()
		{
			var result = new List<string>();

			// The context and searcher are not disposed. The result is a list of formatted text
			// lines, one per local group, not group objects.
			var context = new PrincipalContext(ContextType.Machine);
			var qbe = new GroupPrincipal(context);

			var searcher = new PrincipalSearcher(qbe);

			foreach (var p in searcher.FindAll())
			{
				var group = p as GroupPrincipal;
				if (group != null)
				{
					result.Add(string.Format("Name:'{0}' SamAccountName:'{1}' DisplayName:'{2}'", group.Name, group.SamAccountName, group.DisplayName));
				}
			}

			return result;
		}
		#endregion
		

		#region "Security"
		public static bool IsValidUser(string domain, string userName, string password)
		{
			bool result = false;

			using (var context = GetDomainContext(domain))
			{
				result = IsValidUser(context, userName, password);
			}

			return result;
		}
		

		/// <summary>
		/// Uspoređuje samo sa Windows accountima
		/// </summary>
		/// <param name="userName">isMoguce u formatu 'Domain\User'</param>
		/// <param name="password"></param>
		/// <returns></returns>
		public static bool IsValidUser(string userName, string password)
		{
			bool result = false;

			using (var context = new PrincipalContext(ContextType.Machine, null))
			{
				result = IsValidUser(context, userName, password);
			}

			return result;
		}


		/// <summary>
		/// Sa PrincipalContext.ValidateCredentials je isMoguce provjeriti user i kada se
		/// nalaze u nekoj od AD domena (PrincipalContext.ValidateCredentials(String, String, ContextOptions)).
		/// </summary>
		/// <param name="context"></param>
		/// <param name="userName"></param>
		/// <param name="password"></param>
		/// <returns></returns>		
		public static bool IsValidUser(PrincipalContext context, string userName, string password)
		{
			// ValidateCredentials throws on a null context. Which account stores it checks depends
			// entirely on the context's type.
			var result = context.ValidateCredentials(userName, password);
			return result;
		}
		#endregion
		

		#region "Helpers"
		/// <summary>
		/// Izvodi domenu i userName iz accounta koji je u formatu 'Domain\User'
		/// Ako je account null, onda vraca "" za oba parameta
		/// Ako account ne sadrzi oznaku domene '\' onda se za user vraca account a za domain "."
		/// </summary>
		/// <param name="account"></param>
		/// <param name="domain"></param>
		/// <param name="userName"></param>
		/// <returns></returns>
		public static bool TryParseAccount(string account, out string domain, out string userName)
		{
			bool result = false;

			domain = "";
			userName = "";

			try {
				domain = StringHelper.ExtractString(account, "", "\\");
				userName = StringHelper.ExtractString(account, @"\", "");

				// An account without a backslash leaves both parts empty, so the whole account
				// becomes the user name. A null account becomes "".
				if (string.IsNullOrEmpty(domain) && string.IsNullOrEmpty(userName)) {
					userName = account ?? "";
				}

				if (string.IsNullOrEmpty(domain) && !string.IsNullOrEmpty(userName)) {
					// "." stands for the local machine when no domain is given.
					domain = ".";
				}

				result = true;
			}
			catch {
			} 

			return result;
		}
		#endregion
	}
}

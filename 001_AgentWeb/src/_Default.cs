/*
 * Serves the main print-job page. Each request writes the mobile page header, opens a database
 * connection in pdb for the rest of the request, and then either sends a print request or
 * dispatches on the action query value. The user comes from Windows authentication when present,
 * and otherwise from the session or from a username and account ID login checked against
 * DirUserInfo. The job views list the user's rows from the print files table, let the owner or an
 * admin cancel pending jobs, and offer a printer form that posts back with cmdPrint. DotWeb is a
 * small chained HTML writer used for the login form.
 */
using System;
using System.Web;
using System.Security.Principal;
using System.Collections.Generic;

using PSVCore;
using PSVCore.Printing;
using PSVCore.PSVAgent;

namespace AgentWeb
{
	public partial class _Default : PageBase
	{
		protected void Page_Load(object sender, EventArgs e)
		{
			// Everything runs inside TryCatch, so any exception is logged and shown as the generic
			// error, and the closing tags are then not written.
			TryCatch(delegate {

				string windowsUsername = GetWindowsUsername();
				// The navbar is shown only to Windows-authenticated users.
				string action = wHeaderJqm("AuPrint", !string.IsNullOrEmpty(windowsUsername));

				// A print post is handled before the action dispatch, so no job list comes with
				// it. pdb is assigned by the using statement and disposed when the branch ends, so
				// every database helper must run inside one of these blocks.
				if (HasQuery("cmdPrint")) {
					using (pdb = EditionOption.NewPsvDatabase()) {
						DoPrint();
					}
				}
				else {
					using (pdb = EditionOption.NewPsvDatabase()) {
						ProcessPage(action);
					}
				}

				Write("</body></html>");
			});
		}

		/// <summary>
		/// The status, users and info actions need no login. Every other action goes through
		/// GetLoginUsername, which may itself write a login result or an error.
		/// </summary>
		private void ProcessPage(string action) {
			if (action == "status") { ShowServiceStatus(); return; }
			if (action == "users") { wUsers(); return; }
			if (action == "info") { wInfo(); return; }

			string[] printers = null;
			Dictionary<string, string> dAddress2Model = new Dictionary<string, string>();

			string username = GetLoginUsername();

			if (username != null) {
				if (action == "cancel") {
					string idq = Query("id");
					int id;

					// A job is cancelled only when the id is a valid integer and the user is an
					// admin or owns the row with that id; otherwise the request is ignored without
					// a message.
					if (!string.IsNullOrEmpty(idq) && int.TryParse(idq, out id) && (IsUserAdmin(username) || IsUserJob(id, username))) {
						WriteFlush("canceling job: " + id);
						PrintFilesDb.CancelPrintFile(id);
					}
				}

				string du = username;

				bool isUserAdmin = IsUserAdmin(username);

				// Only admins can view another user's jobs through the diruser value; for everyone
				// else du stays their own name.
				if (isUserAdmin && HasQuery("diruser")) du = Query("diruser");

				// Print links and the print form are offered only when the viewed user matches the
				// logged-in user, compared case-insensitively.
				ShowPrintJobs(du, action, string.Compare(du, username, true) == 0);

				if (action == "newFiles" && string.Compare(username, du, true) == 0) ShowPrintForm(username);
			}
			else {
				// Shows the login form when no user could be determined.
				ShowLoginForm(printers, username);
			}
		}

		/// <summary>
		/// SP_Admins is a comma-separated list compared case-insensitively without trimming. With
		/// "alice,bob" the user "Bob" is an admin, but with "alice, bob" only " bob" would match.
		/// </summary>
		private bool IsUserAdmin(string username)
		{
			var spAdmins = PSVAgentConfig.Local.SP_Admins;

			foreach (var sa in spAdmins.Split(',')) if (string.Compare(sa, username, true) == 0) return true;

			return false;
		}

		/// <summary>
		/// True when a print file row has this id and belongs to username, which limits
		/// cancellation to the job's owner.
		/// </summary>
		private bool IsUserJob(int id, string username)
		{
			pdb.DotSql.Select.Fld("Id").From.Tbl(PrintFilesDb.PrintFilesTable.name).Where.Fld("Id").EQ.Int(id).And.Fld("UserName").EQ.Val(username).GetReader();
			return pdb.Read();
		}

		/// <summary>
		/// Each address entry is split at commas; the first part becomes the option value and the
		/// whole entry is the label, so "addr1,ModelA" posts address=addr1. If the IPC call throws,
		/// the form is not written and a notice plus the generic error is shown instead.
		/// </summary>
		private void ShowPrintForm(string username)
		{
			try {
				string[] addresses = CallGetPrintersIpc();

				Write("<form action=default.aspx method=post data-ajax='false'>");

				Write("<input type=hidden name=username value='" + username + "'>");

				Write("<table><tr><td>Printer:</td><td><select name=address data-inline='true'>");
				string addr;
				foreach (string item in addresses) {
					addr = item.Split(',')[0];
					Write("<option value=" + addr + ">" + item + "</option>");
				}
				Write("</select></td><td>");

				Write("<input type=submit name=cmdPrint value=Print>");
				Write("</td></tr></table></form>");			
			} catch (Exception ex) {
				PSVCore.TraceUtil.LogError(ex);
				Write("<p>Print service is currently not available</p>");
				wError(ex);
			}

		}

		/// <summary>
		/// Needs a logged-in user; without one, nothing is sent and only what GetLoginUsername
		/// wrote appears.
		/// </summary>
		private void DoPrint() {
			string username = GetLoginUsername();
			if (string.IsNullOrEmpty(username)) return;
			string address = Query("address");
			CallIpcPrint(username, address);
		}

		/// <summary>
		/// printers is read as alternating pairs of value and label. For 5 entries the loop runs at
		/// i = 0 and i = 2, and the fifth entry is ignored.
		/// </summary>
		private void ShowLoginForm(string[] printers, string username)
		{
			DotWeb w = DotWeb.Response.h3("Login").form("default.aspx").table();
			
			if (printers != null) {
				w.Write("<tr><td>Printer:</td><td><select name=address data-inline='true'>");
				for (int i=0; i<printers.Length-1; i+=2) {
					w.Write("<option value='" + printers[i] + "'>" + printers[i] + " @ " + printers[i+1] + "</option>");
				}
				w.Write("</select></tr>");
			}

			w.trInput("Username:", "text", "username", username)
			.trInput("AccountID:", "text", "accountId", "")
			.trInput("", "submit", "cmdLogin", "Login")
			._table().EndForm();
		}

		/// <summary>
		/// Lists username's print files newest first. The default view shows and counts only rows
		/// with an empty Status, each with a Cancel link; with fileStatus=all every row is shown.
		/// </summary>
		protected void ShowPrintJobs(string username, string action, bool showPrint)
		{
			bool showAll = Query("fileStatus") == "all";

			// files
			Write("<b>" + HttpUtility.HtmlEncode(username) + "</b> Print Files");
			Write(" <a data-role=button data-mini='true' data-inline='true' data-ajax='false'" + (!showAll ? " data-theme=b" : null) + " href=default.aspx?action=files&diruser=" + HttpUtility.UrlEncode(username) + ">New</a>");
			Write(" <a data-role=button data-mini='true' data-inline='true' data-ajax='false'" + (showAll ? " data-theme=b" : null) + " href=default.aspx?action=files&fileStatus=all&diruser=" + HttpUtility.UrlEncode(username) + ">All</a>");

			// This query opens the reader that pdb.Read() steps through below, and no other pdb
			// query runs until the loop ends.
			pdb.DotSql.Select.All.From.Tbl(PrintFilesDb.PrintFilesTable.name).Where.Fld("UserName").EQ.Val(username).OrderBy.Fld("Received").Desc.GetReader();


			Write("<p><table border=0 bgcolor=silver cellspacing=1 cellpadding=2>");
			Write("<tr bgcolor=white><th>Action</th>");

			// EnumFields yields lazily, so this sequence is enumerated again for the headers and
			// for each row.
			IEnumerable<DbField> showFields = EnumFields(showAll);

			foreach (var f in showFields) {
				Write("<th>" + f.name + "</th>");
			}

			Write("");

			int count = 0;

			while (pdb.Read()) {
				int id = pdb.ReadInt0("Id");

				string status = pdb.ReadStrN("Status");
				// Skipped rows are not counted, so Total reflects only the rows shown.
				if (!showAll && !string.IsNullOrEmpty(status)) continue;

				Write("<tr bgcolor=white align=center><td>");

				if (string.IsNullOrEmpty(status)) Write("<a href='default.aspx?action=cancel&id=" + id + "' title='Cancel'>Cancel</a>");
				
				Write("");

				foreach (DbField f in showFields) Write("<td>" + pdb.ReadStrN(f) + "</td>");
				Write("");
				count++;
			}

			Write("</table>");

			Write("Total: " + count);

			// The print form follows only on the user's own default view, and only when it has at
			// least one pending job.
			if (showPrint && !showAll && count > 0) ShowPrintForm(username);
		}

		private string GetWindowsUsername() {
			return HttpContext.Current.User.Identity.Name;
		}

		/// <summary>
		/// Resolves the user in this order: the Windows identity, accepted only when DirUserInfo
		/// has a row for the part after the backslash; then the session; then a login post with
		/// cmdLogin. A logout request clears the session and falls through to the login check.
		/// Returns null when none of these applies, after writing any failure message.
		/// </summary>
		protected string GetLoginUsername()
		{
			string windowsUsername = GetWindowsUsername();
			string[] uparts;
			string username;

			if (!string.IsNullOrEmpty(windowsUsername )) {
				uparts = windowsUsername.Split("\\".ToCharArray());
				username = uparts[1];

				string ddname = GetDirUserNameFromDb(username);
				if (ddname == null) { Write("Unauthorized user: " + username); return null; }

				// login with windows authentication
				return username;
			}

			username = null;

			// logout
			if (Query("action") == "logout") Session["username"] = null;
			else {
				username = (string)Session["username"];
			}

			// A session user gets the logout link on every page.
			if (!string.IsNullOrEmpty(username)) {
				wActionLinks(true);
				return username;
			}

			// Login
			username = Query("username");
			
			if (!string.IsNullOrEmpty(username) && HasQuery("cmdLogin")) {
				string accountId = Query("accountId");
				string addr = Query("address");

				string name;
				// On success the username is stored in the session, so later requests skip the
				// login.
				if (LoginDb(username, accountId, out name)) {
					Write("<p>Welcome " + username + (string.IsNullOrEmpty(name) ? null : " (" + name + ")"));
					wActionLinks(true);
					Session["username"] = username;
					return username;
				}

				Write("Login failed.");
			}

			return null;
		}


		/// <summary>
		/// Succeeds only for a DirUserInfo row with this username and Status 0 whose AccountId is
		/// non-empty and equal to accountId, compared case-sensitively. name is set from that row
		/// even when the account ID does not match.
		/// </summary>
		private bool LoginDb(string username, string accountId, out string name){
			name = null;
		
			if (string.IsNullOrEmpty(username) || string.IsNullOrEmpty(accountId)) return false;

			// try login
			pdb.DotSql.Select.All.From.Tbl("DirUserInfo").Where.Fld("Username").EQ.Val(username).And.Fld("Status").EQ.Int(0).GetReader();
			
			if (!pdb.Read()) return false;

			string a = pdb.ReadStrN("AccountId");
			name = pdb.ReadStrN("Name");

			if (string.IsNullOrEmpty(a)) return false;

			return accountId == a;
		}

		private void wActionLinks(bool showLogout) {
			if (showLogout) Write(" <a href=default.aspx?action=logout>Logout</a>");
		}

		/// <summary>
		/// FileName, UserName and P_ID are always hidden; the pending-only view also hides
		/// PrintedToAddress, Printed, Status and ComputerName.
		/// </summary>
		private IEnumerable<DbField> EnumFields(bool showAll)
		{
			foreach (DbField f in PrintFilesDb.PrintFilesTable.Fields) {
				if (f.name == "FileName" || f.name == "UserName" || f.name == "P_ID") continue;
				if (!showAll && (f.name == "PrintedToAddress" || f.name == "Printed" || f.name == "Status" || f.name == "ComputerName")) continue;
				yield return f;
			}
		}

		/// <summary>
		/// Lazy like ReadDirUsers, but with no ordering and with values read through ReadStrE.
		/// </summary>
		private IEnumerable<DirUser> GetDirUsers()
		{
			pdb.DotSql.Select.All.From.Tbl("DirUserInfo").GetReader();
			while (pdb.Read()) {
				yield return new DirUser() {
					username = pdb.ReadStrE("Username"),
					name = pdb.ReadStrE("Name")
				};
			}
		}

		/// <summary>
		/// The option whose username equals selectedUsername, compared case-sensitively, is marked
		/// selected.
		/// </summary>
		private void wSelectUser(string selectedUsername)
		{
			try {
				Write("<p><form action=default.aspx method=post data-ajax='false'>");
				Write("<p><table><tr>");
				Write("<td>User:</td><td><select name=diruser data-inline=true>");
				foreach (DirUser u in GetDirUsers()) {
					Write("<option value=" + u.username + (u.username == selectedUsername ? " selected" : "") + ">" + u.username + " : " + u.name + "</option>");
				}
				Write("</select></td><td>");
				Write("<input type=submit data-inline='true' name=cmdSelectUser value='Select'>");
				Write("</td></tr></table></form>");
			} catch (Exception ex) {
				Write("</select>Error: " + ex.Message + "<p>" + ex.StackTrace);
			}
		}

		/// <summary>
		/// Builds a filterable list from ReadDirUsers and skips names that start with "_". A
		/// divider is written whenever the upper-cased first letter changes from the previous user,
		/// so users in the order anna, Ben, bob give the dividers A and B.
		/// </summary>
		private void wUsers()
		{
			Write("<style>.w1 { width: 150px; display:inline; color:navy; float:left; } .w2 { display:inline; float:left; } </style>");
			Write("<ul data-role=listview data-filter=true data-filter-theme=c data-divider-theme=c data-filter-placeholder='Search Users...'>");

			string letter = "";

			foreach (DirUserInfo u in ReadDirUsers()) {
				if (u.username.StartsWith("_")) continue;

				string first = u.username.Substring(0, 1).ToUpper();
				if (first != letter) {
					letter = first;
					Write("<li data-role=list-divider>" + letter + "</li>");
				}

				Write("<li><a href='default.aspx?action=files&diruser=" + u.username + "'><div class=w1>" + u.username + "</div><div class=w2>" + u.name + "</div></a></li>");
			}

			Write("</ul>");
		}

		private void wInfo()
		{
			// Authenticate needs pdb open; user.name is null when the user has no DirUserInfo row.
			AuthUser user = Authenticate();
			Write("Welcome: " + user.name + " (" + user.domain + "\\" + user.username + ")");
			Write("<h2>VELROTRO AuPrint Agent</h2>");
			Write("<p>Version: " + PSVAgentConfig.Local.DisplayVersion);
			Write("<p>&copy; " + DateTime.Now.Year + " Velrotro Data Corporation");
		}

		private class DirUser {
			public string username;
			public string name;
		}
	}

	/// <summary>
	/// Every method writes to the current request's response and returns the same instance so calls
	/// can be chained; Response returns a new instance each time.
	/// </summary>
	public class DotWeb {
		public static DotWeb Response { get { return new DotWeb(); } } 
		public DotWeb Write(string s) { HttpContext.Current.Response.Write(s); return this; }
		public DotWeb table() {return Write("<table>");}
		public DotWeb _table() {return Write("</table>");}
		public DotWeb Row() {return Write("<tr>");}
		public DotWeb EndRow(){return Write("");}
		public DotWeb HeaderCell(string s) {return Write("<th>"+s+"</th>");}
		public DotWeb Cell(string s) {return Write("<td>"+s+"</td>");}
		/// <summary>
		/// Writes one row with a label cell and an input cell, with the value inserted as given.
		/// </summary>
		public DotWeb trInput(string title, string type, string name, string value) {
			return Row().Cell(title).Cell("<input type='"+type+"' name='"+name+"' value='"+value+"'>").EndRow();
		}
		public DotWeb form(string action) { return Write("<form action='" + action + "' method=post>"); }
		public DotWeb EndForm() {return Write("</form>");}
		public DotWeb tag(string name, string value){ return Write("<" + name + ">" + value + "</" + name + ">"); }
		public DotWeb h3(string value) {return tag("h3", value); }
	}
}

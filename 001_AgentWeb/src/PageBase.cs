/*
 * Shared base page for the agent's web pages: it writes raw HTML to the response, reads request
 * values, looks up directory users in the database and talks to the local agent service over IPC.
 * The pdb field is not opened here, so a derived page must assign it before calling Authenticate,
 * GetDirUserNameFromDb or ReadDirUsers, each of which runs a query on pdb and then reads it. IPC
 * calls go through IpcSender to one fixed channel name with per-call timeouts, and failures are
 * shown as a generic error line. The jQuery Mobile helpers write the head, the header bar and the
 * navbar in that order.
 */
using System;
using System.Web.UI;
using System.Security.Principal;
using System.Web;
using System.Security;
using System.Diagnostics;
using System.Collections.Generic;

using PSVCore;
using PSVCore2.Remoting;
using PSVCore.PSVAgent;

namespace AgentWeb
{
	public class PageBase : Page
	{
		/// <summary>
		/// Channel name that every IPC call in this class sends to.
		/// </summary>
		private const string IpcName="PSVAgent4s";

		// user
		public class AuthUser
		{
			public string domain;
			public string username;
			public string authType;
			/// <summary>
			/// Display name from DirUserInfo, or null when the user has no row there; inDb mirrors
			/// that.
			/// </summary>
			public string name;
			public bool inDb;
		}

		// db
		protected PsvDatabase pdb;


		#region Web

		protected void Write(string s) { Response.Write(s); }
		protected void WriteLine(string s) { Response.Write(s + "\r\n"); }
		protected void WriteFlush(string s) { Response.Write(s); Response.Flush(); }

		// error
		protected void wError(Exception ex)
		{
			// The exception's text is not shown; callers that want the details log it themselves,
			// as TryCatch does.
			Write("<p><font color=red>Error: " + "Contact your network manager" + "</font>");
		}

		// query
		protected string Query(string name) {
			return Request[name];
		}
		/// <summary>
		/// A missing value and an empty value are treated alike, so "?action=" also falls back to
		/// defaultValue.
		/// </summary>
		protected string Query(string name, string defaultValue)
		{
			string s = Request[name];
			return !string.IsNullOrEmpty(s) ? s : defaultValue;
		}

		protected bool HasQuery(string name)
		{
			return !string.IsNullOrEmpty(Request[name]);
		}

		public delegate void NoArgDelegate();

		/// <summary>
		/// Writes the title both as the document title and as a visible heading: with pageTitle
		/// "Jobs" it is "Secure Print Distributed Service: Jobs", and with a null or empty
		/// pageTitle it is the app title alone.
		/// </summary>
		protected void wPageTitle(string pageTitle) {
			Write("");

			string title = appTitle + (!string.IsNullOrEmpty(pageTitle) ? ": " + pageTitle : "" );

			Write("<title>" + title + "</title>");

			AdjustStyleForBrowserType();

			Write("<i><b><font color=red size=+1>" + title + "</font></b></i>");
			Write("<hr size=1 color=blue>");
		}

		/// <summary>
		/// Only user agents containing "iPhone" get a style block that doubles the body and table
		/// font size; other browsers get nothing extra.
		/// </summary>
		private void AdjustStyleForBrowserType()
		{
			string userAgent = Request.Headers["User-Agent"];
			if (userAgent != null && userAgent.IndexOf("iPhone") >= 0) {
				WriteLine("<style>");
				WriteLine("body,td {font-family:Verdana,Arial;font-size:200%;}");
				WriteLine("select,input {font-size:100%;}");
				WriteLine("</style>");
			}
		}

		/// <summary>
		/// Runs code, and on any exception logs it, writes the generic error line and returns it;
		/// returns null when code finished normally, so callers can test the result.
		/// </summary>
		protected Exception TryCatch(NoArgDelegate code)
		{
			try {
				code();
			}
			catch (Exception ex) {
				PSVCore.TraceUtil.LogError(ex);
				wError(ex);
				return ex;
			}
			return null;
		}

		#endregion

		#region User

		/// <summary>
		/// Splits the identity name at the backslash: "DOM\jsmith" gives domain "DOM" and username
		/// "jsmith", while a name with no backslash puts the whole name in both fields. pdb must be
		/// open, because the display name is read from DirUserInfo.
		/// </summary>
		public AuthUser Authenticate()
		{
			IIdentity identity = System.Web.HttpContext.Current.User.Identity;
			string username = identity.Name;

			string[] uparts = username.Split("\\".ToCharArray());

			AuthUser user = new AuthUser() {
				domain = uparts[0],
				username = uparts.Length > 1 ? uparts[1] : uparts[0],
				authType = identity.AuthenticationType.ToString()
			};

			user.name = GetDirUserNameFromDb(user.username);
			user.inDb = (user.name != null);
		
			return user;
		}

		/// <summary>
		/// Returns null when no DirUserInfo row matches, which callers treat as an unknown user.
		/// </summary>
		protected string GetDirUserNameFromDb(string username) {
			pdb.DotSql.Select.Fld("Name").From.Tbl("DirUserInfo").Where.Fld("Username").EQ.Val(username).GetReader();
			if (!pdb.Read()) return null;
			return pdb.ReadStrE("Name");
		}

		public class DirUserInfo {
			public string username;
			public string name;
		}

		/// <summary>
		/// Runs lazily: the query is issued on the first MoveNext, so pdb must still be open while
		/// the caller enumerates, and rows come ordered by UserName.
		/// </summary>
		public IEnumerable<DirUserInfo> ReadDirUsers()
		{
			pdb.DotSql.Select.All.From.Tbl("DirUserInfo").OrderBy.Fld("UserName").GetReader();
			while (pdb.Read()) {
				yield return new DirUserInfo() {
					username = pdb.ReadStrN("Username"),
					name = pdb.ReadStrN("Name")
				};
			}
		}

		#endregion


		#region IPC

		/// <summary>
		/// The heading is flushed first so it reaches the browser before the IPC call, which waits
		/// up to 10 seconds. An empty reply writes nothing beyond the heading, and a failed call
		/// writes the generic error.
		/// </summary>
		protected void ShowServiceStatus() {
			WriteFlush("<h3>Service Status</h3>");

			try {
				string[] s = CallIpc("SecurePrintStatus");

				if (s == null || s.Length == 0 || string.IsNullOrEmpty(s[0])) return;

				// Only the first reply element is rendered, converted from XML to HTML tiles.
				Write(PSVCore.XmlUtil.Xml2HtmlTiles(s[0]));
			} catch (Exception ex) {
				wError(ex);
			}
		}

		/// <summary>
		/// Sends the pair [username, address] with a 60 second timeout. The status text is shown
		/// only when it is not "OK", and the first reply element is shown HTML-encoded.
		/// </summary>
		protected void CallIpcPrint(string username, string address)
		{
			try {
				Write("<p>" + username + " printing to: " + HttpUtility.HtmlEncode(address));

				string[] msg = new string[] { username, address };
				IpcMessageResponse result = IpcSender.SendMessage(IpcName, "SecurePrintPrint", msg, null, TimeSpan.FromSeconds(60));
				
				Write("<p>Status: " + (result.Status != "OK" ? result.Status : "") + "<br>" + HttpUtility.HtmlEncode(result.Message[0]));
			} catch (Exception ex) {
				PSVCore.TraceUtil.LogError(ex);
				wError(ex);
			}
		}

		protected static string[] CallGetPrintersIpc()
		{
			return CallIpc("SecurePrintAddresses");
		}

		/// <summary>
		/// Sends action with no payload and a 10 second timeout. A null reply, a status other than
		/// "OK" or a null message all raise the same exception, so callers see either the reply
		/// array or a throw.
		/// </summary>
		private static string[] CallIpc(string action)
		{
			IpcMessageResponse result = IpcSender.SendMessage(IpcName, action, null, null, TimeSpan.FromSeconds(10));

			if (result == null || result.Status != "OK" || result.Message == null) 
				throw new Exception("IPC connection");

			return result.Message;
		}

		/// <summary>
		/// Sends [username, accountId, address, "PrintUnlock"] as a SecurePrintLogin call, but only
		/// when address is non-empty and is a key of dAddress2Model, whose value is shown as the
		/// printer model; otherwise nothing is written.
		/// </summary>
		private void CallPrintUnlockIpc(Dictionary<string, string> dAddress2Model, string username, string accountId, string address)
		{
			try {
				string action = "PrintUnlock";
				string[] msg = new string[] { username, accountId, address, action };

				if (!string.IsNullOrEmpty(address) && dAddress2Model.ContainsKey(address)) {
					string title = action == "PrintUnlock" ? "Print and Unlock" : "Print";
					WriteFlush("<p>" + title + " [" + username + "] to: [" + dAddress2Model[address] + " @ " + address + "] ...");
				
					IpcMessageResponse result = IpcSender.SendMessage(IpcName, "SecurePrintLogin", msg, null, TimeSpan.FromSeconds(60));

					Write("<p>Status: " + (result.Status != "OK" ? result.Status : "") + result.Message[0]);
				}
			} catch (Exception ex) {
				wError(ex);
				Write("<br/> StackTrace " + ex.StackTrace);
			}
		}

		#endregion


		#region Html JQM

		private string appTitle = "Secure Print Distributed Service";

		/// <summary>
		/// Opens the body and the jQuery Mobile page and header divs; wHeaderJqm closes the header
		/// after adding the title and the navbar.
		/// </summary>
		protected string pageHeader = "<body> \r\n"
		+ "<div data-role='page' data-theme='d'>\r\n"
		+ "	<div data-role='header' data-theme='d' data-position='fixed'>\r\n"
		+ "		<img src='img/okilogo30x.gif' align=left border=0>";

		protected static string htmlHeader = "<!DOCTYPE html> \r\n"
		+ "<html> \r\n"
		+ "<head> \r\n"
		+ "	<title>VELROTRO AuPrint</title> \r\n"
		+ "	<meta name='viewport' content='width=device-width, initial-scale=1'> \r\n"
   		+ "	<link rel='stylesheet' href='css/jquery.mobile-1.2.0.min.css' />\r\n"
		+ "	<link rel='stylesheet' href='css/psv.m.css'/>\r\n"
		+ "	<script src='js/jquery-1.8.2.min.js'></script>\r\n"
   		+ "	<script src='js/jquery.mobile-1.2.0.min.js'></script>\r\n"
		+ "</head>";

		/// <summary>
		/// Writes the head, the page header, the title and the optional navbar, then opens the
		/// content div, which the caller fills and then ends with the closing body and html tags.
		/// Returns the action query value, or "files" when it is absent or empty.
		/// </summary>
		protected string wHeaderJqm(string title, bool showNavbar)
		{
			Write(htmlHeader);
			Write(pageHeader);
			Write("<span class='ui-title'>" + title + "</span>");

			string action = Query("action", "files");

			if (showNavbar) {
				if (string.IsNullOrEmpty(action)) action = "newFiles";
				wNavbar(action);
			}

			Write("</div><div data-role='content'>");

			return action;
		}

		private void wNavbar(string action) {
			Write("<div data-role='navbar' data-theme='b' data-mini='true' data-iconpos='left'><ul>");
			wNavbarItem(action, "users", "Users", "star");
			wNavbarItem(action, "files", "Print Jobs", "check");
			wNavbarItem(action, "status", "Status", "gear");
			wNavbarItem(action, "info", "Info", "info");
			Write("</ul></div>");
		}

		/// <summary>
		/// Builds one navbar link; for inactive items the null array entry adds nothing to the
		/// concatenated string. With qAction "files", only the "Print Jobs" item gets the
		/// ui-btn-active class.
		/// </summary>
		private void wNavbarItem(string qAction, string action, string title, string icon) {
			string[] p = new string[] { "<li><a href=default.aspx?action=", action, " data-ajax='false'",
				(action == qAction ? " class='ui-btn-active'" : null), 
				" data-transition='none'>", title, "</a></li>" };
			Write(String.Concat(p));
		}
		#endregion

	}
}

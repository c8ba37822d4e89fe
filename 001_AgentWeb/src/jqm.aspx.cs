/*
 * Renders a jQuery Mobile page for a print agent: a header with the authenticated user's name, a
 * navbar of actions, and content chosen by the action query parameter. wTest drives the whole
 * page, and users not found in the database see only the title line. The job lists read the print
 * files table for the current user, newest first. They show either every row with extra columns or
 * only rows with no status, using a reduced column set chosen by EnumFields.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Data.SqlClient;
using System.Security.Principal;

using PSVCore;
using PSVCore.PSVAgent;
using PSVCore.Printing;

namespace AgentWeb {
    public class PrintAgentPage : PageBase {
        protected void Page_Load(object sender, EventArgs e) {
            // The database opened here is disposed once the page is written; ShowPrintJobs opens
            // its own connection instead of using this one.
            using (pdb = EditionOption.NewPsvDatabase()) {
                wTest();
            }
        }

        void wNavbar(string qAction) {
            Write("<div data-role='navbar' data-theme='b' data-mini='true' data-iconpos='left'><ul>");
            wNavbarItem(qAction, "listNew", "New Files", "check");
            wNavbarItem(qAction, "listAll", "All Files", "grid");
            wNavbarItem(qAction, "status", "Status", "gear");
            wNavbarItem(qAction, "users", "Users", "star");
            wNavbarItem(qAction, "info", "Info", "info");
            Write("</ul></div>");
        }

        /// <summary>
        /// Marks the item whose action matches the current one as active; when they differ, the
        /// null concatenates as an empty string. data-ajax='false' makes jQuery Mobile load the
        /// link as a full page.
        /// </summary>
        void wNavbarItem(string qAction, string action, string title, string icon) {
            Write("<li><a href=jqm.aspx?action=" + action + " data-icon='" + icon
                + "' data-ajax='false'" + (action == qAction ? " class='ui-btn-active'" : null)
                + " data-transition='none'>" + title + "</a></li>");
        }

        void wTest() {        
            var action = Query("action");
            // A missing or empty action falls back to the new-files list.
            if(string.IsNullOrEmpty(action)) action = "listNew";

            Write(htmlHeader);
            Write(pageHeader);

            var authUser = Authenticate();
            // Users not in the database get a Not Authorized label with their login name, and no
            // navbar or content is written for them.
            string userName = (authUser.inDb ? authUser.name : "Not Authorized: ") + " (" + authUser.username + ")";
            Write("<span class='ui-title'>" + HttpUtility.HtmlEncode(userName) + "</span>");
            if (authUser.inDb) wNavbar(action);
            Write("</div><div data-role='content'>");            

            if (authUser.inDb) {
                if (action == "listAll" || action == "listNew") {
                    // Both list actions share one renderer; listAll turns on unfiltered rows and
                    // the extra columns.
                    ShowPrintJobs(authUser.username, showAll: action == "listAll");
                }

                if (action == "status") ShowServiceStatus();
                else if (action == "info") wInfo();
                else if (action == "users") wUsers();
            }
            Write("</div>");            
            wFooter();
            Write("</div></body></html>");            
        }

        void wUsers() {
            Write("<a href='jqm.aspx?action=addUser'"
                + " data-role='button' data-icon='plus' data-theme='b' data-mini='true' data-inline='true'>Add User</a>");
            Write("<ul>");
            foreach (var user in ReadDirUsers()) {
                Write("<li>" + HttpUtility.HtmlEncode(user.name) + "<br>" + HttpUtility.HtmlEncode(user.username) + "</li>");
            }
            Write("</ul>");
        }

        void wInfo() {
            // Calls Authenticate again rather than reusing the result from wTest.
            var authUser = Authenticate();
            Write("Welcome: " + HttpUtility.HtmlEncode(authUser.name) + " (" + HttpUtility.HtmlEncode(authUser.domain + "\\" + authUser.username) + ")");
            Write("<h2>VELROTRO Print Agent</h2>");
            Write("<p>Version: " + PSVAgentConfig.Local.DisplayVersion);
            Write("<p>&copy; 2013 Velrotro Data Corporation");
        }        

        void wFooter() {
        }

        void ShowPrintJobs(string username, bool showAll) {
            // The query filters on the given user name and sorts by Received descending, so the
            // most recent files come first.
            using (var pdb = EditionOption.NewPsvDatabase()) {
                pdb.DotSql.Select.All.From.Tbl(PrintFilesDb.PrintFilesTable.name)
                    .Where.Fld("UserName").EQ.Val(username)
                    .OrderBy.Fld("Received").Desc.GetReader();

                var columns = EnumFields(showAll);

                Write("<ul data-role='listview' data-filter='true'>");
                while (pdb.Read()) {
                    int id = pdb.ReadInt0("Id");
                    string status = pdb.ReadStrN("Status");
                    // Do not show error etc.
                    if (showAll || string.IsNullOrEmpty(status)) {
                        Write("<li><a href=jqm.aspx>");
                        Write("<h3>Test</h3>");
                        // Each shown row writes the selected columns in table field order, each
                        // followed by ' | '.
                        foreach (var column in columns) {
                            Write(HttpUtility.HtmlEncode(pdb.ReadStrN(column)) + " | ");
                        }
                        Write("</a></li>");
                    }
                }
                Write("</ul>");
            }
        }  

        IEnumerable<DbField> EnumFields(bool showAll) {
            foreach (var fld in PrintFilesDb.PrintFilesTable.Fields.Values) {
                // These three columns are never shown. In the new-files view four more status and
                // delivery columns are also dropped, so showAll false removes seven names in
                // total.
                if (fld.name =="FileName" || fld.name == "UserName" || fld.name == "P_ID") continue;
                if (!showAll && (fld.name == "PrintedToAddress" || fld.name == "Printed" || fld.name == "Status" || fld.name == "ComputerName")) continue;
                yield return fld;
            }
        }
    }
}

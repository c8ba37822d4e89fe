/*
 * Sets up the application once at startup by installing the agent edition settings, turning on
 * trace logging to a file in the install folder and logging the running version; the other event
 * handlers do nothing.
 */
using System;
using System.Web;
using System.Web.SessionState;
using PSVCore;
using PSVCore.PSVAgent;

namespace AgentWeb
{
	public class Global : HttpApplication
	{
		protected void Application_Start(object sender, EventArgs e) {
			// Set before any request runs; page code later gets its database through
			// EditionOption.NewPsvDatabase.
			EditionOption.Current = new PSVAgentEditionOption();
			TraceUtil.EnableTrace(PSVAgentConfig.Local.InstallLocation + @"\AgentWebLog.txt", 1000000);
			TraceUtil.LogMessage("AgentWeb started; version: " + PSVAgentConfig.Local.DisplayVersion);
		}

		protected void Session_Start(object sender, EventArgs e)
		{

		}

		protected void Application_BeginRequest(object sender, EventArgs e)
		{
		}

		protected void Application_AuthenticateRequest(object sender, EventArgs e)
		{

		}

		protected void Application_Error(object sender, EventArgs e)
		{

		}

		protected void Session_End(object sender, EventArgs e)
		{

		}

		protected void Application_End(object sender, EventArgs e)
		{

		}
	}
}

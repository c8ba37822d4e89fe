/*
 * Event handlers and helpers for the agent setup window. They cover archiving the service log,
 * job-log configuration and status, PJL tests over USB, database browsing, Windows print queue
 * creation, secure-print configuration and a local IIS web app. Nearly every handler hands its
 * work to TryCatch as a lambda or method group, sometimes with a caption and the button that
 * started it, and reports progress through w. Settings are written to PSVAgentConfig.Local, and
 * several messages ask for a service restart before they take effect. Job-log status comes from
 * the in-process jlman when it exists; otherwise it is requested from the service over IPC.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using System.Diagnostics;
using System.Web;
using System.IO;
using System.Windows.Forms;
using System.Threading;
using System.Xml;
using WinIoLibNet;
using PSVCore;
using PSVCore.Printing;
using PSV.Common;
using PSV.Common.Accounting;
using System.Xml.Serialization;
using System.Collections.Generic;
using PSVCore.PSVAgent;

namespace PSVAgent4s
{
	public partial class Agent4SetupForm : Form
	{
		private void btnArchiveServiceLog_Click(object sender, System.EventArgs e)
		{
			// The archive runs only when the service reports a status other than "Running"; any
			// other string, including an error text, lets it proceed.
			string s = WinServiceUtil.GetStatus("PrintSuperVision Agent");
			if (s == "Running")
			{
				w("Please stop the service first.");
				return;
			}
			TryCatch("Archiving Log...", () =>
			{
				// With no current log file the lambda returns quietly and nothing is moved.
				if (!File.Exists(LogFileName)) return;
				string dir = PSVAgentConfig.Local.InstallLocation + @"\logs";
				if (!Directory.Exists(dir)) Directory.CreateDirectory(dir);
				// The name is stamped to the second, so two archives within the same second target
				// one name and File.Move throws because the destination exists.
				string fileName = dir + @"\PSVAgentLog_" + DateTime.Now.ToString("yyyyMMdd-HHmmss") + ".txt";
				File.Move(LogFileName, fileName);
				w("Log is archived to: " + fileName);
			}, true, btnArchiveServiceLog);
		}

		private void btnGetAndSendLocal_Click(object sender, System.EventArgs e)
		{
			TryCatch(() =>
			{
				// Any earlier worker is stopped first so that only one tUSB thread sends data at a
				// time.
				AbortUsbThread();
				tUSB = new Thread(SendDataLocal);
				// A background thread does not keep the process alive when the window closes.
				tUSB.IsBackground = true;
				tUSB.Start();
			});
		}

		void SendDataLocal()
		{
			TryCatch(() =>
  			{
  				// Runs on the tUSB worker thread. The utility's wEvent is wired to w so its
  				// messages reach the form's output.
  				PjlDataUtil p = new PjlDataUtil();
  				p.wEvent += new WBase.wDelegate(w);
  				p.debug = debug;
  				p.PrepareAndSendData();
  			});
 		}

		private void btnJobLogsPrinters_Click(object sender, System.EventArgs e)
		{
			TryCatch(() =>
			{
				JobLogsManager j = new JobLogsManager();
				foreach (MonitoredPort dev in j.FindMatchingPorts())
				{
					w("Port/Address: " + dev.portAddress + " Level: " + dev.level);
				}
			}, true);
		}

		private void btnJobLogsApply_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				if (SaveJobLogsConfig())
				{
					w("Saved. Please restart Service.");
				}
			}, true);
		}

		void JobLogsDone()
		{
		}

		bool SaveJobLogsConfig()
		{
			int interval;
			// Text that is not a number and negative values are both rejected, which keeps the
			// later uint cast from wrapping; "30" is stored as 30 seconds.
			if (!Int32.TryParse(txtJobLogsInterval.Text, out interval) || interval < 0)
			{
				w("Interval Seconds must be an non-negative integer! Not saved.");
				return false;
			}

			// The values are only assigned to the config object here, and the Apply message tells
			// the user to restart the service.
			PSVAgentConfig.Local.JobLogsIntervalSeconds = (uint)interval;
			PSVAgentConfig.Local.JobLogsModels = txtJobLogsModels.Text;
			PSVAgentConfig.Local.JobLogsExcludeSNs = txtJobLogsExcludeSNs.Text;
			PSVAgentConfig.Local.JobLogsFile = txtJobLogsFile.Text;
			w("Job Logs Config Saved.");
			return true;
		}

		/// <summary>
		/// Copies the config into the job-log text boxes, the reverse of SaveJobLogsConfig, and
		/// then shows status when jlman exists.
		/// </summary>
		void ShowJobLogsConfig()
		{
			txtJobLogsModels.Text = PSVAgentConfig.Local.JobLogsModels;
			txtJobLogsExcludeSNs.Text = PSVAgentConfig.Local.JobLogsExcludeSNs;
			txtJobLogsFile.Text = PSVAgentConfig.Local.JobLogsFile;
			txtJobLogsInterval.Text = PSVAgentConfig.Local.JobLogsIntervalSeconds.ToString();
			ShowJobLogsStatus();
		}

		private void btnJobLogsBrowse_Click(object sender, System.EventArgs e)
		{
			SaveFileDialog DialogSave = new SaveFileDialog();
			DialogSave.Title = "CSV file for storing Job Logs";
			// The dialog opens on the currently entered path so the user can confirm or change it.
			DialogSave.FileName = txtJobLogsFile.Text;
			if (DialogSave.ShowDialog() == DialogResult.OK)
			{
				txtJobLogsFile.Text = DialogSave.FileName;
			}
		}

		private void btnJobLogsStatus_Click(object sender, System.EventArgs e)
		{
			TryCatch(() =>
			{
				// An in-process manager is read directly; without one the status has to be asked
				// from the running service.
				if (jlman != null)
				{
					ShowJobLogsManStatus();
				}
				else
				{
					RefreshJobLogsStatus();
				}
			}, true, btnJobLogsStatus);
		}

		private void ShowJobLogsManStatus()
		{
			XmlDocument xd = jlman.GetStatusXml();
			ShowJobLogsDevicesStatus(xd);
		}

		private void RefreshJobLogsStatus()
		{
			try
			{
				// The finally block turns the button back on even when the IPC call or the XML
				// update throws.
				ChangeControlEnabled(btnJobLogsStatus, false);
				string resp = SendIpcMessage("JobLogsManager", MakeXmlMessage("JobLogsManager", "JobLogsStatusXml", null).OuterXml);
				UpdateJobLogsStatusXml(resp);
			}
			finally
			{
				ChangeControlEnabled(btnJobLogsStatus, true);
			}
		}

		void ShowJobLogsDevicesStatus(XmlDocument xd)
		{
			lblJobLogsStatus.Text = "Updated: " + DateTime.Now;
			lvJobLogsDevices.Items.Clear();
			// The attributes of the Fields element set the columns. Headers use the attribute
			// values, while device cells are looked up by the attribute names.
			XmlNode xnFields = xd.SelectSingleNode("//Fields");
			// Columns are built only while the list has none, so later refreshes reuse the first
			// layout.
			if (lvJobLogsDevices.Columns.Count == 0)
			{	// fill columns
				foreach (XmlAttribute xaField in xnFields.Attributes)
				{
					lvJobLogsDevices.Columns.Add(xaField.Value, 100);
				}
			}

			foreach (XmlElement xeDevice in xd.DocumentElement.SelectNodes("//Device"))
			{
				// The first cell of every row is the Port attribute; the other cells follow the
				// Fields order, which is why Port is skipped below.
				ListViewItem lvi = lvJobLogsDevices.Items.Add(xeDevice.GetAttribute("Port"));
				foreach (XmlAttribute xaField in xnFields.Attributes)
				{
					if (xaField.Name != "Port") lvi.SubItems.Add(xeDevice.GetAttribute(xaField.Name) ?? "?");
				}
			}
		}

		void ShowJobLogsStatus()
		{
			if (jlman != null)
			{
				UpdateJobLogsStatusXml(jlman.GetStatusXml().OuterXml);
			}
		}

		private void btnClear_Click(object sender, System.EventArgs e)
		{
			txtW.Clear();
		}

		private void btnJobLogsView_Click(object sender, System.EventArgs e)
		{
			TryCatch(() =>
			{
				// The configured path is read, not the unsaved text box, so the file must be saved
				// before it can be viewed.
				string fn = PSVAgentConfig.Local.JobLogsFile;
				if (String.IsNullOrEmpty(fn))
				{
					w("Log file is not configured");
					return;
				}
				w("\r\n> View: " + fn);
				string txt = File.ReadAllText(fn);
				w(txt);
			});
		}

		private void btnJobLogsOpen_Click(object sender, System.EventArgs e)
		{
			TryCatch(() =>
			{
				string fn = PSVAgentConfig.Local.JobLogsFile;
				if (String.IsNullOrEmpty(fn))
				{
					w("Log file is not configured");
					return;
				}
				w("\r\n> Open: " + fn);
				w("WARNING! Excel is locking the file, so Agent will not be able to write to it while open.");
				// Starting the file path opens it with whatever program the shell associates with
				// the file type.
				Process P = new Process();
				P.StartInfo.FileName = fn;
				P.Start();
			});
		}

		private void btnJobLogsArchive_Click(object sender, System.EventArgs e)
		{
		}

		private void btnPjlTest_Click(object sender, System.EventArgs e)
		{
			TryCatch(() =>
			{
				// The chosen port and request are also stored in form fields before the write/read
				// runs.
				usbport = cbUsbPorts.Text;
				pjlRequest = txtPjlRequest.Text;
				WriteReadPjl(usbport, pjlRequest);
			});
		}

		private void chkJobLogsWatch_CheckedChanged(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				bool enable = chkJobLogsWatch.Checked;
				if (enable)
				{
					string fn = PSVAgentConfig.Local.JobLogsFile;
					if (String.IsNullOrEmpty(fn))
					{
						w("Log File is not configured!");
						return;
					}
					// The watcher is built only on first enable. Later checks reuse it with the
					// path it was given, even if JobLogsFile has since changed.
					if (watchJobLogs == null)
					{
						watchJobLogs = new LogFileWatcher(fn, delegate(string s)
						{
							w("JobLog: " + s);
						});
					}
				}
				watchJobLogs.Enabled = enable;
				w("Job Logs Watch: " + enable);
			});
		}

		private void btnDbPrintFiles_Click(object sender, System.EventArgs e)
		{
			FillDataGrid(PrintFilesDb.PrintFilesTable.name, txtFilesSearch.Text, btnDbPrintFiles, dataGridView1);
		}

		void FillDataGrid(string table, string search, Control control, DataGridView dgv)
		{
			TryCatch("Show: " + table, () =>{
				this.Cursor = Cursors.WaitCursor;
				using (PsvDatabase db = PSVCore.EditionOption.NewPsvDatabase())
				{
					DataTable dt = new DataTable();

					// The query starts as SELECT * FROM the given table. A filter and ordering are
					// appended only when they apply.
					DotSqlBuilder sc = db.DotSql.Select.All.From.Tbl(table);
					if (!string.IsNullOrEmpty(search))
					{
						// Single quotes are doubled so the search stays inside the SQL literal;
						// for example O'Neil becomes O''Neil inside LIKE '%…%'.
						string pattern = search.Replace("'", "''");
						sc = sc.Where.Fld("UserName").AddSql(" LIKE '%" + pattern + "%' ");
						// Only DirUserInfo also matches on Name and UserGroups. Every other table
						// is filtered on UserName alone.
						if (table == "DirUserInfo")
						{
							sc = sc.Or.Fld("Name").AddSql(" LIKE '%" + pattern + "%' ")
								.Or.Fld("UserGroups").AddSql(" LIKE '%" + pattern + "%' ");
						}
					}
					if (table == "DirUserInfo")
					{
						sc = sc.OrderBy.Fld("UserName");
					}
					sc.Fill(dt);

					dgv.DataSource = dt;			
				}
			}, true, control);
		}

		private void btnSnmpDiscovery_Click(object sender, System.EventArgs e)
		{
			TryCatch(() =>
			{
				SnmpDiscovery();
			});
		}

		private void btnWinPrintDrivers_Click(object sender, System.EventArgs e)
		{
			TryCatch("List Print Drivers", GetSpQueuesPrintDrivers, true, btnWinPrintDrivers);
		}

		private void cbWinPrintDriver_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			TryCatch(() =>
			{
				string qName = cbWinPrintDriver.Text + " SP";
				txtWinPrintQueueName.Text = qName;
				// The share name is the queue name with parentheses turned into spaces, doubled
				// spaces collapsed and spaces turned into underscores: "Driver (PCL) SP" becomes
				// "Driver  PCL  SP", then "Driver PCL SP", then "Driver_PCL_SP".
				txtWinPrintShareName.Text = qName.Replace("(", " ").Replace(")", " ").Replace("  ", " ").Replace(" ", "_");
			});
		}

		private void btnWinPrintQueueAdd_Click(object sender, System.EventArgs e)
		{
			TryCatch("Add Print Queue", AddPrintQueue, true, btnWinPrintQueueAdd);
		}

		private void btnWinPrintQueueConfig_Click(object sender, System.EventArgs e)
		{
			TryCatch("Share Print Queue", SharePrintQueue, true, btnWinPrintQueueConfig);
		}

		private void btnWinPrintPortSave_Click(object sender, System.EventArgs e)
		{
			TryCatch("Save Print Port", SavePrintPort, true, btnWinPrintPortSave);
		}

		private void btnMFPSP_Queues_Click(object sender, System.EventArgs e)
		{
			TryCatch(() =>
			{
				SP_MFP.ListPrintQueues(lvMFPSP, cbMFPSP_Address);
			});
		}

		private void btnMFPSP_AddQueue_Click(object sender, System.EventArgs e)
		{
			TryCatch("Add Secure Print Queue", () =>
			{
				string ip = "127.0.0.1";
				string listenerPort = (SpConfigXml.GetMaxPrintListenerPort(ip) + 1).ToString();
				string portName = "SP_" + ip + ":" + listenerPort;
				w(WinPrint.SaveWinPrintPort(portName, ip, listenerPort));
				string queueName = txtMFPSP_Name.Text;
			}, true, btnWinPrintPortSave);
		}

		private void btnStatusUsbDevices_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				GetUsbStatusAndUpdateWindowsQueues(chkStatusWin32.Checked);
			});
		}

		private void btnStatusSaveOptions_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				bool win32 = chkStatusWin32.Checked;
				string logFile = txtStatusLogFile.Text;
				// Saving and restarting happen only when the Win32 flag or the log path differs
				// from the stored config.
				if (PSVAgentConfig.Local.StatusWin32 != win32 || PSVAgentConfig.Local.StatusLogFile != logFile)
				{
					PSVAgentConfig.Local.StatusWin32 = win32;
					if (!string.IsNullOrEmpty(logFile))
					{
						// A marker line is appended first, which also creates the file. If the
						// append throws, StatusWin32 is already changed but StatusLogFile is not
						// and the service is not restarted.
						File.AppendAllText(logFile, "; Log Configured: " + DateTimeUtil.NowDateTime() + "\r\n");
					}
					PSVAgentConfig.Local.StatusLogFile = logFile;
					w("Saved.");
					RestartWindowsService();
				}
				else
				{
					w("No changes.");
				}
			});
		}

		PjlUtil.PjlResponse GetUsbPjlStatus(string address, string model)
		{
			// Stays null when the lambda never assigns it: no status-type answer, or an exception
			// before one is found.
			PjlUtil.PjlResponse pjlStatus = null;
			TryCatch(() =>
			{
				using (PJLcomm conn = new PJLcomm(address))
				{
					// Both PJL INFO queries go out in one write, separated by CRLF, and their
					// answers are split by GetPjlResponses.
					string req = "@PJL INFO STATUS\r\n@PJL INFO OKISTATUS";
					string resp = conn.WriteRead(req);
					w(" PJL Response: " + resp);
					foreach (var pr in PjlUtil.GetPjlResponses(resp))
					{
						// Answers whose value is the quoted "?" are skipped. Of the remaining
						// status answers the last one wins, because each overwrites pjlStatus.
						if (pr.Value == @"""?""") continue;

						if (pr.IsStatus())
						{
							pjlStatus = pr;
						}
					}
				}
			});
			return pjlStatus;
		}

		private void btnJobLogsMonitor_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				Process.Start("VelrotroJobLogsMonitor.exe");
			});
		}

		private void btnInterfaceSave_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				SaveHttpOptions();
			});
		}
		private void btnTestPrint_Click(object sender, EventArgs e)
		{

		}

		private void btnGetPrintDevices_Click(object sender, EventArgs e)
		{
			TryCatch("Getting Print Devices List from PrintSuperVision Server", () =>
			{
				w("Done. " + SpConfigXml.UpdatePrintDevicesFromServer());
				UpdateCbSpPrintDevices();
			}, true, btnGetPrintDevices);
		}

		private void btnJobLogsStopLogs_Click(object sender, EventArgs e)
		{
			// The address is upper-cased before use, so a port typed in lower case is sent in
			// capitals.
			string port = txtJobLogsAddress.Text.ToUpper();
			if (String.IsNullOrEmpty(port))
			{
				w("Please enter USB port name or address of network print device");
				return;
			}
			TryCatch("Turning Off Job Logging on: " + port, () =>
			{
				TurnOffJobLogging(port);
			}, true, btnJobLogsStopLogs);
		}

		private void btnSpDirUserInfo_Click_1(object sender, EventArgs e)
		{
			// Reset before the download. The total printed afterwards is whatever countUsers holds
			// once the call returns.
			countUsers = 0;
			TryCatch("Getting DirUsers from Server...", () =>
			{
				Agent4Service.GetDirUserDataFromPsvServer(null, null, wDirUserInfo);
			}, true, btnSpDirUserInfo);
			w("Done. Total Users: " + countUsers);
		}

		private void btnSpFindCRs_Click(object sender, EventArgs e)
		{
			TryCatch("Find Authentication Device", () =>
			{
				SpFindCardReader();
			}, true, btnSpFindCRs);
		}

		private void btnCardReaderTest_Click(object sender, EventArgs e)
		{
			TryCatch("Testing Authentication Device", () =>
			{
				TestCardReader();
			}, true, btnCardReaderTest);
		}

		private void btnSpFindPrintDevices_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				SpFindPrintDevices(txtSpSubnet.Text, txtSpFromAddr.Text, txtSpToAddr.Text);
			}, true, btnSpFindPrintDevices);
			UpdateCbSpPrintDevices();
		}

		private void btnSpAssign_Click(object sender, EventArgs e)
		{
			string authDeviceType = cbSpAuthDeviceType.Text;
			string authDeviceAddress = cbSpAuthDevAddress.Text;
			if (String.IsNullOrEmpty(authDeviceAddress))
			{
				w("Please select a " + authDeviceType + " address");
				return;
			}
			// Adding "" turns a null selection into an empty string. Items are expected as
			// "address : description", so "PRN1 : Model" yields "PRN1".
			string selpp = lbSpPrintDevices.SelectedItem + "";
			int aIdx = selpp.IndexOf(" : ");
			// A missing separator gives -1 and a separator at the start gives 0; both count as no
			// usable print device.
			if (aIdx <= 0)
			{
				w("Please select a print device");
				return;
			}
			string printDeviceAddress = selpp.Substring(0, aIdx);
			TryCatch("Assigning Print Device " + printDeviceAddress + " to " + authDeviceType + " " + authDeviceAddress, () =>
			{
				w(SpConfigXml.AssignPrintDeviceToAuthDevice(authDeviceType, authDeviceAddress, printDeviceAddress));
			}, true, btnSpAssign);
			// Refreshes the assigned-printers label so it shows the new assignment.
			ShowAssignedPrinters();
		}

		private void btnSpViewConfig_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				ViewSpConfigXml();
				UpdateFromSpConfigXml();
			});
		}

		private void btnSpEditConfig_Click(object sender, EventArgs e)
		{
			TryCatch("Backup & Edit " + SpConfigXml.XmlFilePath, () =>
			{
				// A backup is made before Notepad opens, giving Restore a copy to return to after
				// a bad edit.
				SpConfigXml.Backup();
				Process.Start("notepad.exe", SpConfigXml.XmlFilePath);
			}, true, btnSpEditConfig);
		}

		private void btnSpRestore_Click(object sender, EventArgs e)
		{
			TryCatch("Restore " + SpConfigXml.BackupFilePath, () =>
			{
				SpConfigXml.Restore();
			}, true, btnSpReadConfig);
		}

		private void btnPrintServiceStart_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				AuthDeviceListener.ProcessDelegate ProcessEvent;
				// Started without a specific print device; the returned process delegate is not
				// used here.
				SpManager.Start(w, (SPPrintDeviceInfo)null, out ProcessEvent);
			});
		}

		private void btnPrintServiceStop_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				SpManager.Stop();
			});
		}

		private void btnSpServiceStatus_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				string resp = CallIpc("SecurePrintStatus");
				w("Secure Print Service Status: " + resp);

			}, true, btnSpServiceStatus);
		}

		private void chbWatchLog_CheckedChanged(object sender, EventArgs e)
		{
		}

		private void btnCreateSpQueue_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				// Port, queue and share are created in that order. If one step throws, the
				// remaining steps in the lambda are skipped and "Done." is not written.
				SavePrintPort();
				AddPrintQueue();
				SharePrintQueue();
				w("Done.");
			});
		}

		private void chkSpQueuesAdvanced_CheckedChanged(object sender, EventArgs e)
		{
			SetSpQueuesAdvanced();
		}

		private void SetSpQueuesAdvanced()
		{
			// The chained assignment gives every advanced queue control the checkbox state,
			// showing them together or hiding them together.
			lblSpQueuesAddress.Visible = lblSpQueuesPort.Visible =
				lblSpQueuesModel.Visible =
				txtWinPrintPortAddress.Visible = txtWinPrintPortNumber.Visible = cbPqDeviceModel.Visible =
				btnWinPrintPortSave.Visible = btnWinPrintQueueAdd.Visible =
				btnWinPrintQueueConfig.Visible = chkSpQueuesAdvanced.Checked;
		}

		private void cbSpAuthDevAddress_SelectedIndexChanged(object sender, EventArgs e)
		{
			ShowAssignedPrinters();
		}

		private void ShowAssignedPrinters()
		{
			string text = "";
			// An unknown device type maps to null, and an empty address leaves the label cleared.
			string dt = AuthDevice.AuthTypeName2XmlElementName(cbSpAuthDeviceType.Text);
			if (dt != null && !string.IsNullOrEmpty(cbSpAuthDevAddress.Text))
			{
				XmlElement e1 = SpConfigXml.GetElementIgnoreCase(dt, "address", cbSpAuthDevAddress.Text);
				// Shows the printDeviceAddresses attribute of the matching config element, or
				// nothing when no element matches.
				text = e1 == null ? "" : "Assigned Printers:\r\n" + e1.GetAttribute("printDeviceAddresses");
			}
			lblAssignedPrinters.Text = text;
		}

		private void btnWinJobLogs_List_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				ListWinJobLogs();
			});
		}

		private void ListWinJobLogs()
		{
			w("Windows Print Events");
			string[] cols = WinJobLogs.aWinJobLogColumnName;
			foreach (var job in WinJobLogs.EnumPrintJobs(""))
			{
				w("====");
				for (int i = 0; i < job.Count; i++)
				{
					// Fields beyond the known column names are labelled by index, for example
					// "[12]".
					string k = (i < cols.Length) ? cols[i] : "[" + i + "]";
					w(k + ": " + job[i]);
				}
			}
		}

		private void btnDbDirUserInfo_Click(object sender, EventArgs e)
		{
			FillDataGrid("DirUserInfo", txtUsersSearch.Text, btnDbPrintFiles, dgvUsers);
		}

		private void btnSpSaveUserCardID_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				SaveUserCardIdAndStatus(txtSpUsername.Text, txtSpCardID.Text, chkUserInactive.Checked);
			});
		}

		private void btnUsersDirectory_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				ReadDirectoryUsers();
			});
		}

		private void btnWebConfigIIS_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				ConfigureIIS();
			});
		}

		private void btnWebOpenApp_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				OpenWebApp();
			});
		}

		private void btnWebShowStatus_Click(object sender, EventArgs e)
		{
			TryCatch(() =>
			{
				ShowWebStatus();
			});
		}

		void ConfigureIIS()
		{
			// BaseDirectory normally ends with a separator, which is why "www" and "Data" are
			// appended without one.
			string instDir = AppDomain.CurrentDomain.BaseDirectory;
			string webDir = instDir + @"www";
			string dataDir = instDir + @"Data";

			using (Process iis = new Process())
			{
				iis.StartInfo.FileName = Path.Combine(instDir, "IIS", "IISTool.exe");

				// The site name and web directory are quoted because they may contain spaces. The
				// data folder is passed relative as ..\data.
				iis.StartInfo.Arguments = "\"/iissite:Default Web Site\" " +
					"/virtdir:AuPrint \"/webdir:" + webDir + "\" \"/folder:..\\data\"";

				// The tool is started and not waited for; disposing the Process object releases
				// the handle but leaves the tool running.
				iis.Start();
			}
		}

		void OpenWebApp()
		{
			string url = @"http://localhost/AuPrint/";
			Process.Start(url);		//open in default web browser
		}

		void ShowWebStatus()
		{
		}

		/// <summary>
		/// Standard Dispose pattern: the designer components are released only on explicit
		/// disposal, then the base Form cleans up.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
	}
}

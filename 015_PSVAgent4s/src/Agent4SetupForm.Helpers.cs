/*
 * The form's helpers scan a subnet for print devices over SNMP, read and import Active Directory
 * users into the database, set up Windows print ports and queues, query USB printers with PJL, and
 * start or stop the agent's Windows service. Progress goes to the txtW box through w. Long jobs
 * run on background threads (threadDirectoryUsers, tUSB), and their control updates go through
 * Invoke wrappers such as w, ChangeControlEnabled, SetCursor and ShowListRaw. Most actions run
 * inside TryCatch, which can show a wait cursor and disable a control, and logs any exception.
 * Fields such as bCancelReadDirectory, viewing and pjlRequest carry state between button clicks
 * and those threads.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.Security.Principal;
using System.Diagnostics;
using System.IO;
using PSVCore;
using Microsoft.Win32;
using nsoftware.IPWorksSSNMP;
using PSVCore.ActiveDirectory;
using PSVCore.Printing;
using PSVCore.PSVAgent;
using WinIoLibNet;

namespace PSVAgent4s
{
  public partial class Agent4SetupForm : System.Windows.Forms.Form
  {
    /// <summary>
    /// Reloads the card-reader address list: items from the "CardReader" section, sorted by
    /// "address", fill cbSpAuthDevAddress, and then the assigned printers are shown again.
    /// </summary>
    void UpdateCbSpAuthDevices()
    {
      string section = "CardReader";
      var settings = SpConfigXml.GetSortedItems(section, "address", "printDeviceAddresses");
      PopulateComboBox(cbSpAuthDevAddress, settings, false, true);
      ShowAssignedPrinters();
    }

    delegate void AddAuthDeviceAddressDelegate(string addr);

    public delegate void NoArgDelegate();

    public delegate void OneStrArgDelegate(string s);

    delegate string SetControlTextDelegate(Control c, string s);

    void SpFindPrintDevices(string subnet, string fromAddr, string toAddr)
    {
      int delay = ReadSpDelayMsec();
      // A negative value from ReadSpDelayMsec ends the scan before any address is polled.
      if (delay < 0) return;

      if (!subnet.EndsWith(".")) subnet += ".";
      w("Find Print Devices from: " + subnet + fromAddr + " to: " + subnet + toAddr + " Delay msec: " + delay + " ... ");
      List<string> devaddrs = new List<string>();
      // Non-numeric host text makes int.Parse throw. If fromAddr is greater than toAddr, the list
      // stays empty and nothing is polled.
      for (int i = int.Parse(fromAddr); i <= int.Parse(toAddr); i++)
      {
        devaddrs.Add(subnet + i);
      }
      var devs = SnmpMgrUtil.PollPrintDevices(devaddrs, delay);
      // With wupdated true, every device found is written to the config and the file is saved
      // after the loop.
      bool wupdated = true;
      foreach (var item in devs)
      {
        var dev = item.Value;
        w(dev.address + " : " + dev.model + " : " + dev.macAddress);

        if (wupdated)
        {
          SpConfigXml.UpdatePrintDevice(dev);
        }
      }
      w("Find print devices completed.");
      if (wupdated)
      {
        // Saving once after the loop writes all device updates in a single pass.
        SpConfigXml.Save();
      }

    }

    /// <summary>
    /// Loads the file again before printing it, so the log shows what is on disk now. A line break
    /// is added after each '&gt;' to make the XML readable.
    /// </summary>
    void ViewSpConfigXml()
    {
      w(SpConfigXml.XmlFilePath);
      SpConfigXml.Load();
      w(SpConfigXml.xd.OuterXml.Replace(">", ">\r\n"));
    }

    /// <summary>
    /// Works as a toggle. When no worker is running, it copies the checkboxes and search text into
    /// fields and, after confirmation, starts ImportUsers on a background thread. While a worker
    /// runs, a confirmed click only sets bCancelReadDirectory, which the worker checks before each
    /// user.
    /// </summary>
    private void ReadDirectoryUsers()
    {
      if (threadDirectoryUsers == null)
      {
        // The checkbox values are copied into fields on the UI thread, so the worker reads these
        // fields rather than the controls.
        bUsersImport = chkUsersImport.Checked;
        bUsersDisabled = chkUsersDisabled.Checked;
        titleDirectoryUsers = "Read" + (bUsersImport ? " and Import " : "") + " Users from Active Directory";

        if (System.Windows.Forms.MessageBox.Show("This may take a while. Continue?", titleDirectoryUsers, MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.No) return;
        searchUsers = txtUsersSearch.Text;
        threadDirectoryUsers = new System.Threading.Thread(ImportUsers);
        // A background thread does not keep the process alive after the form closes.
        threadDirectoryUsers.IsBackground = true;
        threadDirectoryUsers.Start();
      }
      else
      {
        if (System.Windows.Forms.MessageBox.Show("Cancel?", titleDirectoryUsers, MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.No) return;
        w("Canceling " + titleDirectoryUsers + "...");
        bCancelReadDirectory = true;
      }
    }

    /// <summary>
    /// Walks every Active Directory user, filters by the search text and logs each match. When
    /// importing, it inserts new users into DirUserInfo or refreshes changed ones, all over one
    /// database connection. The button reads "Cancel" during the run. The finally block restores
    /// its old text and clears threadDirectoryUsers, so the next click starts a new run.
    /// </summary>
    void ImportUsers()
    {
      string currentText = null;
      try
      {
        w(titleDirectoryUsers + ": " + searchUsers + " Please wait...");
        // The flag is reset here, so a cancel left over from an earlier run does not stop this run
        // at once.
        bCancelReadDirectory = false;
        currentText = SetControlText(btnUsersDirectory, "Cancel");

        int total = 0;
        int countAdded = 0;
        int countUpdated = 0;
        int totalMatch = 0;

        using (var pdb = EditionOption.NewPsvDatabase())
        {
          foreach (ADUser adu in ADUtil.GetUsers())
          {
            if (bCancelReadDirectory)
            {
              w("Canceled " + titleDirectoryUsers);
              // Returning here still runs the finally block, which restores the button and clears
              // the thread field, but the summary line is skipped.
              return;
            }

            total++;
            // Writes a progress marker every 100 users read, counted before any filter, e.g. "#
            // 200#".
            if (total % 100 == 0) w("# " + total + "#");

            // Users with no user name or no display name are skipped but still counted in total.
            if (string.IsNullOrEmpty(adu.UserName) || string.IsNullOrEmpty(adu.DisplayName))continue;
            // Disabled users are dropped here only when neither import nor include-disabled is
            // checked. In an import run they go on to the match step and are handled below.
            if (!bUsersImport && !bUsersDisabled && adu.isDisabled)continue;

            // Joining the groups with "; " lets one IndexOf call match the search text in any
            // group name.
            string userGroups = adu.UserGroups == null ? "" : String.Join("; ", adu.UserGroups);

            // An empty search matches everyone. Otherwise a match is a case-insensitive substring
            // of the user name, the display name or the joined groups.
            if (string.IsNullOrEmpty(searchUsers)
              || adu.UserName.IndexOf(searchUsers, StringComparison.InvariantCultureIgnoreCase) >=0
              || adu.DisplayName.IndexOf(searchUsers, StringComparison.InvariantCultureIgnoreCase)>=0
              || userGroups.IndexOf(searchUsers, StringComparison.InvariantCultureIgnoreCase) >=0
              )
            {
              totalMatch++;
              w(total+". " + adu.UserName + " : " + adu.DisplayName + " : "+ (adu.isDisabled?"Disabled":"Active") + " : " + userGroups + " : " + adu.Email+" .");


              if (bUsersImport)
              {
                // Each user is saved in its own TryCatch, so a database error is logged and the
                // loop moves on to the next user.
                TryCatch(()=>
                {
                  var dui = DirUserInfo.Db.Select(pdb, "UserName", adu.UserName);
                  // Groups longer than 255 characters are shortened with Left(255). The shortened
                  // value is used both in the insert and in the comparison with the stored record.
                  if (userGroups.Length>255)userGroups=userGroups.Left(255);
                  var status = adu.isDisabled? DirUserInfo.Statuses.Inactive: DirUserInfo.Statuses.Active;
                  
                  if (dui == null)
                  {
                    // A new disabled user is inserted only when include-disabled is checked. An
                    // existing record is updated either way, so a user disabled in the directory
                    // gets status Inactive.
                    if (!adu.isDisabled || bUsersDisabled)
                    {
                      DirUserInfo.Db.Insert(pdb, new DirUserInfo { UserName = adu.UserName, Name = adu.DisplayName, UserGroups = userGroups, Email = adu.Email, Created = DateTime.Now, Status= status, LastUpdated = DateTime.Now });
                      w(" ==> Added");
                      countAdded++;
                    }
                  }
                  else
                  {
                    // A change of name, groups, email or status triggers a write of all of them.
                    if(dui.Name!=adu.DisplayName || dui.UserGroups != userGroups || dui.Email != adu.Email || dui.Status != status)
                    {
                      dui.Name = adu.DisplayName;
                      dui.UserGroups = userGroups;
                      dui.Email = adu.Email;
                      dui.LastUpdated = DateTime.Now;
                      dui.Status = status;
                      DirUserInfo.Db.Update(pdb, dui);
                    }
                    
                    // countUpdated counts every existing record that matched, whether or not any
                    // field differed and a write took place.
                    w(" ==> Updated");
                    countUpdated++;
                  }
                }
                );

              }

            }
          }
        }

        // The Added and Updated counts appear only in an import run.
        w("=== Completed " + titleDirectoryUsers+" Total: "+total+" Match: "+totalMatch + (bUsersImport?" Added: "+countAdded+" Updated: "+countUpdated:""));
      }
      catch (Exception ex)
      {
        // Exceptions raised outside the per-user TryCatch, for example by GetUsers or
        // NewPsvDatabase, end the whole run here.
        wError(ex);
      }
      finally
      {
        threadDirectoryUsers = null;
        SetControlText(btnUsersDirectory, currentText);
      }
    }

    /// <summary>
    /// Trims both values and treats null as empty. An empty user name only writes a prompt to the
    /// log. An empty card ID is saved only after the user confirms it.
    /// </summary>
    void SaveUserCardIdAndStatus(string username, string cardID, bool isInactive)
    {
      username = username == null ? "" : username.Trim();
      cardID = cardID == null ? "" : cardID.Trim();

      if (username == "")
      {
        w("Username?");
        return;
      }

      if (cardID == "" && System.Windows.Forms.MessageBox.Show("CardID is empty. Save?", "Save DirUser CardID", MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.No)
      {
        return;
      }

      w("Saving DirUser Username: " + username + " CardID: " + cardID + "");

      using (var pdb = EditionOption.NewPsvDatabase())
      {
        DirUserInfo.Db.SaveCardIdAndStatus(pdb, username, cardID, isInactive);
      }
    }


    /// <summary>
    /// Appends text to the log from any thread; when called off the UI thread it calls itself again
    /// through Invoke, which waits for the UI thread. Text ending in ": " gets no line break, so
    /// the next call continues the same line, as with "Windows Service Status: " followed by the
    /// status.
    /// </summary>
    void w(string s)
    {
      if (txtW.InvokeRequired)
      {
        this.Invoke(new OneStrArgDelegate(w), s);
        return;
      }

      txtW.AppendText(s);

      if (!s.EndsWith(": ")) txtW.AppendText("\r\n");

      // Refreshing repaints the box at once, so messages appear even while the UI thread is busy
      // inside a long TryCatch action.
      txtW.Refresh();
    }

    /// <summary>
    /// Writes the exception's full ToString text, and in debug mode also writes the stack trace on
    /// its own.
    /// </summary>
    void wError(Exception ex)
    {
      w("Error: " + ex);
      if (debug) w(ex.StackTrace);
    }

    public delegate void ChangeControlEnabledDelegate(Control c, bool enabled);

    /// <summary>
    /// Moves to the UI thread when called from a worker, like w does, then sets Enabled and
    /// repaints the control.
    /// </summary>
    void ChangeControlEnabled(Control c, bool enabled)
    {
      if (c.InvokeRequired)
      {
        this.Invoke(new ChangeControlEnabledDelegate(ChangeControlEnabled), c, enabled);
        return;
      }
      c.Enabled = enabled;
      c.Refresh();
    }

    protected void TryCatch(NoArgDelegate code)
    {
      TryCatch(null, code, false, null);
    }

    protected void TryCatch(NoArgDelegate code, bool busyCursor)
    {
      TryCatch(null, code, busyCursor, null);
    }

    protected void TryCatch(NoArgDelegate code, bool busyCursor, Control controlToDisableEnable)
    {
      TryCatch(null, code, busyCursor, controlToDisableEnable);
    }

    /// <summary>
    /// The shorter overloads all call this one with msg set to null. The cursor and the control are
    /// changed before the action runs, and the finally block restores both even after an exception.
    /// Errors go to TraceUtil, and only the message is written to the log, unlike wError, which
    /// writes the full exception text.
    /// </summary>
    protected void TryCatch(string msg, NoArgDelegate code, bool busyCursor, Control controlToDisableEnable)
    {
      try
      {
        if (busyCursor) this.SetCursor(System.Windows.Forms.Cursors.WaitCursor);
        if (!string.IsNullOrEmpty(msg)) w(msg);
        // Disabling the control while the action runs blocks a second click until the first one
        // finishes.
        if (controlToDisableEnable != null) ChangeControlEnabled(controlToDisableEnable, false);
        code();
      }
      catch (Exception ex)
      {
        TraceUtil.LogError(ex);
        w("Error: " + ex.Message);
        if (debug) w(ex.StackTrace);
      }
      finally
      {
        if (busyCursor) this.SetCursor(System.Windows.Forms.Cursors.Default);
        if (controlToDisableEnable != null) ChangeControlEnabled(controlToDisableEnable, true);
      }
    }

    public delegate void SetCursorDelegate(System.Windows.Forms.Cursor cursorValue);

    /// <summary>
    /// Follows the same pattern as w: off the UI thread it calls itself again through Invoke, and
    /// only then sets the form's cursor.
    /// </summary>
    void SetCursor(System.Windows.Forms.Cursor cursorValue)
    {
      if (this.InvokeRequired)
      {
        this.Invoke(new SetCursorDelegate(SetCursor), cursorValue);
        return;
      }

      this.Cursor = cursorValue;
    }

    /// <summary>
    /// Fills the driver combo with the keys from LocalVelrotroDrivers and selects the first one. If
    /// the result is empty, the combo stays blank because its text was cleared first.
    /// </summary>
    void GetSpQueuesPrintDrivers()
    {
      cbWinPrintDriver.Items.Clear();
      this.cbWinPrintDriver.Text = null;
      foreach (var name in PQDPSetup.LocalVelrotroDrivers().Keys)
      {
        cbWinPrintDriver.Items.Add(name);
      }
      if (cbWinPrintDriver.Items.Count>0)
      {
        cbWinPrintDriver.SelectedIndex = 0;
      }
    }

    void SharePrintQueue()
    {
      var printerPortAddress = txtWinPrintPortAddress.Text;
      var printerPortNumber = txtWinPrintPortNumber.Text;
      string winPrintPortName = printerPortAddress + ":" + printerPortNumber;
      w(WinPrint.ConfigWinPrintQueue(txtWinPrintQueueName.Text, txtWinPrintShareName.Text, winPrintPortName, txtWinPrintLocation.Text, txtWinPrintComment.Text));
    }

    void AddPrintQueue()
    {
      var printerPortAddress = txtWinPrintPortAddress.Text;
      var printerPortNumber = txtWinPrintPortNumber.Text;
      string winPrintPortName = printerPortAddress + ":" + printerPortNumber;
      var s = WinPrint.AddWinPrintQueue(txtWinPrintQueueName.Text, cbWinPrintDriver.Text, winPrintPortName);
      w(s);
    }

    void SavePrintPort()
    {
      var printerPortAddress = txtWinPrintPortAddress.Text;
      var printerPortNumber = txtWinPrintPortNumber.Text;
      // Every listener saved from this form gets the protocol "hold".
      var printerPortProtocol = "hold";
      var printerPortDeviceModel = cbPqDeviceModel.Text;
      string winPrintPortName = printerPortAddress + ":" + printerPortNumber;

      // The Windows port is saved first and the listener entry second. The config write runs
      // whatever text the port save returns, because that text is only logged.
      w(WinPrint.SaveWinPrintPort(winPrintPortName, printerPortAddress, printerPortNumber));
      SpConfigXml.SavePrintListener(printerPortAddress, printerPortNumber, printerPortProtocol, printerPortDeviceModel);
    }

    /// <summary>
    /// First logs each USB port with a known device model, along with its print queues. A second
    /// pass requests PJL status from each of those ports and passes the response to
    /// ProcessPjlStatus to set the queue status. Ports whose request returns null are skipped.
    /// </summary>
    void GetUsbStatusAndUpdateWindowsQueues(bool updatePQ)
    {
      PjlStatusMonitor.FindUsbPorts();
      foreach (var pair in PjlStatusMonitor.sdPorts)
      {
        var port = pair.Value;
        if (port.deviceModel != null)
        {
          w("Port: " + port.port + " : " + port.deviceModel);
          foreach (var pq in port.queues)
          {
            w("   Print Queue: " + pq.name + "   Driver: " + pq.driver);
          }

        }
      }

      foreach (var pair in PjlStatusMonitor.sdPorts)
      {
        var port = pair.Value;
        if (port.deviceModel != null)
        {
          w("----- " + port.port + " : " + port.deviceModel);
          var resp = GetUsbPjlStatus(port.port, port.deviceModel);
          if (resp != null)
          {
            w("* Display: " + String.Join(", ", resp.Status.Displays));
            w("* PJL Status Codes: " + String.Join(", ", resp.Status.Codes));

            w("Setting Print Queues Status...");
            PjlStatusMonitor.ProcessPjlStatus(port.port, resp);
          }
        }
      }
      w("Done.");
    }

    private void btnClearW_Click(object sender, EventArgs e)
    {
      TryCatch(() =>
      {
        this.txtW.Clear();
      });
    }

    /// <summary>
    /// Lists the USB ports in cbUsbPorts and logs each one. The first port becomes the combo text
    /// only if the text is empty.
    /// </summary>
    private void UsbDiscovery()
    {
      w("USB Discovery...");

      this.cbUsbPorts.Items.Clear();
      foreach (var port in LocalPorts.GetPorts(WinIoLibNetPortType.USB))
      {
        if (String.IsNullOrEmpty(cbUsbPorts.Text)) cbUsbPorts.Text = port;
        cbUsbPorts.Items.Add(port);
        w(port);
      }
    }

    /// <summary>
    /// Stops any earlier USB thread before starting a new one, so only one PJL exchange runs at a
    /// time. The port and the parse flag are copied into fields for PjlWriteReadThread.
    /// </summary>
    private void StartPjlThread()
    {
      ClearListView();
      AbortUsbThread();

      this.usbport = cbUsbPorts.Text;
      bParsePjl = chkUsbParsePjl.Checked;
      ShowListRaw(new List<string> { "Port", usbport });

      w("Connecting to " + usbport + " ... ");
      tUSB = new System.Threading.Thread(PjlWriteReadThread);
      tUSB.IsBackground = true;
      tUSB.Start();
    }


    /// <summary>
    /// Works as a toggle. While viewing, a click stops the USB thread and resets the button.
    /// Otherwise it builds the request from the assistant's PJL commands plus an ECHO of the
    /// current time, then starts the thread.
    /// </summary>
    private void btnPrinterView_Click(object sender, EventArgs e)
    {
      TryCatch(() =>
      {
        if (viewing)
        {
          AbortUsbThread();
          viewing = false;
          SetViewButtonText("View");
          return;
        }

        var pjl = PSVCore.Assistant.AssistantPJLs();
        pjl += "@PJL ECHO " + DateTime.Now;
        this.pjlRequest = pjl;
        StartPjlThread();
        SetViewButtonText("Cancel");
        this.viewing = true;
      });
    }

    void AbortUsbThread()
    {
      TryCatch(() =>
      {
        if (tUSB != null)
        {
          if (PSVAgentConfig.Local.DEBUG) w("Previous thread state: " + tUSB.ThreadState);
          if (tUSB.IsAlive)
          {
            w("Stopping previous connection ...");
            tUSB.Abort();
            // Waits one second after the abort before the caller goes on to start a new
            // connection.
            System.Threading.Thread.Sleep(1000);
            w("Done.");
          }
        }
      });
    }


    void SetViewButtonText(string s)
    {
      if (btnPrinterView.InvokeRequired)
      {
        this.Invoke(new OneStrArgDelegate(SetViewButtonText), s);
        return;
      }
      btnPrinterView.Text = s;
      btnPrinterView.Refresh();
    }

    /// <summary>
    /// Runs on tUSB. It sends the request, logs the response and clears viewing. If parsing was
    /// chosen, it then fills the list view.
    /// </summary>
    void PjlWriteReadThread()
    {
      TryCatch(() =>
      {
        w("Getting data from: " + usbport);
        w("Request: " + pjlRequest);
        string response = WriteReadPjl(usbport, pjlRequest);

        w("Response: " + response);

        viewing = false;

        if (bParsePjl)
        {
          w("Received data");
          this.ParsePJL(usbport, response);
        }
      });
    }

    /// <summary>
    /// Opens a PJLcomm to the address, sends the request and returns the reply; the using block
    /// disposes the connection even if WriteRead throws. In debug mode it also logs the request,
    /// the elapsed time and the response length.
    /// </summary>
    string WriteReadPjl(string address, string pjlRequest)
    {
      using (PJLcomm com = new PJLcomm(address))
      {
        if (debug)
        {
          w("PJL Request " + address + ": \r\n" + pjlRequest);
        }

        DateTime d1 = DateTime.Now;
        string strResponse = com.WriteRead(pjlRequest);
        if (debug)
        {
          w("PJL Response: time=" + DateTime.Now.Subtract(d1));
          if (strResponse != null) w(" length=" + strResponse.Length + "\r\n" + strResponse);
        }

        return strResponse;
      }
    }


    /// <summary>
    /// Parses the reply into title/value pairs and adds each pair as one list row. The parser's
    /// messages reach the log through wEvent.
    /// </summary>
    void ParsePJL(string address, string strResponse)
    {
      PjlDataUtil avu = new PjlDataUtil();

      avu.wEvent += w;
      avu.debug = debug;

      Dictionary<string, string> codes;
      foreach (var a in avu.ParsePJL(strResponse, out codes))
      {
        List<string> raw = new List<string>();
        raw.Add(a.title);
        raw.Add(a.value);
        ShowListRaw(raw);
      }
    }


    void ClearListView()
    {
      if (lvPrinterData.InvokeRequired)
      {
        this.Invoke(new NoArgDelegate(ClearListView));
        return;
      }
      lvPrinterData.Items.Clear();
    }

    public delegate void ShowListRawDelegate(List<string> raw);

    /// <summary>
    /// The first entry becomes the row text and the rest become subitems. For example, {"Port",
    /// "USB001"} puts "Port" in column one and "USB001" in column two. An empty list throws at
    /// raw[0].
    /// </summary>
    void ShowListRaw(List<string> raw)
    {
      if (lvPrinterData.InvokeRequired)
      {
        this.Invoke(new ShowListRawDelegate(ShowListRaw), raw);
        return;
      }
      var li = lvPrinterData.Items.Add(raw[0]);
      for (int i = 1; i < raw.Count; i++) li.SubItems.Add(raw[i]);
    }

    /// <summary>
    /// Reads the device ID of the selected USB port and logs three things: the raw reply between
    /// '#' marks, each parsed key and value, and a summary of the model.
    /// </summary>
    private void btnPrintersDeviceID_Click(object sender, EventArgs e)
    {
      TryCatch(() =>
      {
        string connectionString = cbUsbPorts.Text;
        DeviceID did = new DeviceID(connectionString);
        w("\r\n" + connectionString + " Device ID: #" + did.response + "#");
        foreach (var pair in did.parsed)
        {
          w(pair.Key + " = " + pair.Value);
        }
        w("IsVelrotro: " + did.IsVELROTRO + " Model: " + did.Model + " HasPJL: " + did.HasPJL);
      });
    }

    void ShowServiceStatus()
    {
      // The message ends in ": ", so w writes the status on the same line.
      TryCatch("Windows Service Status: ", () =>
      {
        lblServiceStatus.Text = WinServiceUtil.GetStatus("PrintSuperVision Agent");
        w(lblServiceStatus.Text);
      }, true, btnServiceRefreshStatus
      );
    }

    void StartWindowsService()
    {
      TryCatch("Starting Windows Service...", () =>
      {
        WinServiceUtil.StartService("PrintSuperVision Agent");
      }, true, btnServiceStart);
    }

    void StopWindowsService()
    {
      TryCatch("Stopping Windows Service...", () =>
      {
        var status = WinServiceUtil.GetStatus("PrintSuperVision Agent");
        // The stop is sent only when the status is "Running", so a service that is already stopped
        // is left alone.
        if (status == "Running") WinServiceUtil.StopService("PrintSuperVision Agent");
      }, true, btnServiceStop);
    }

    /// <summary>
    /// Stops, starts and refreshes the status in that order on the calling thread. Each step has
    /// its own TryCatch, so a failed stop still lets the start run.
    /// </summary>
    void RestartWindowsService()
    {
      StopWindowsService();
      StartWindowsService();
      ShowServiceStatus();
    }

  }

}

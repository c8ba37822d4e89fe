/*
 * Fills a ListView with one row per print queue, showing name, address, driver, action and share.
 * A queue that has a print listener in SpConfigXml shows the listener's address and actions; other
 * queues show their own address and "print". The optional combo box lists each distinct address
 * with the model first seen there.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using PSVCore;
using PSVCore.Printing;

namespace PSVAgent4s
{
    public class SP_MFP
    {
        public static void ListPrintQueues(ListView lvQueues, ComboBox cbAddress)
        {
            lvQueues.Clear();
            lvQueues.Columns.Add("Name", 300);
            lvQueues.Columns.Add("Address", 150);
            lvQueues.Columns.Add("Driver", 200);
            lvQueues.Columns.Add("Action", 100);
            lvQueues.Columns.Add("Share", 200);
            string[] snmpDevices = new[] { "MB460", "MB470", "MB480" };

            // The sorted dictionary puts combo entries in address order and keeps the first model
            // per address. Empty and loopback addresses are excluded.
            SortedDictionary<string, string> address2model = new SortedDictionary<string, string>();

            foreach (PQDPSetup.PrintQueue pqInfo in PQDPSetup.EnumPrintQueues(snmpDevices))
            {
                var lvItem = lvQueues.Items.Add(pqInfo.name);

                var spAction = GetPortAction(pqInfo.address, pqInfo.port, pqInfo.model);
                lvItem.SubItems.Add(spAction != null ? spAction.address : pqInfo.address);
                lvItem.SubItems.Add(pqInfo.driver);
                lvItem.SubItems.Add(spAction != null ? spAction.actions : "print");
                if (!string.IsNullOrEmpty(pqInfo.address) &&
                    pqInfo.address != "127.0.0.1" &&
                    ! address2model.ContainsKey(pqInfo.address)
                    )
                {
                    address2model[pqInfo.address] = pqInfo.model;
                }
            }

            // A null combo box is allowed; only the list view is filled in that case.
            if (cbAddress != null)
            {
                cbAddress.Items.Clear();
                foreach (KeyValuePair<string, string> a2m in address2model)
                {
                    cbAddress.Items.Add(a2m.Key + " (" + a2m.Value + ")");
                }
            }
        }

        private class SpAction
        {
            public string address;
            public string actions;
        }

        /// <summary>
        /// Returns null when there is no listener for address and port. Otherwise the address is
        /// "address:port", replaced by the control-panel addresses of every print device of the
        /// model that has one, joined by ';'. For example, two such devices A and B give "A;B".
        /// </summary>
        private static SpAction GetPortAction(string address, string port, string model)
        {
            SpConfigXml.PrintListener pl = SpConfigXml.GetPrintListener(address, port);
            if (pl == null)
                return null;

            SpAction spAction = new SpAction
            {
                address = address + ":" + port,
                actions = "SP " + pl.actions
            };

            string cpAddress = null;
            foreach (SpConfigXml.PrintDevice pd in SpConfigXml.EnumPrintDevices(model))
            {
                var cp = SpConfigXml.GetControlPanel(pd.address);
                if (cp != null)
                    cpAddress += (cpAddress != null ? ";" : null) + cp.address;
            }
            if (cpAddress != null)
                spAction.address = cpAddress;

            return spAction;
        }
    }
}

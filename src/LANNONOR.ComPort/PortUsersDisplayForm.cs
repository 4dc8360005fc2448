/*
 * Builds a details-view ListView in code with seven columns. Each time the form loads, it fills
 * the list with one row per PortUser from the Portusers values of a newly created Pool, turning
 * each field to text with ToString.
 */
using System;
using System.Windows.Forms;

namespace LANNONOR.ComPort
{
    /// <summary>
    /// Dialog listing the Pool's port users: port, description, baud, stop bits, DTR, RTS and
    /// whether the use is exclusive.
    /// </summary>
    public class PortUsersDisplayForm : Form
    {
        private ListView users;

        public PortUsersDisplayForm()
        {
            users = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };
            foreach (string heading in new[] { "Port", "Description", "Baud", "Stop bits", "DTR", "RTS", "Exclusive" })
            {
                // The Description column is 200 pixels wide and every other column is 70.
                users.Columns.Add(heading, heading == "Description" ? 200 : 70);
            }
            Controls.Add(users);
            Text = "Com port users";
            Width = 640;
            Height = 300;
            Load += PortUsersDisplayForm_Load;
        }

        private void PortUsersDisplayForm_Load(object sender, EventArgs e)
        {
            // Clearing the list first means a repeated Load replaces the rows instead of appending
            // duplicates.
            users.Items.Clear();
            foreach (PortUser user in new Pool().Portusers.Values)
            {
                users.Items.Add(new ListViewItem(new[] { user.portname, user.description, user.Baudrate.ToString(), user.Stopbits.ToString(),
                    user.UsingDTR.ToString(), user.UsingRTS.ToString(), user.Exclusive.ToString() }));
            }
        }
    }
}

/*
 * A WPF dialog that asks for a user name and password, can show the password as plain text or
 * masked, and afterwards reports whether it was confirmed and whether the values differ from those
 * preset. Callers set User and Password before showing it, then read Canceled, and read User and
 * Password before Changed, because only those getters set the changed flag.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace LANNONOR.WPFUtilForms
{
    /// <summary>
    /// Interaction logic for PromptUserAndPassForm.xaml
    /// </summary>
    public partial class PromptUserAndPassForm : Window
    {
        private bool _changed = false;
        /// <summary>
        /// Starts true, so any close other than the OK button counts as canceled.
        /// </summary>
        private bool _canceled = true;
        private string origUser = null;
        private string origPass = null;

        public string User
        {
            get 
            {
                // Both sides are trimmed, so edits to surrounding whitespace alone do not count as
                // a change; once set, the flag is never cleared.
                if (txtUser.Text.Trim() != (origUser ?? "").Trim())
                    _changed = true;
                return txtUser.Text.Trim(); 
            }
            set
            {
                txtUser.Text = value ?? "";
                origUser = value ?? "";
            }
        }
        
        public string Password
        {
            get
            {
                // Reads whichever control is currently visible.
                string pass = (txtPass.Visibility == System.Windows.Visibility.Visible ? txtPass.Text ?? "" : passwordBox.Password ?? "");
                if ((pass ?? "").Trim() != (origPass ?? "").Trim())  
                    _changed = true;
                return pass.Trim();
            }
            set
            {
                passwordBox.Password = value ?? "";
                txtPass.Text = value ?? "";
                origPass = value;
            }
        }

        public string Status
        {
            get { return txtBlockStatus.Text; }
            set { txtBlockStatus.Text = value; }
        }

        public bool Changed
        {
            get { return _changed; }
        }

        public bool Canceled
        {
            get { return _canceled; }
        }

        public PromptUserAndPassForm()
        {
            InitializeComponent();
        }

        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
            this._canceled = false;
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private void chkShowPass_Checked(object sender, RoutedEventArgs e)
        {
            // Showing the password clears the plain-text box instead of copying the masked
            // password into it.
            txtPass.Text = "";
            txtPass.Visibility = System.Windows.Visibility.Visible;
            passwordBox.Visibility = System.Windows.Visibility.Hidden;
        }

        private void chkShowPass_Unchecked(object sender, RoutedEventArgs e)
        {
            txtPass.Visibility = System.Windows.Visibility.Hidden;
            passwordBox.Visibility = System.Windows.Visibility.Visible;
        }

        private void txtPass_LostFocus(object sender, RoutedEventArgs e)
        {
            // Copies text typed while visible into the masked box, so unchecking keeps it.
            passwordBox.Password = txtPass.Text;
        }
    }
}

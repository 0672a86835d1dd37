/*
 * Modal dialog that lets the user pick a scheduling interval of 1 to 168 hours. On load it fills
 * the combo box with "N hour" entries and preselects the TimeInterval value read from a 64-bit
 * HKLM registry key, ignoring any failure. Schedule parses the leading number of the combo text,
 * so typed values work too. A valid number is stored in UserInput with DialogResult.OK; anything
 * else shows a message and keeps the dialog open.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace CyteVik
{
    public class StyledInputDialog : DevComponents.DotNetBar.Office2007Form
    {
        private IContainer components = null;
        private Label label1;
        private ComboBox dpTime;
        private DevComponents.DotNetBar.ButtonX btnSchedule;
        private DevComponents.DotNetBar.ButtonX button2;

        /// <summary>
        /// Stays null unless Schedule accepts a value, so read it only after DialogResult is OK.
        /// </summary>
        public int? UserInput { get; private set; }

        public StyledInputDialog() => this.InitializeComponent();

        private void StyledInputDialog_Load(object sender, EventArgs e)
        {
            // Entries run from 1 to 168, the same bounds btnSchedule_Click enforces.
            for (int index = 1; index < 169; ++index)
                this.dpTime.Items.Add(index.ToString() + " hour");
            try
            {
                string name = "SOFTWARE\\WOW6432Node\\FENROTOR World\\FENROTOR FlexReport Core\\LDAP\\AzureAccessToken\\";
                using (Microsoft.Win32.RegistryKey baseKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64))
                {
                    using (Microsoft.Win32.RegistryKey key = baseKey.OpenSubKey(name))
                    {
                        if (key == null)
                            return;
                        // If TimeInterval is missing or not a string, the cast gives null and the
                        // text becomes " hour", which Schedule rejects.
                        this.dpTime.Text = key.GetValue("TimeInterval") as string + " hour";
                    }
                }
            }
            catch (Exception ex)
            {
            }
        }

        private void btnSchedule_Click(object sender, EventArgs e)
        {
            try
            {
                int result;
                // Uses the text before the first space, e.g. "24 hour" gives 24, while "200 hour"
                // parses but fails the range check.
                if (int.TryParse(this.dpTime.Text.Split(' ')[0], out result) && result >= 1 && result <= 168)
                {
                    this.UserInput = result;
                    this.DialogResult = DialogResult.OK;
                    this.Close();
                }
                else
                {
                    MessageBox.Show("Please select valid time interval", "Valid Input Required", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Please select valid time interval", "Valid Input Required", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        private void button2_Click(object sender, EventArgs e)
        {
            // UserInput is left unchanged on cancel.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
                this.components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(StyledInputDialog));
            this.label1 = new Label();
            this.dpTime = new ComboBox();
            this.btnSchedule = new DevComponents.DotNetBar.ButtonX();
            this.button2 = new DevComponents.DotNetBar.ButtonX();
            this.SuspendLayout();
            this.label1.AutoSize = true;
            this.label1.Location = new Point(33, 16);
            this.label1.Margin = new Padding(2, 0, 2, 0);
            this.label1.Name = "label1";
            this.label1.Size = new Size(68, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Time Interval";
            this.dpTime.FormattingEnabled = true;
            this.dpTime.Location = new Point(35, 45);
            this.dpTime.Margin = new Padding(2, 2, 2, 2);
            this.dpTime.Name = "dpTime";
            this.dpTime.Size = new Size(169, 21);
            this.dpTime.TabIndex = 1;
            this.btnSchedule.AccessibleRole = AccessibleRole.PushButton;
            this.btnSchedule.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.btnSchedule.Location = new Point(35, 83);
            this.btnSchedule.Name = "btnSchedule";
            this.btnSchedule.Size = new Size(77, 20);
            this.btnSchedule.TabIndex = 2;
            this.btnSchedule.Text = "Schedule";
            this.btnSchedule.Click += new EventHandler(this.btnSchedule_Click);
            this.button2.AccessibleRole = AccessibleRole.PushButton;
            this.button2.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.button2.Location = new Point(126, 83);
            this.button2.Name = "button2";
            this.button2.Size = new Size(77, 20);
            this.button2.TabIndex = 3;
            this.button2.Text = "Cancel";
            this.button2.Click += new EventHandler(this.button2_Click);
            this.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = Color.FromArgb(194, 217, 247);
            this.ClientSize = new Size(256, 137);
            this.Controls.Add(this.button2);
            this.Controls.Add(this.btnSchedule);
            this.Controls.Add(this.dpTime);
            this.Controls.Add(this.label1);
            this.DoubleBuffered = true;
            this.Icon = (Icon)componentResourceManager.GetObject("$this.Icon");
            this.Margin = new Padding(2, 2, 2, 2);
            this.MaximizeBox = false;
            this.MaximumSize = new Size(272, 176);
            this.MinimizeBox = false;
            this.MinimumSize = new Size(272, 176);
            this.Name = nameof(StyledInputDialog);
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Schedule time interval";
            this.Load += new EventHandler(this.StyledInputDialog_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}

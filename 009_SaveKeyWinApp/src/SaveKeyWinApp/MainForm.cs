/*
 * Collects license keys in a Windows Forms dialog and passes them to SaveKeyToRegistryCommand. On
 * load the trial radio button is checked, and its CheckedChanged handler enables only the single
 * trial box; choosing the permanent option enables the five per-component boxes instead. Save
 * builds a five-slot array of key entries, either copying the trial key into every slot or reading
 * each permanent box in a fixed order. Each key is checked against a pattern, and the save stops
 * at the first failure. An exception from the command is shown through a helper that reads an
 * error description list.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Text.RegularExpressions;

namespace SaveKeyWinApp
{
	public class MainForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button button_save;
		private System.Windows.Forms.Button button_close;
		private System.Windows.Forms.TextBox textBox_smtpLicenseKey;
		private System.Windows.Forms.TextBox textBox_pop3LicenseKey;
		private System.Windows.Forms.TextBox textBox_imapLicenseKey;
		private System.Windows.Forms.RadioButton radioButton_trial;
		private System.Windows.Forms.RadioButton radioButton_permanent;
		private System.Windows.Forms.TextBox textBox_trial;
		private System.Windows.Forms.Label label_smtp;
		private System.Windows.Forms.Label label_pop3;
		private System.Windows.Forms.Label label_imap;
		private System.Windows.Forms.Label label_trial;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.TextBox textBox_powerupLicenseKey;
		private System.Windows.Forms.Label label_powerup;
		private System.Windows.Forms.Label label_antispam;
		private System.Windows.Forms.TextBox textBox_antispamLicenseKey;

		public MainForm()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.button_save = new System.Windows.Forms.Button();
			this.button_close = new System.Windows.Forms.Button();
			this.textBox_smtpLicenseKey = new System.Windows.Forms.TextBox();
			this.label_smtp = new System.Windows.Forms.Label();
			this.textBox_pop3LicenseKey = new System.Windows.Forms.TextBox();
			this.label_pop3 = new System.Windows.Forms.Label();
			this.textBox_imapLicenseKey = new System.Windows.Forms.TextBox();
			this.label_imap = new System.Windows.Forms.Label();
			this.radioButton_trial = new System.Windows.Forms.RadioButton();
			this.radioButton_permanent = new System.Windows.Forms.RadioButton();
			this.textBox_trial = new System.Windows.Forms.TextBox();
			this.label_trial = new System.Windows.Forms.Label();
			this.label_powerup = new System.Windows.Forms.Label();
			this.textBox_powerupLicenseKey = new System.Windows.Forms.TextBox();
			this.label_antispam = new System.Windows.Forms.Label();
			this.textBox_antispamLicenseKey = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// button_save
			// 
			this.button_save.Location = new System.Drawing.Point(124, 272);
			this.button_save.Name = "button_save";
			this.button_save.TabIndex = 3;
			this.button_save.Text = "Save";
			this.button_save.Click += new System.EventHandler(this.button_save_Click);
			// 
			// button_close
			// 
			this.button_close.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.button_close.Location = new System.Drawing.Point(228, 272);
			this.button_close.Name = "button_close";
			this.button_close.TabIndex = 4;
			this.button_close.Text = "Close";
			this.button_close.Click += new System.EventHandler(this.button_close_Click);
			// 
			// textBox_smtpLicenseKey
			// 
			this.textBox_smtpLicenseKey.Location = new System.Drawing.Point(128, 112);
			this.textBox_smtpLicenseKey.Name = "textBox_smtpLicenseKey";
			this.textBox_smtpLicenseKey.Size = new System.Drawing.Size(288, 20);
			this.textBox_smtpLicenseKey.TabIndex = 0;
			this.textBox_smtpLicenseKey.Text = "";
			// 
			// label_smtp
			// 
			this.label_smtp.Location = new System.Drawing.Point(8, 112);
			this.label_smtp.Name = "label_smtp";
			this.label_smtp.Size = new System.Drawing.Size(104, 23);
			this.label_smtp.TabIndex = 4;
			this.label_smtp.Text = "SMTP License Key:";
			this.label_smtp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// textBox_pop3LicenseKey
			// 
			this.textBox_pop3LicenseKey.Location = new System.Drawing.Point(128, 144);
			this.textBox_pop3LicenseKey.Name = "textBox_pop3LicenseKey";
			this.textBox_pop3LicenseKey.Size = new System.Drawing.Size(288, 20);
			this.textBox_pop3LicenseKey.TabIndex = 1;
			this.textBox_pop3LicenseKey.Text = "";
			// 
			// label_pop3
			// 
			this.label_pop3.Location = new System.Drawing.Point(8, 144);
			this.label_pop3.Name = "label_pop3";
			this.label_pop3.Size = new System.Drawing.Size(104, 23);
			this.label_pop3.TabIndex = 4;
			this.label_pop3.Text = "POP3 License Key:";
			this.label_pop3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// textBox_imapLicenseKey
			// 
			this.textBox_imapLicenseKey.Location = new System.Drawing.Point(128, 176);
			this.textBox_imapLicenseKey.Name = "textBox_imapLicenseKey";
			this.textBox_imapLicenseKey.Size = new System.Drawing.Size(288, 20);
			this.textBox_imapLicenseKey.TabIndex = 2;
			this.textBox_imapLicenseKey.Text = "";
			// 
			// label_imap
			// 
			this.label_imap.Location = new System.Drawing.Point(8, 176);
			this.label_imap.Name = "label_imap";
			this.label_imap.Size = new System.Drawing.Size(104, 23);
			this.label_imap.TabIndex = 4;
			this.label_imap.Text = "IMAP License Key:";
			this.label_imap.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// radioButton_trial
			// 
			this.radioButton_trial.Location = new System.Drawing.Point(16, 8);
			this.radioButton_trial.Name = "radioButton_trial";
			this.radioButton_trial.Size = new System.Drawing.Size(192, 24);
			this.radioButton_trial.TabIndex = 5;
			this.radioButton_trial.Text = "I\'m using trial license key...";
			this.radioButton_trial.CheckedChanged += new System.EventHandler(this.radioButton_trial_CheckedChanged);
			// 
			// radioButton_permanent
			// 
			this.radioButton_permanent.Location = new System.Drawing.Point(16, 80);
			this.radioButton_permanent.Name = "radioButton_permanent";
			this.radioButton_permanent.Size = new System.Drawing.Size(200, 24);
			this.radioButton_permanent.TabIndex = 5;
			this.radioButton_permanent.Text = "I\'m using permanent license key...";
			// 
			// textBox_trial
			// 
			this.textBox_trial.Location = new System.Drawing.Point(128, 40);
			this.textBox_trial.Name = "textBox_trial";
			this.textBox_trial.Size = new System.Drawing.Size(288, 20);
			this.textBox_trial.TabIndex = 0;
			this.textBox_trial.Text = "";
			// 
			// label_trial
			// 
			this.label_trial.Location = new System.Drawing.Point(8, 40);
			this.label_trial.Name = "label_trial";
			this.label_trial.Size = new System.Drawing.Size(104, 23);
			this.label_trial.TabIndex = 4;
			this.label_trial.Text = "Trial License Key:";
			this.label_trial.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label_powerup
			// 
			this.label_powerup.Location = new System.Drawing.Point(8, 208);
			this.label_powerup.Name = "label_powerup";
			this.label_powerup.Size = new System.Drawing.Size(120, 23);
			this.label_powerup.TabIndex = 4;
			this.label_powerup.Text = "Powerup License Key:";
			this.label_powerup.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// textBox_powerupLicenseKey
			// 
			this.textBox_powerupLicenseKey.Location = new System.Drawing.Point(128, 208);
			this.textBox_powerupLicenseKey.Name = "textBox_powerupLicenseKey";
			this.textBox_powerupLicenseKey.Size = new System.Drawing.Size(288, 20);
			this.textBox_powerupLicenseKey.TabIndex = 2;
			this.textBox_powerupLicenseKey.Text = "";
			// 
			// label_antispam
			// 
			this.label_antispam.Location = new System.Drawing.Point(8, 240);
			this.label_antispam.Name = "label_antispam";
			this.label_antispam.Size = new System.Drawing.Size(128, 23);
			this.label_antispam.TabIndex = 6;
			this.label_antispam.Text = "AntiSpam License Key:";
			// 
			// textBox_antispamLicenseKey
			// 
			this.textBox_antispamLicenseKey.Location = new System.Drawing.Point(128, 240);
			this.textBox_antispamLicenseKey.Name = "textBox_antispamLicenseKey";
			this.textBox_antispamLicenseKey.Size = new System.Drawing.Size(288, 20);
			this.textBox_antispamLicenseKey.TabIndex = 7;
			this.textBox_antispamLicenseKey.Text = "";
			// 
			// MainForm
			// 
			this.AcceptButton = this.button_save;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.button_close;
			this.ClientSize = new System.Drawing.Size(426, 304);
			this.Controls.Add(this.textBox_antispamLicenseKey);
			this.Controls.Add(this.label_antispam);
			this.Controls.Add(this.radioButton_trial);
			this.Controls.Add(this.label_smtp);
			this.Controls.Add(this.textBox_smtpLicenseKey);
			this.Controls.Add(this.button_save);
			this.Controls.Add(this.button_close);
			this.Controls.Add(this.textBox_pop3LicenseKey);
			this.Controls.Add(this.label_pop3);
			this.Controls.Add(this.textBox_imapLicenseKey);
			this.Controls.Add(this.label_imap);
			this.Controls.Add(this.radioButton_permanent);
			this.Controls.Add(this.textBox_trial);
			this.Controls.Add(this.label_trial);
			this.Controls.Add(this.label_powerup);
			this.Controls.Add(this.textBox_powerupLicenseKey);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "MainForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "MailBee.NET Objects Save Key To Registry Utility";
			this.Load += new System.EventHandler(this.MainForm_Load);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			// Runs the message loop on this form until it closes; the STAThread attribute gives
			// the UI thread the single-threaded apartment that Windows Forms expects.
			Application.Run(new MainForm());
		}

		private void button_close_Click(object sender, System.EventArgs e)
		{
			// Close is also the form's CancelButton, so pressing Esc ends up here as well.
			this.Close();
		}

		private void button_save_Click(object sender, System.EventArgs e)
		{
			// Slot positions are fixed: 0 SMTP, 1 POP3, 2 IMAP, 3 powerup, 4 antispam, matching
			// the order of the assignments below.
			ProductInfo[] licenseKeys = new ProductInfo[5];
			
			// In trial mode the one trial key is written into all five slots, and an empty trial
			// box fails validation.
			if(radioButton_trial.Checked)
			{
				if(this.ValidateTextBox(textBox_trial, true))
				{
					licenseKeys[0].typeFullName = StringConstants.SmtpFullName;
					licenseKeys[0].licenseKey = textBox_trial.Text;
					licenseKeys[1].typeFullName = StringConstants.Pop3FullName;
					licenseKeys[1].licenseKey = textBox_trial.Text;
					licenseKeys[2].typeFullName = StringConstants.ImapFullName;
					licenseKeys[2].licenseKey = textBox_trial.Text;
					licenseKeys[3].typeFullName = StringConstants.PowerupFullName;
					licenseKeys[3].licenseKey = textBox_trial.Text;
					licenseKeys[4].typeFullName = StringConstants.AntiSpamFullName;
					licenseKeys[4].licenseKey = textBox_trial.Text;
				}
				else
				{
					// Failed to validate license key syntax.
					return;
				}
			}
			else
			{
				// Validate license key syntax.
				// Sure the license key have the format as follows:
				// MNnnn-<Serial Number>-<Control Key>
				// where nnn - Issuer ID (3 digits);
				// Serial Number - 28 word characters;
				// Control Key - 4 word characters.
				if(textBox_smtpLicenseKey.Text == string.Empty && textBox_pop3LicenseKey.Text == string.Empty
					&& textBox_imapLicenseKey.Text == string.Empty && textBox_powerupLicenseKey.Text == string.Empty
					&& textBox_antispamLicenseKey.Text == string.Empty)
				{
					// This check is needed because ValidateTextBox accepts empty permanent boxes,
					// so without it an all-empty form would reach the command with five empty
					// keys.
					MessageBox.Show(StringConstants.InputLicenseKey, StringConstants.MessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Information);
					return;
				}

				// Empty boxes pass here and their slot still gets its type name with an empty key.
				// A malformed key focuses that box and aborts the whole save, so nothing is handed
				// to the command.
				if(this.ValidateTextBox(textBox_smtpLicenseKey, false))
				{
					licenseKeys[0].typeFullName = StringConstants.SmtpFullName;
					licenseKeys[0].licenseKey = textBox_smtpLicenseKey.Text;
				}
				else
				{
					return;
				}

				if(this.ValidateTextBox(textBox_pop3LicenseKey, false))
				{
					licenseKeys[1].typeFullName = StringConstants.Pop3FullName;
					licenseKeys[1].licenseKey = textBox_pop3LicenseKey.Text;
				}
				else
				{
					return;
				}

				if(this.ValidateTextBox(textBox_imapLicenseKey, false))
				{
					licenseKeys[2].typeFullName = StringConstants.ImapFullName;
					licenseKeys[2].licenseKey = textBox_imapLicenseKey.Text;
				}
				else
				{
					return;
				}

				if(this.ValidateTextBox(textBox_powerupLicenseKey, false))
				{
					licenseKeys[3].typeFullName = StringConstants.PowerupFullName;
					licenseKeys[3].licenseKey = textBox_powerupLicenseKey.Text;
				}
				else
				{
					return;
				}

				if(this.ValidateTextBox(textBox_antispamLicenseKey, false))
				{
					licenseKeys[4].typeFullName = StringConstants.AntiSpamFullName;
					licenseKeys[4].licenseKey = textBox_antispamLicenseKey.Text;
				}
				else
				{
					return;
				}
			}
			// The command is only built once every key has passed validation.
			SaveKeyToRegistryCommand command = new SaveKeyToRegistryCommand(licenseKeys);
			try
			{
				command.Execute();
				MessageBox.Show(StringConstants.OperationSuccessful, StringConstants.MessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			catch(Exception ex)
			{
				// Failed to store the license key in the registry.
				// Show explaining message.
				this.ShowExceptionMessage(ex);
			}
		}

		// This helper method shows the message box that explain what exception has occured
		// during request execution process.
		private void ShowExceptionMessage(Exception ex)
		{
			// Get the exception error message and description.
			ArrayList errorDesc = MailBee.SaveKeyLib.SaveLicenseKeyCommand.GetErrorDesc(ex);

			// Compose message to show.
			string msg = string.Format(StringConstants.ExceptionInfo, errorDesc[0]);
			// The second element, when present, is appended as the detailed reason under the main
			// message.
			if(errorDesc.Count > 1)
				msg += ("\r\n\r\nDetailed Reason: " + errorDesc[1]);

			MessageBox.Show(msg, StringConstants.MessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error);
		}

		private bool ValidateTextBox(TextBox tb, bool failOnEmpty)
		{
			// A box is checked when it has text or when failOnEmpty is set; for example, an empty
			// trial box with failOnEmpty true reaches the pattern check with "" and fails.
			if(tb.Text != string.Empty || failOnEmpty)
			{
				if(!this.ValidateLicenseKeySyntax(tb.Text))
				{
					tb.Focus();
					MessageBox.Show(StringConstants.InputLicenseKey, StringConstants.MessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Information);
					return false;
				}
			}
			return true;
		}

		private bool ValidateLicenseKeySyntax(string licenseKey)
		{
			// Validate license key.
			string strRegex = "MN\\d{3}-\\w{28}-\\w{4}";
			// IsMatch is not anchored, so text around the key is accepted. For example, " MN123-"
			// plus 28 word characters, a dash and 4 word characters still matches; the shortest
			// match is 39 characters.
			Regex re = new Regex(strRegex);

			// Structure of the license key:
			// MNnnn-<Serial Number>-<Control Key>
			// where nnn - Issuer ID (3 digits); Serial Number - 28 word characters;
			// Control Key - 4 word characters.
			
			// This regex will match the above license key format
			if(re.IsMatch(licenseKey))
				return true;
			else
				return false;
		}

		/// <summary>
		/// Passing true enables only the trial box and label, and passing false enables only the
		/// five permanent boxes and their labels, so the two groups are never active together.
		/// </summary>
		private void EnableTrialControls(bool enable)
		{
			textBox_trial.Enabled = enable;
			label_trial.Enabled = enable;

			textBox_smtpLicenseKey.Enabled = !enable;
			textBox_pop3LicenseKey.Enabled = !enable;
			textBox_imapLicenseKey.Enabled = !enable;
			textBox_powerupLicenseKey.Enabled = !enable;
			textBox_antispamLicenseKey.Enabled = !enable;
			label_smtp.Enabled = !enable;
			label_pop3.Enabled = !enable;
			label_imap.Enabled = !enable;
			label_powerup.Enabled = !enable;
			label_antispam.Enabled = !enable;
		}

		private void radioButton_trial_CheckedChanged(object sender, System.EventArgs e)
		{
			// This handler runs both when trial is checked and when it is unchecked; the permanent
			// button has no handler and relies on the radio group clearing trial.
			this.EnableTrialControls(radioButton_trial.Checked);
		}

		private void MainForm_Load(object sender, System.EventArgs e)
		{
			// Setting this in Load raises CheckedChanged, which disables the permanent boxes
			// before the form is first shown.
			this.radioButton_trial.Checked = true;
		}
	}
}

/*
 * Builds a plain-text message from the form fields, optionally signs and encrypts it with S/MIME,
 * and sends it through one SMTP server on postback. Signing happens before encryption, so when
 * both boxes are checked, the encrypted message wraps the signed one. A missing sender, recipient
 * or matching certificate writes a red note and returns before Send. MailBee exceptions are
 * reported with hints chosen by type and native code.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace SMIMEDemo
{
	/// <summary>
	/// Summary description for WebForm1.
	/// </summary>
	public class WebFormSmtp : System.Web.UI.Page
	{
		/// <summary>
		/// Native codes compared with NativeErrorCode of a certificate store exception to pick a
		/// hint.
		/// </summary>
		private const int ERROR_FILE_NOT_FOUND = 2;
		private const int ERROR_PATH_NOT_FOUND = 3;
		private const int ERROR_INVALID_PASSWORD = 86;
		private const int CRYPT_E_BAD_ENCODE = unchecked((int)0x80092002);
		private const int CRYPT_E_FILE_ERROR = unchecked((int)0x80092003);

		protected System.Web.UI.WebControls.TextBox TextBox_LicenseKey;
		protected System.Web.UI.WebControls.TextBox TextBox_ServerName;
		protected System.Web.UI.WebControls.CheckBox CheckBox_UseAuthentication;
		protected System.Web.UI.WebControls.TextBox TextBox_User;
		protected System.Web.UI.WebControls.TextBox TextBox_Password;
		protected System.Web.UI.WebControls.CheckBox CheckBox_Sign;
		protected System.Web.UI.WebControls.TextBox TextBox_From;
		protected System.Web.UI.WebControls.TextBox TextBox_To;
		protected System.Web.UI.WebControls.TextBox TextBox_Subject;
		protected System.Web.UI.WebControls.TextBox TextBox_Body;
		protected System.Web.UI.WebControls.TextBox TextBox_PrivatePfxPassword;
		protected System.Web.UI.WebControls.TextBox TextBox_PublicPfxPassword;
		protected System.Web.UI.WebControls.Button Button_SendEmail;
		protected System.Web.UI.WebControls.DropDownList DropDownList_PublicFileType;
		protected System.Web.UI.WebControls.TextBox TextBox_PublicFilename;
		protected System.Web.UI.WebControls.TextBox TextBox_PrivateFilename;
		protected System.Web.UI.WebControls.CheckBox CheckBox_Encrypt;
		
		/// <summary>
		/// Posted values are already in the text boxes and check boxes before Load, so the handler
		/// can read them after the controls are cleared. The page then shows only the handler's
		/// output.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			// Put user code to initialize the page here
			if(this.Page.IsPostBack)
				this.Page.Controls.Clear();
		}

		#region Web Form Designer generated code
		protected override void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.Button_SendEmail.Click += new System.EventHandler(this.Button_SendEmail_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void Button_SendEmail_Click(object sender, System.EventArgs e)
		{
			try
			{
				// The SMTP and S/MIME Powerup license keys are static and both come from the one
				// text box.
				MailBee.SmtpMail.Smtp.LicenseKey = this.TextBox_LicenseKey.Text;
				MailBee.Security.Powerup.LicenseKey = this.TextBox_LicenseKey.Text;
				MailBee.Security.Smime smime = new MailBee.Security.Smime();
				MailBee.SmtpMail.Smtp smtp = new MailBee.SmtpMail.Smtp();
		
				// From and To are parsed from their text through AsString. The From email parsed
				// here is what signing looks up below.
				smtp.Message.From.AsString = this.TextBox_From.Text;
				smtp.Message.To.AsString = this.TextBox_To.Text;
				smtp.Message.Subject = this.TextBox_Subject.Text;
				smtp.Message.BodyPlainText = this.TextBox_Body.Text;
				if(this.CheckBox_Sign.Checked)
				{
					// Signing needs a sender address to find a certificate, so an empty From email
					// stops here.
					if(smtp.Message.From.Email == string.Empty)
					{
						Response.Write("<font color=\"red\">No sender specified.</font>");
						return;
					}
					MailBee.Security.CertificateStore prStore = new MailBee.Security.CertificateStore(
						this.TextBox_PrivateFilename.Text, MailBee.Security.CertStoreType.CertPfx,
						this.TextBox_PrivatePfxPassword.Text);
					// The PFX store may hold several certificates for the address, and only one
					// with a private key can sign.
					MailBee.Security.CertificateCollection certificates = prStore.FindCertificates(
						smtp.Message.From.Email, MailBee.Security.CertificateFields.EmailAddress); 
						// get all certificates with From-address as their Email property
					bool bFound = false;
					// The first certificate with a private key signs the message and ends the
					// search. smtp.Message is replaced by the signed message.
					foreach(MailBee.Security.Certificate cert in certificates)
						if(cert.HasPrivateKey)
						{
							smtp.Message = smime.Sign(smtp.Message, cert);
							bFound = true;
							break;
						}
					if(!bFound) // no private key found in the store for the message signer
						{
						Response.Write("<font color=\"red\">No private certificate found for the sender (" + Server.HtmlEncode(smtp.Message.From.Email) + ").</font>");
						return;
					}
				}
				if(this.CheckBox_Encrypt.Checked) 
				{
					// Any drop-down value other than "file" or "pfx" keeps CertCer.
					MailBee.Security.CertStoreType certStoreType = MailBee.Security.CertStoreType.CertCer;
					switch(this.DropDownList_PublicFileType.SelectedValue) 
					{
						case "file":
							certStoreType = MailBee.Security.CertStoreType.CertCer;
							break;
						case "pfx":
							certStoreType = MailBee.Security.CertStoreType.CertPfx;
							break;
					}
					// The PFX password text is passed whatever the chosen type.
					MailBee.Security.CertificateStore pubStore = new MailBee.Security.CertificateStore(
						this.TextBox_PublicFilename.Text, certStoreType, this.TextBox_PublicPfxPassword.Text);
					MailBee.Security.CertificateCollection collection =
						new MailBee.Security.CertificateCollection();
					// Encryption needs at least one recipient, so an empty collection returns
					// without sending.
					MailBee.Mime.EmailAddressCollection emails = smtp.Message.GetAllRecipients();
					if(emails.Count == 0)
					{
						Response.Write("<font color=\"red\">No recipients specified.</font>");
						return;
					}
					// Every recipient must have a certificate in pubStore, and the first match for
					// each one is added. A single missing certificate returns before anything is
					// encrypted or sent.
					foreach(MailBee.Mime.EmailAddress recipient in emails)
					{
						MailBee.Security.CertificateCollection certificates = pubStore.FindCertificates(
							recipient.Email, MailBee.Security.CertificateFields.EmailAddress);
						if(certificates.Count == 0)
						{
							Response.Write("<font color=\"red\">No certificate found for " + Server.HtmlEncode(recipient.Email) + " recipient.</font>");
							return;
						}
						else
							collection.Add(certificates[0]);
					}
					// Replaces the message, which may already be signed, with its encrypted form
					// for the collected certificates.
					smtp.Message = smime.Encrypt(smtp.Message, collection);
				}
				// When the check box is unchecked, the method is None; user and password are
				// passed to Add either way.
				MailBee.AuthenticationMethods method = this.CheckBox_UseAuthentication.Checked ?
					MailBee.AuthenticationMethods.UseAuto : MailBee.AuthenticationMethods.None;
				smtp.SmtpServers.Add(this.TextBox_ServerName.Text, this.TextBox_User.Text,
					this.TextBox_Password.Text, method).AuthOptions = MailBee.AuthenticationOptions.None;

				// Reached only after every check above has passed, so the success line is written
				// only when Send returns without an exception.
				smtp.Send();
				Response.Write("<font color=\"blue\">The message was sent successfully.</font>");
			}
			catch(MailBee.MailBeeException mbex) 
			{
				// The exception text is always written first, then at most one hint based on the
				// exception type.
				Response.Write(string.Format("<font color=\"red\">{0}</font>", mbex.Message));
				if(mbex is MailBee.MailBeeIOException)
					Response.Write("<br><font color=\"red\">This error often means you haven't specified (or specified incorrectly) a .PFX filename.</font>");
				else if(mbex is MailBee.Security.MailBeeCertificateStoreWin32Exception) 
				{
					MailBee.Security.MailBeeCertificateStoreWin32Exception csex =
						(MailBee.Security.MailBeeCertificateStoreWin32Exception)mbex;
					// Codes not listed here add no hint. The file-error and bad-encoding codes
					// share the format hint.
					switch(csex.NativeErrorCode)
					{
						case ERROR_PATH_NOT_FOUND:
						case ERROR_FILE_NOT_FOUND:
							Response.Write("<br><font color=\"red\">This error often means you specified an incorrect filename for recipients certificate store.</font>");
							break;
						case ERROR_INVALID_PASSWORD:
							Response.Write("<br><font color=\"red\">This error often means the PFX password is incorrect.</font>");
							break;
						case CRYPT_E_FILE_ERROR:
						case CRYPT_E_BAD_ENCODE:
							Response.Write("<br><font color=\"red\">This error often means the specified certificate has incorrect format (for instance, you specified a .CER file while .PFX was expected.</font>");
							break;
					}
				}
			}
		}
	}
}

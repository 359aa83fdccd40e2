/*
 * Shows the newest message of a POP3 mailbox on postback by writing HTML directly into the
 * response. Page_Load clears the controls on postback. The click handler then sets the license
 * keys, connects and logs in with the form's values, and downloads the last message. The message
 * goes through the same steps as the IMAP page: optional decryption with a system or PFX store,
 * signature verification against an optional CA file, then headers, filtered body and attachments.
 * MailBee exceptions are reported in red with hints chosen from their type and native code, and
 * finally disconnects when a connection is open.
 */
using System;
using System.ComponentModel;
using System.Drawing;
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
	public class WebFormPop3 : System.Web.UI.Page
	{
		/// <summary>
		/// Native codes matched against NativeErrorCode in the catch block to pick a hint message.
		/// </summary>
		private const int ERROR_FILE_NOT_FOUND = 2;
		private const int ERROR_PATH_NOT_FOUND = 3;
		private const int ERROR_INVALID_PASSWORD = 86;
		private const int E_INVALIDARG = unchecked((int)0x80070057);
		private const int CRYPT_E_BAD_ENCODE = unchecked((int)0x80092002);
		private const int CRYPT_E_NO_DECRYPT_CERT = unchecked((int)0x8009200C);

		protected System.Web.UI.WebControls.TextBox TextBox_LicenseKey;
		protected System.Web.UI.WebControls.TextBox TextBox_ServerName;
		protected System.Web.UI.WebControls.TextBox TextBox_PfxPassword;
		protected System.Web.UI.WebControls.TextBox TextBox_AccountName;
		protected System.Web.UI.WebControls.TextBox TextBox_AccountPassword;
		protected System.Web.UI.WebControls.TextBox TextBox_CAStoreFilePath;
		protected System.Web.UI.WebControls.DropDownList DropDownList_PrivateCertStoreType;
		protected System.Web.UI.WebControls.TextBox TextBox_PrivateCertStoreLocation;
		protected System.Web.UI.WebControls.Button Button_GetLastEmail;

		/// <summary>
		/// Text box values are already loaded from the post before Load, so clearing the tree
		/// leaves them readable for the click handler. It also leaves only the handler's
		/// Response.Write output in the page.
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
			this.Button_GetLastEmail.Click += new System.EventHandler(this.Button_GetLastEmail_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void Button_GetLastEmail_Click(object sender, System.EventArgs e)
		{
			// Kept outside try so finally can disconnect it. It remains null if licensing or
			// construction fails, and finally then does nothing.
			MailBee.Pop3Mail.Pop3 pop3 = null;
			try
			{
				// Both static license keys take the same form value before the Smime and Pop3
				// objects are created.
				MailBee.Pop3Mail.Pop3.LicenseKey = this.TextBox_LicenseKey.Text;
				MailBee.Security.Powerup.LicenseKey = this.TextBox_LicenseKey.Text;
				MailBee.Security.Smime smime = new MailBee.Security.Smime();

				pop3 = new MailBee.Pop3Mail.Pop3();
				pop3.Connect(this.TextBox_ServerName.Text);
				pop3.Login(this.TextBox_AccountName.Text, this.TextBox_AccountPassword.Text, 
					MailBee.AuthenticationMethods.UseAuto, MailBee.AuthenticationOptions.None, null); // Login to the mail server
				// InboxMessageCount of zero skips the download and writes the empty-mailbox note.
				if(pop3.InboxMessageCount > 0) 
				{
					MailBee.Mime.MailMessage inMsg = pop3.DownloadEntireMessage(pop3.InboxMessageCount); // The last message is the latest (message 1 is the oldest)
					inMsg.Parser.HeadersAsHtml = true;
					inMsg.Parser.PlainToHtmlMode = MailBee.Mime.PlainToHtmlAutoConvert.IfNoHtml;
					inMsg.Parser.PlainToHtmlOptions = MailBee.Mime.PlainToHtmlConvertOptions.FormatEmails;

					Response.Write("Is encrypted: " + (inMsg.IsEncrypted ? "Yes" : "No") + "<br>");
					if(inMsg.IsEncrypted) 
					{
						// Starts as the system store, so a drop-down value other than "system" or
						// "pfx" still yields CertSysStore.
						MailBee.Security.CertStoreType certStoreType = MailBee.Security.CertStoreType.CertSysStore;
						switch(this.DropDownList_PrivateCertStoreType.SelectedValue) 
						{
							case "system":
								certStoreType = MailBee.Security.CertStoreType.CertSysStore;
								break;
							case "pfx":
								certStoreType = MailBee.Security.CertStoreType.CertPfx;
								break;
						}
						// One store built from the location text, the chosen type and the PFX
						// password is the only store handed to Decrypt.
						MailBee.Security.CertificateStore prStore =
							new MailBee.Security.CertificateStore(this.TextBox_PrivateCertStoreLocation.Text,
							certStoreType, this.TextBox_PfxPassword.Text);
						// The decrypted message replaces inMsg, so the HTML parser settings are
						// set again on it before anything reads its body.
						inMsg = smime.Decrypt(inMsg, new MailBee.Security.CertificateStore[] {prStore}).DecryptedMessage;
						inMsg.Parser.HeadersAsHtml = true;
						inMsg.Parser.PlainToHtmlMode = MailBee.Mime.PlainToHtmlAutoConvert.IfNoHtml;
						inMsg.Parser.PlainToHtmlOptions = MailBee.Mime.PlainToHtmlConvertOptions.FormatEmails;
					}
					// Evaluated on the message after any decryption, so a signature inside the
					// encrypted envelope is found.
					if(inMsg.IsSigned) 
					{
						MailBee.Security.CertificateStore caStore = null;
						// An empty CA path leaves caStore null, and that null is passed straight
						// to Verify.
						if(this.TextBox_CAStoreFilePath.Text.Length > 0) 
						{
							// you must have a root certificate of a certificate authority
							// which issued the certificate you have used for signing
							caStore = new MailBee.Security.CertificateStore(this.TextBox_CAStoreFilePath.Text,
								MailBee.Security.CertStoreType.CertCer, null);
						}
						MailBee.Security.SmimeResult verifyResult = smime.Verify(inMsg,
							MailBee.Security.MessageVerificationFlags.Default, caStore);
						MailBee.Security.MessageVerificationFlags flags = verifyResult.VerificationResult;
						if(flags == MailBee.Security.MessageVerificationFlags.None)
							Response.Write("<font color=\"blue\">Signature is valid.</font><br>");
						else 
						{
							string reason = string.Empty;
							// Collects the names of all set bits into reason, starting from bit
							// 0x1. Each set bit is added and then cleared, and the loop ends as
							// soon as flags reaches None. Example: with bits 0x2 and 0x8 set,
							// passes two and four add the two names separated by ", ", and the
							// break follows pass four. Since the condition casts flags to int, the
							// loop runs only while that value is positive.
							for(int bitMask = 0x00000001; (int)flags > 0; bitMask <<= 1)
							{
								MailBee.Security.MessageVerificationFlags flag = 
									flags & (MailBee.Security.MessageVerificationFlags)bitMask;
								if(flag != MailBee.Security.MessageVerificationFlags.None)
								{
									if(reason.Length > 0)
										reason += ", ";
									reason += flag.ToString();
									flags = flags & ~(MailBee.Security.MessageVerificationFlags)bitMask;
								}
								if(flags == MailBee.Security.MessageVerificationFlags.None)
									break;
							}
							Response.Write("<font color=\"red\">Signature is invalid because: " + reason + ".</font><br>");
						}
							
					}
					else 
						Response.Write("No signature found.<br>");
					Response.Write("<hr>");
					Response.Write("From: " + inMsg.From.ToString() + "<br>");
					Response.Write("To: " + inMsg.To.ToString() + "<br>");
					Response.Write("Subject: " + inMsg.Subject + "<br>");
					Response.Write("Date: " + inMsg.Date.ToString() + "<br>");
					Response.Write("<br>");
					// The body passes through the DOM processor with the GetSafeHtmlRules rule set
					// before it is written. IfNoHtml gives plain-text messages an HTML body here
					// too.
					MailBee.Html.Processor htmlProcessor = new MailBee.Html.Processor();
					htmlProcessor.Dom.OuterHtml = inMsg.BodyHtmlText;
					htmlProcessor.Dom.Process(MailBee.Html.RuleSet.GetSafeHtmlRules(), null);
					Response.Write(htmlProcessor.Dom.OuterHtml);
					if(inMsg.Attachments.Count > 0)
					{
						Response.Write("<p>Attachments:<br>");
						for(int i = 0; i < inMsg.Attachments.Count; i++) 
						{
							MailBee.Mime.Attachment att = inMsg.Attachments[i];
							// The filename is HTML-encoded before output because it comes from the
							// downloaded message; the byte size follows it in brackets.
							Response.Write(Server.HtmlEncode(att.Filename) + " [" + att.Size.ToString() + " bytes]");
							Response.Write("<br>");
						}
						Response.Write("</p>");
					}
				}
				else
				{
					Response.Write(string.Format("<font color=\"blue\">Mailbox is empty.</font>"));
				}
			}
			catch(MailBee.MailBeeException mbex) 
			{
				// The exception text is written first, then at most one hint selected by exception
				// type in this order. Non-MailBee exceptions pass through after finally runs.
				Response.Write("<font color=\"red\">" + mbex.Message + "</font>");
				if(mbex is MailBee.MailBeeIOException)
					Response.Write("<br><font color=\"red\">This error often means you haven't specified (or specified incorrectly) a .PFX filename.</font>");
				else if(mbex is MailBee.Security.MailBeeSmimeWin32Exception) 
				{
					MailBee.Security.MailBeeSmimeWin32Exception winex = (MailBee.Security.MailBeeSmimeWin32Exception)mbex;
					// Other native codes from this exception get no hint beyond the message.
					if(winex.NativeErrorCode == CRYPT_E_NO_DECRYPT_CERT)
						Response.Write("<br><font color=\"red\">This error means the specified store does not contain the certificate required for decryption.</font>");
				}
				else if(mbex is MailBee.Security.MailBeeCertificateStoreWin32Exception) 
				{
					MailBee.Security.MailBeeCertificateStoreWin32Exception csex =
						(MailBee.Security.MailBeeCertificateStoreWin32Exception)mbex;
					// The two not-found codes fall through to the same hint, and unlisted codes
					// write nothing more.
					switch(csex.NativeErrorCode)
					{
						case ERROR_PATH_NOT_FOUND:
						case ERROR_FILE_NOT_FOUND:
							Response.Write("<br><font color=\"red\">This error often means you specified an incorrect filename for CA store.</font>");
							break;
						case ERROR_INVALID_PASSWORD:
							Response.Write("<br><font color=\"red\">This error often means the PFX password is incorrect.</font>");
							break;
						case E_INVALIDARG:
							Response.Write("<br><font color=\"red\">This error often means the specified store path is not valid (for instance, you specified a file path but not selected \"PFX file\" option in the drop-down list.</font>");
							break;
						case CRYPT_E_BAD_ENCODE:
							Response.Write("<br><font color=\"red\">This error often means the specified certificate has incorrect format (for instance, you specified a .CER file while .PFX was expected.</font>");
							break;
					}
				}
			}
			finally
			{
				// Clean up (close connection to the server):
				if(pop3 != null) 
					if(pop3.IsConnected)
						try { pop3.Disconnect(); }
						catch(MailBee.MailBeeException mbex)
						{
							// A disconnect failure is reported but swallowed, so an exception
							// already leaving try is not replaced.
							Response.Write("<font color=\"red\">" + mbex.Message + "</font>");
						}
			}
		}
	}
}

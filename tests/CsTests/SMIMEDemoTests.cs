/*
 * Exercises the S/MIME demo web forms end to end. A class fixture builds a fresh certificate
 * folder once per test class by running the make-certs script, and each test drives the pages with
 * a Get followed by a Post. Send clears the smime1 mailbox and posts the SMTP form, signed with
 * smime2's PFX and encrypted to smime1's certificate. Read posts a POP3 or IMAP form that fetches
 * the last message using a chosen PFX and CA file. Tests that read mail wait on the mailbox
 * between sending and reading, and every check matches an exact fragment of the rendered HTML.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace CsTests
{
    // 010_SMIMEDemo served, with certificates from tests/smime/make-certs; smime2 writes to smime1.
    public class SMIMEDemoApp : WebApp
    {
        /// <summary>
        /// A GUID-named folder under the temp path keeps certificates from separate runs apart; all
        /// tests of the class share it through the fixture.
        /// </summary>
        public readonly string Certs = Path.Combine(Path.GetTempPath(), "smime-cs-" + Guid.NewGuid().ToString("N"));

        public SMIMEDemoApp() : base("010_SMIMEDemo/src")
        {
            Directory.CreateDirectory(Certs);
            // The script gets the folder as its only argument, and WaitForExit makes the
            // constructor block, so the certificate files exist before any test posts their paths.
            Process.Start("sh", $"'{Root}/tests/smime/make-certs' '{Certs}'").WaitForExit();
        }
    }

    public class SMIMEDemoTests : IClassFixture<SMIMEDemoApp>
    {
        private readonly SMIMEDemoApp app;

        public SMIMEDemoTests(SMIMEDemoApp app) { this.app = app; }

        /// <summary>
        /// The defaults describe the passing case, and each failure test overrides one argument.
        /// The mailbox is cleared first so a later read can only see this message.
        /// </summary>
        private string Send(bool encrypt = true, string pfxPassword = "smime2", string to = "smime1@example.test", string from = "smime2@example.test")
        {
            Mailbox.Clear("smime1");
            app.Get("WebFormSmtp.aspx");
            var fields = new Dictionary<string, string> {
                ["TextBox_ServerName"] = "127.0.0.1", ["TextBox_From"] = from, ["TextBox_To"] = to,
                ["TextBox_Subject"] = "Signed news", ["TextBox_Body"] = "Hello from smime2@example.test", ["CheckBox_Sign"] = "on",
                ["TextBox_PrivateFilename"] = app.Certs + "/smime2.pfx", ["TextBox_PrivatePfxPassword"] = pfxPassword,
                ["DropDownList_PublicFileType"] = "file", ["TextBox_PublicFilename"] = app.Certs + "/smime1.cer" };
            // Sign is always posted as on. Leaving the encrypt checkbox out of the fields leaves
            // it unchecked, which produces a signed-only message.
            if (encrypt) fields["CheckBox_Encrypt"] = "on";
            return app.Post("WebFormSmtp.aspx", fields, "Button_SendEmail");
        }

        /// <summary>
        /// Logs in as smime1. The PFX password equals the PFX name, so pfx "smime2" posts
        /// smime2.pfx with password "smime2". An empty ca posts an empty CA path instead of a file
        /// under Certs.
        /// </summary>
        private string Read(string page, string pfx = "smime1", string ca = "ca.cer")
        {
            app.Get(page);
            return app.Post(page, new Dictionary<string, string> {
                ["TextBox_ServerName"] = "127.0.0.1", ["TextBox_AccountName"] = "smime1", ["TextBox_AccountPassword"] = "secret",
                ["DropDownList_PrivateCertStoreType"] = "pfx", ["TextBox_PrivateCertStoreLocation"] = $"{app.Certs}/{pfx}.pfx",
                ["TextBox_PfxPassword"] = pfx, ["TextBox_CAStoreFilePath"] = ca == "" ? "" : app.Certs + "/" + ca }, "Button_GetLastEmail");
        }

        [Fact]
        public void DefaultPageLinksOpenTheThreeForms()
        {
            string html = app.Get("default.aspx");
            foreach (string page in new[] { "WebFormSmtp.aspx", "WebFormPop3.aspx", "WebFormImap.aspx" })
            {
                Assert.Contains($"href=\"{page}\"", html);
                // Each linked page must render at least one control whose name starts with
                // Button_.
                Assert.Contains("Button_", app.Get(page));
            }
        }

        [Fact]
        public void SignedAndEncryptedMessageIsReadOverPop3AndImap()
        {
            Assert.Contains("The message was sent successfully.", Send());
            // Reading starts only after WaitFor returns for smime1.
            Mailbox.WaitFor("smime1");
            foreach (string page in new[] { "WebFormPop3.aspx", "WebFormImap.aspx" })
            {
                string html = Read(page);
                Assert.Contains("Is encrypted: Yes<br>", html);
                Assert.Contains("Signature is valid.", html);
                Assert.Contains("From: smime2@example.test<br>To: smime1@example.test<br>Subject: Signed news<br>", html);
                Assert.Contains("Hello", html);
                Assert.Contains("<a href=\"mailto:smime2@example.test\">", html);
            }
            // The same message is read again with no CA file, so the signer's chain must end at an
            // untrusted root.
            Assert.Contains("Signature is invalid because: TrustedRoot.", Read("WebFormPop3.aspx", ca: ""));
        }

        [Fact]
        public void SignedOnlyMessageIsNotEncrypted()
        {
            Send(encrypt: false);
            Mailbox.WaitFor("smime1");
            string html = Read("WebFormImap.aspx");
            Assert.Contains("Is encrypted: No<br>", html);
            Assert.Contains("Signature is valid.", html);
            Assert.Contains("Hello", html);
        }

        [Fact]
        public void WrongPfxPasswordIsNamed() =>
            Assert.Contains("the PFX password is incorrect", Send(pfxPassword: "wrong"));

        [Fact]
        public void RecipientWithoutCertificateIsNamed() =>
            Assert.Contains("No certificate found for smime2@example.test recipient.", Send(to: "smime1@example.test, smime2@example.test"));

        [Fact]
        public void SenderWithoutPrivateCertificateIsNamed() =>
            Assert.Contains("No private certificate found for the sender (q&amp;a@example.test).", Send(from: "q&a@example.test"));

        [Fact]
        public void StoreWithoutRecipientsKeyCannotDecrypt()
        {
            Send();
            Mailbox.WaitFor("smime1");
            // The message is decrypted with smime2's PFX, which holds the sender's key rather than
            // the recipient's, so decryption must fail.
            Assert.Contains("does not contain the certificate required for decryption", Read("WebFormPop3.aspx", pfx: "smime2"));
        }

        [Fact]
        public void UnsafeHtmlLosesItsScript()
        {
            Mailbox.Clear("smime1");
            // The message is put straight into the mailbox without Send, so it is neither signed
            // nor encrypted.
            Mailbox.Put("smime1", "From: a@example.test\r\nSubject: Page\r\nContent-Type: text/html\r\n\r\n<p>Safe <b>part</b><script>alert(1)</script></p>\r\n");
            string html = Read("WebFormImap.aspx");
            Assert.Contains("<p>Safe <b>part</b></p>", html);
            // The word "script" must not appear anywhere in the page, not just as a tag.
            Assert.DoesNotContain("script", html);
        }
    }
}

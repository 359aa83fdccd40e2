/*
 * Drives the SaveKeyWinApp form in-process and checks what reaches the registry folder set up by
 * Store. SaveFromForm runs the program's Main on an STA thread, and a WinForms timer on that
 * thread steps through the run: it fills the form and clicks Save, then takes the message box
 * text, then closes the main form once a message has been read. Any exception in the timer ends
 * the message loop and is reported by Assert.Null after the join, and a 60-second join limit
 * catches a form that never closes.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using SaveKeyWinApp;
using Xunit;

namespace CsTests
{
    public class SaveKeyWinAppTests
    {
        /// <summary>
        /// These are the five types the form writes; the tests check each one through Store.Read.
        /// </summary>
        static readonly string[] Types = { "MailBee.SmtpMail.Smtp", "MailBee.Pop3Mail.Pop3", "MailBee.ImapMail.Imap",
            "MailBee.Security.Powerup", "MailBee.AntiSpam.BayesFilter" };

        public SaveKeyWinAppTests() { Store.Init(); }

        // Starts the program at MainForm.Main on its own UI thread; a timer on that thread fills the form,
        // clicks Save, reads and closes the message box, then closes the form. Returns the message text.
        static string SaveFromForm(Action<Form> fill)
        {
            string message = null;
            Exception failure = null;
            bool clicked = false;
            Thread ui = new Thread(() =>
            {
                // The timer is created on the UI thread before Main starts the message loop, so
                // its 100 ms ticks run inside that loop.
                System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 100 };
                timer.Tick += (s, e) =>
                {
                    Form main = Application.OpenForms.OfType<MainForm>().FirstOrDefault();
                    // Any open form other than MainForm is taken to be the message box.
                    Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => !(f is MainForm));
                    try
                    {
                        if (box != null)
                        {
                            // The text is read through reflection from a non-public instance field
                            // named msgbox_text.
                            message = (string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box);
                            box.Close();
                        }
                        else if (main != null && !clicked)
                        {
                            // Setting clicked stops later ticks from filling and clicking again
                            // before the message box appears.
                            clicked = true;
                            fill(main);
                            // The click is queued with BeginInvoke instead of running inside this
                            // tick, so the message box it opens does not block this handler, and
                            // later ticks can find the box and close it.
                            main.BeginInvoke(new Action(((Button)main.Controls["button_save"]).PerformClick));
                        }
                        else if (main != null && message != null)
                            main.Close();
                    }
                    catch (Exception ex)
                    {
                        failure = ex;
                        // ExitThread ends the message loop, so Main returns and the thread
                        // finishes.
                        Application.ExitThread();
                    }
                };
                timer.Start();
                typeof(MainForm).GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null);
            });
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            Assert.True(ui.Join(60000), "the form did not close");
            Assert.Null(failure);
            return message;
        }

        static void Permanent(Form form, string box, string key)
        {
            ((RadioButton)form.Controls["radioButton_permanent"]).Checked = true;
            form.Controls[box].Text = key;
        }

        [Fact]
        public void TrialKey_SavedForAllFiveTypes()
        {
            const string key = "MN001-00112233445566778899AABBCCDD-EEFF";
            string message = SaveFromForm(f => f.Controls["textBox_trial"].Text = key);
            Assert.Equal("License key(s) successfully saved in registry.", message);
            foreach (string type in Types)
                Store.AssertSecured(key, Store.Read(type));
        }

        [Fact]
        public void PermanentMode_OneBoxFilled_SavesThatTypeAlone()
        {
            const string key = "MN002-FFEEDDCCBBAA9988776655443322-0A0B";
            string message = SaveFromForm(f => Permanent(f, "textBox_imapLicenseKey", key));
            Assert.Equal("License key(s) successfully saved in registry.", message);
            Store.AssertSecured(key, Store.Read("MailBee.ImapMail.Imap"));
            Assert.All(Types.Where(t => t != "MailBee.ImapMail.Imap"), t => Assert.Null(Store.Read(t)));
        }

        [Theory]
        [InlineData("MN12-0011")]
        [InlineData("")]
        public void InvalidOrNoKey_ShowsHint_WritesNothing(string key)
        {
            // Values are captured before the run, so the test holds whether or not earlier tests
            // left keys in the shared registry folder.
            string[] before = Types.Select(Store.Read).ToArray();
            string message = SaveFromForm(f => Permanent(f, "textBox_smtpLicenseKey", key));
            Assert.Equal("Your must input valid license key!", message);
            Assert.Equal(before, Types.Select(Store.Read).ToArray());
        }
    }
}

/*
 * Test helpers for the ASP.NET samples and the test mail server. WebApp copies an app folder to a
 * temporary directory, registers LicenceLift in the copy's Web.config and puts the test assembly
 * in its bin folder so that module type loads, then starts ./serve on a free loopback port and
 * waits until it accepts connections. Get and Post share the last response in html, from which
 * Post takes the hidden fields, so a page must be fetched before it is posted. Mailbox runs
 * doveadm against the config under /tmp/mailbee-mail to empty, fill and wait on a user's INBOX.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using System.Threading;
using System.Web;
using System.Xml.Linq;

namespace CsTests
{
    // Registered only in the test copy of a web app's Web.config: lifts the licence check inside that app.
    public class LicenceLift : IHttpModule
    {
        /// <summary>
        /// Runs when the hosted app initialises the module, which sets the flag inside the server
        /// process before that application instance handles requests.
        /// </summary>
        public void Init(HttpApplication context) { MailBee.License.LiftedForTests = true; }

        public void Dispose() { }
    }

    // Serves a copy of a web app folder through ./serve on a free loopback port and posts its forms.
    public class WebApp : IDisposable
    {
        public static readonly string Root = FindRoot();
        /// <summary>
        /// A GUID per instance keeps parallel copies apart; the server log goes beside it as dir +
        /// ".log".
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "webapp-" + Guid.NewGuid().ToString("N"));
        private readonly Process server;
        private readonly string url;
        private string html = "";

        public WebApp(string app)
        {
            // dir does not exist yet, so cp makes the app folder's copy become dir itself; waiting
            // keeps the Web.config edit from racing the copy.
            Process.Start("cp", $"-r '{Path.Combine(Root, app)}' '{dir}'").WaitForExit();
            string configFile = Path.Combine(dir, "Web.config");
            XDocument config = XDocument.Load(configFile);
            // Web.config must hold a system.web element, else Element gives null and this throws.
            config.Root.Element("system.web").Add(new XElement("httpModules", new XElement("add",
                new XAttribute("name", "LicenceLift"), new XAttribute("type", "CsTests.LicenceLift, CsTests"))));
            config.Save(configFile);
            // The module's type name "CsTests.LicenceLift, CsTests" resolves only through this
            // copy of the test assembly.
            File.Copy(typeof(WebApp).Assembly.Location, Path.Combine(dir, "bin", "CsTests.dll"), true);
            // Port 0 lets the OS choose a free port; the listener is stopped so serve can bind it.
            var listener = new System.Net.Sockets.TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            // exec makes sh replace itself with serve, so server.Id is serve's process and the
            // kill in Dispose reaches it.
            server = Process.Start(new ProcessStartInfo("sh", $"-c \"exec '{Root}/serve' '{dir}' {port} >'{dir}.log' 2>&1\"") { UseShellExecute = false });
            url = $"http://127.0.0.1:{port}/";
            // Polls every 200 ms; the filter lets the SocketException out once 30 seconds pass or
            // the server has exited, so the constructor throws then.
            for (DateTime deadline = DateTime.Now.AddSeconds(30); ; Thread.Sleep(200))
            {
                try { new System.Net.Sockets.TcpClient("127.0.0.1", port).Close(); break; }
                catch (System.Net.Sockets.SocketException) when (DateTime.Now < deadline && !server.HasExited) { }
            }
        }

        public string Get(string page) => Send(page, null);

        // Posts the last page's hidden fields with the given fields, clicking the named button.
        public string Post(string page, Dictionary<string, string> fields, string button)
        {
            // Only inputs written with type before name and value in double quotes match; values
            // are HTML-decoded, e.g. value="a&amp;b" gives "a&b"; a repeated name makes
            // ToDictionary throw.
            var form = Regex.Matches(html, "<input type=\"hidden\" name=\"([^\"]*)\"[^>]*value=\"([^\"]*)\"").Cast<Match>()
                .ToDictionary(m => m.Groups[1].Value, m => WebUtility.HtmlDecode(m.Groups[2].Value));
            // Given fields replace hidden fields of the same name.
            foreach (var field in fields) form[field.Key] = field.Value;
            // A form posts a submit button's name only when it was clicked, so its presence picks
            // the handler; the value only needs to be non-empty.
            form[button] = "x";
            // Only values are escaped, e.g. "a b" becomes "a%20b"; keys go as they are.
            return Send(page, string.Join("&", form.Select(f => f.Key + "=" + Uri.EscapeDataString(f.Value))));
        }

        private string Send(string page, string body)
        {
            using (var client = new WebClient())
            {
                // A null body means GET; either way the response becomes html for the next Post.
                if (body == null) return html = client.DownloadString(url + page);
                client.Headers[HttpRequestHeader.ContentType] = "application/x-www-form-urlencoded";
                return html = client.UploadString(url + page, body);
            }
        }

        private static string FindRoot()
        {
            string d = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(d, "MailBeeSamples.slnx"))) d = Path.GetDirectoryName(d.TrimEnd('/'));
            return d;
        }

        public void Dispose()
        {
            // SIGTERM, then up to 20 seconds' wait; the copy and log are deleted even if serve has
            // not exited by then.
            if (!server.HasExited) { Process.Start("kill", "-TERM " + server.Id).WaitForExit(); server.WaitForExit(20000); }
            Directory.Delete(dir, true);
            File.Delete(dir + ".log");
        }
    }

    // The test users' mailboxes of tests/mailservers (which must be started).
    public static class Mailbox
    {
        /// <summary>
        /// Holds both the dovecot config and the users' Maildirs.
        /// </summary>
        private const string State = "/tmp/mailbee-mail";

        public static void Clear(string user) => Doveadm(null, "expunge", "-u", user, "mailbox", "INBOX", "all");

        public static void Put(string user, string raw) => Doveadm(raw, "save", "-u", user);

        public static void WaitFor(string user)
        {
            string maildir = Path.Combine(State, "mail", user, "Maildir");
            // Any file in new or cur counts, including one already there, so Clear should come
            // first; throws after 20 seconds.
            for (DateTime deadline = DateTime.Now.AddSeconds(20); !new[] { "new", "cur" }.Any(d =>
                Directory.Exists(Path.Combine(maildir, d)) && Directory.GetFiles(Path.Combine(maildir, d)).Length > 0); Thread.Sleep(200))
            {
                if (DateTime.Now > deadline) throw new TimeoutException(user + " got no message");
            }
        }

        private static void Doveadm(string input, params string[] args)
        {
            // Arguments are joined with spaces and not quoted.
            var info = new ProcessStartInfo("doveadm", $"-c {State}/dovecot/dovecot.conf " + string.Join(" ", args))
                { UseShellExecute = false, RedirectStandardInput = true };
            using (Process p = Process.Start(info))
            {
                if (input != null) p.StandardInput.Write(input);
                // Closing stdin even without input gives doveadm save an end to its message.
                p.StandardInput.Close();
                p.WaitForExit();
                if (p.ExitCode != 0) throw new InvalidOperationException("doveadm " + string.Join(" ", args) + " failed");
            }
        }
    }
}

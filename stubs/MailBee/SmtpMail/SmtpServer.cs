// Stand-in for the mail library that the samples call (see README.md): an SMTP server to send through.
using System.Collections.Generic;
using MailBee.Security;

namespace MailBee.SmtpMail
{
    public class SmtpServer
    {
        public SmtpServer()
        {
            Port = 25;
        }

        public string Name { get; set; }
        public int Port { get; set; }
        public SslStartupMode SslMode { get; set; }
        public AuthenticationMethods AuthMethods { get; set; }
        public AuthenticationOptions AuthOptions { get; set; }
        public string AccountName { get; set; }
        public string Password { get; set; }
        public ClientServerCertificates SslCertificates { get; internal set; }
    }

    public class SmtpServers : List<SmtpServer>
    {
        public SmtpServer Add(string name)
        {
            return Add(name, null, null, AuthenticationMethods.None);
        }

        public SmtpServer Add(string name, string accountName, string password)
        {
            return Add(name, accountName, password, AuthenticationMethods.All);
        }

        public SmtpServer Add(string name, string accountName, string password, AuthenticationMethods methods)
        {
            var server = new SmtpServer { Name = name, AccountName = accountName, Password = password, AuthMethods = methods };
            Add(server);
            return server;
        }
    }
}

// Stand-in for the mail library that the samples call (see README.md): sending a message through an SMTP
// server or, with none named, directly to each recipient domain's MX host, handing on to MailKit and DnsClient.
using System;
using System.Collections.Generic;
using System.Linq;
using DnsClient;
using MailBee.Mime;
using MimeKit;

namespace MailBee.SmtpMail
{
    public class Smtp
    {
        public static string LicenseKey { get; set; }

        public Smtp()
        {
            License.Check(LicenseKey);
            Message = new MailMessage();
            SmtpServers = new SmtpServers();
            DnsServers = new DnsServerCollection();
        }

        public MailMessage Message { get; set; }
        public SmtpServers SmtpServers { get; private set; }
        public DnsServerCollection DnsServers { get; private set; }

        public event EventHandler<TlsStartedEventArgs> TlsStarted;

        public void Send()
        {
            MimeMessage mime = Message.Mime;
            mime.Date = DateTimeOffset.Now;
            MailboxAddress sender = mime.From.Mailboxes.FirstOrDefault();
            List<MailboxAddress> recipients = mime.To.Mailboxes.Concat(mime.Cc.Mailboxes).Concat(mime.Bcc.Mailboxes).ToList();
            if (sender == null || recipients.Count == 0)
            {
                throw new MailBeeException("The message has no sender or no recipients.");
            }
            if (SmtpServers.Count > 0)
            {
                Send(SmtpServers[0], mime, sender, recipients);
                return;
            }
            var lookup = new LookupClient(DnsServers.ToArray());
            foreach (IGrouping<string, MailboxAddress> domain in recipients.GroupBy(r => r.Domain.ToLowerInvariant()))
            {
                var mx = Service.Run(() => lookup.Query(domain.Key, QueryType.MX)).Answers.MxRecords()
                    .OrderBy(r => r.Preference).FirstOrDefault();
                if (mx == null)
                {
                    throw new MailBeeException("No MX record found for domain " + domain.Key + ".");
                }
                Send(new SmtpServer { Name = mx.Exchange.Value.TrimEnd('.') }, mime, sender, domain.ToList());
            }
        }

        private void Send(SmtpServer server, MimeMessage mime, MailboxAddress sender, List<MailboxAddress> recipients)
        {
            using (var client = new MailKit.Net.Smtp.SmtpClient())
            {
                var service = new Service(client);
                service.Connect(server.Name, server.Port, server.SslMode);
                if (client.IsSecure)
                {
                    server.SslCertificates = service.SslCertificates;
                    if (TlsStarted != null)
                    {
                        TlsStarted(this, new TlsStartedEventArgs());
                    }
                }
                service.Login(server.AccountName, server.Password, server.AuthMethods);
                Service.Run(() => client.Send(mime, sender, recipients));
                service.Disconnect();
            }
        }
    }

    public class DnsServerCollection : List<NameServer>
    {
        // The DNS servers this machine is set to use.
        public void Autodetect()
        {
            Clear();
            AddRange(Service.Run(() => NameServer.ResolveNameServers(true, false)));
        }
    }
}

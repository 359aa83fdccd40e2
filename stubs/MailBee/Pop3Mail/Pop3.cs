// Stand-in for the mail library that the samples call (see README.md): the POP3 client, handing on
// to MailKit's Pop3Client.
using System;
using MailBee.Mime;
using MailBee.Security;
using MailKit;
using MailKit.Net.Pop3;
using MimeKit;

namespace MailBee.Pop3Mail
{
    public class Pop3
    {
        private readonly Pop3Client _client = new Pop3Client();
        private readonly Service _service;

        public Pop3()
        {
            License.Check(LicenseKey);
            _service = new Service(_client);
        }

        public static string LicenseKey { get; set; }

        public SslStartupMode SslMode { get; set; }

        public ClientServerCertificates SslCertificates
        {
            get { return _service.SslCertificates; }
        }

        public bool IsConnected
        {
            get { return _client.IsConnected; }
        }

        public int InboxMessageCount
        {
            get { return _client.Count; }
        }

        public event Pop3MessageDownloadedEventHandler MessageDownloaded;

        public event Pop3MessageDataChunkReceivedEventHandler MessageDataChunkReceived;

        public bool Connect(string serverName)
        {
            return Connect(serverName, SslMode == SslStartupMode.OnConnect ? 995 : 110);
        }

        public bool Connect(string serverName, int port)
        {
            _service.Connect(serverName, port, SslMode);
            return true;
        }

        // The flag, which callers pass as True, changes nothing here.
        public IAsyncResult BeginConnect(string serverName, int port, bool flag, AsyncCallback callback, object state)
        {
            return _service.BeginConnect(() => Connect(serverName, port), callback, state);
        }

        public bool EndConnect()
        {
            _service.EndConnect();
            return true;
        }

        public bool StartTls()
        {
            _service.StartTls();
            return true;
        }

        public bool Login(string accountName, string password)
        {
            return Login(accountName, password, AuthenticationMethods.All);
        }

        public bool Login(string accountName, string password, AuthenticationMethods authMethods)
        {
            _service.Login(accountName, password, authMethods);
            return true;
        }

        public bool Login(string accountName, string password, AuthenticationMethods authMethods, AuthenticationOptions options, object saslMethod)
        {
            // In this stub, options and saslMethod are dropped, unlike in MailBee, which uses them
            // in the login.
            return Login(accountName, password, authMethods);
        }

        public MailMessageCollection DownloadMessageHeaders()
        {
            var messages = new MailMessageCollection();
            var sizes = Service.Run(() => _client.GetMessageSizes(_service.AbortToken));
            for (int i = 0; i < sizes.Count; i++)
            {
                int index = i;
                MimeMessage mime = Service.Run(() =>
                {
                    using (var stream = _client.GetStream(index, true, _service.AbortToken))
                    {
                        return MimeMessage.Load(stream);
                    }
                });
                var message = new MailMessage(mime) { HeadersOnly = true, SizeOnServer = sizes[i], IndexOnServer = i + 1 };
                messages.Add(message);
                Pop3MessageDownloadedEventHandler handler = MessageDownloaded;
                if (handler != null)
                {
                    // The event args carry nothing in this stub, unlike MailBee's, which hand the
                    // downloaded message to the handler.
                    _service.Raise(() => handler(this, new Pop3MessageDownloadedEventArgs()));
                }
            }
            return messages;
        }

        // index 1 is the oldest message.
        public MailMessage DownloadEntireMessage(int index)
        {
            var progress = new Progress(bytes =>
            {
                Pop3MessageDataChunkReceivedEventHandler handler = MessageDataChunkReceived;
                if (handler != null)
                {
                    _service.Raise(() => handler(this, new Pop3MessageDataChunkReceivedEventArgs(bytes)));
                }
            });
            MimeMessage mime = Service.Run(() => _client.GetMessage(index - 1, _service.AbortToken, progress));
            return new MailMessage(mime) { IndexOnServer = index };
        }

        public bool Disconnect()
        {
            _service.Disconnect();
            return true;
        }

        public void Abort()
        {
            _service.Abort();
        }
    }

    public delegate void Pop3MessageDownloadedEventHandler(object sender, Pop3MessageDownloadedEventArgs e);

    public class Pop3MessageDownloadedEventArgs : EventArgs
    {
    }

    public delegate void Pop3MessageDataChunkReceivedEventHandler(object sender, Pop3MessageDataChunkReceivedEventArgs e);

    public class Pop3MessageDataChunkReceivedEventArgs : EventArgs
    {
        internal Pop3MessageDataChunkReceivedEventArgs(int totalBytesReceived)
        {
            TotalBytesReceived = totalBytesReceived;
        }

        public int TotalBytesReceived { get; private set; }
    }
}

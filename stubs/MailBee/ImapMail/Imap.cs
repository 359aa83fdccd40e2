// Stand-in for the mail library that the samples call (see README.md): the IMAP client, handing on to
// MailKit's ImapClient.
using System;
using System.Linq;
using System.Threading;
using MailKit;
using MailKit.Net.Imap;
using MailKit.Search;
using MailBee.Mime;
using MailBee.Security;

namespace MailBee.ImapMail
{
    public class Imap
    {
        private readonly ImapClient _client = new ImapClient();
        private readonly Service _service;
        private IMailFolder _folder;

        public Imap()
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

        public int MessageCount
        {
            get { return _folder == null ? 0 : _folder.Count; }
        }

        public event ImapEnvelopeDownloadedEventHandler EnvelopeDownloaded;

        public event ImapEnvelopeDataChunkReceivedEventHandler EnvelopeDataChunkReceived;

        public void Connect(string serverName)
        {
            Connect(serverName, SslMode == SslStartupMode.OnConnect ? 993 : 143);
        }

        public void Connect(string serverName, int port)
        {
            _folder = null;
            _service.Connect(serverName, port, SslMode);
        }

        public IAsyncResult BeginConnect(string serverName, int port, AsyncCallback callback, object state)
        {
            return _service.BeginConnect(() => Connect(serverName, port), callback, state);
        }

        public void EndConnect()
        {
            _service.EndConnect();
        }

        public void StartTls()
        {
            _service.StartTls();
        }

        public void Login(string accountName, string password)
        {
            Login(accountName, password, AuthenticationMethods.All);
        }

        public void Login(string accountName, string password, AuthenticationMethods authMethods)
        {
            _service.Login(accountName, password, authMethods);
        }

        public void Login(string accountName, string password, AuthenticationMethods authMethods,
            AuthenticationOptions authOptions, object saslMethod)
        {
            // authOptions and saslMethod are ignored in this stub, whereas MailBee uses them in
            // the login.
            _service.Login(accountName, password, authMethods);
        }

        public bool SelectFolder(string folderName)
        {
            _folder = Service.Run(() =>
            {
                IMailFolder folder = folderName.Equals("Inbox", StringComparison.OrdinalIgnoreCase)
                    ? _client.Inbox : _client.GetFolder(folderName);
                folder.Open(FolderAccess.ReadWrite);
                return folder;
            });
            return true;
        }

        // Only UID searches for "ALL" and "NEW" (recent and unseen) are asked for by the samples.
        public UidCollection Search(bool returnUids, string searchCondition, string charset)
        {
            // In this stub, any condition other than NEW runs as ALL, and returnUids and charset
            // are ignored; MailBee sends the condition to the server as written.
            SearchQuery query = searchCondition.Trim().ToUpperInvariant() == "NEW" ? SearchQuery.New : SearchQuery.All;
            return new UidCollection(Service.Run(() => Folder.Search(query)));
        }

        public EnvelopeCollection DownloadEnvelopes(string messageIndexSet, bool indexIsUid, EnvelopeParts parts,
            int bodyStructureOptions)
        {
            UniqueIdSet uids;
            // This stub throws when indexIsUid is false, while MailBee then reads the set as
            // sequence numbers.
            if (!indexIsUid || !UniqueIdSet.TryParse(messageIndexSet, out uids))
            {
                throw new MailBeeException("Not a UID set: " + messageIndexSet);
            }
            IMailFolder folder = Folder;
            EventHandler<MessageSummaryFetchedEventArgs> fetched = (sender, e) =>
            {
                ImapEnvelopeDownloadedEventHandler handler = EnvelopeDownloaded;
                if (handler != null)
                {
                    var envelope = new Envelope(e.Message);
                    _service.Raise(() => handler(this, new ImapEnvelopeDownloadedEventArgs(envelope)));
                }
            };
            folder.MessageSummaryFetched += fetched;
            try
            {
                var envelopes = new EnvelopeCollection();
                envelopes.AddRange(Service.Run(() => folder.Fetch(uids, Envelope.Items(parts)))
                    .OrderBy(summary => summary.Index).Select(summary => new Envelope(summary)));
                return envelopes;
            }
            finally
            {
                folder.MessageSummaryFetched -= fetched;
            }
        }

        // The message by its sequence number (1 = oldest) or, with indexIsUid, by its UID.
        public MailMessage DownloadEntireMessage(long index, bool indexIsUid)
        {
            var progress = new Progress(bytes =>
            {
                ImapEnvelopeDataChunkReceivedEventHandler handler = EnvelopeDataChunkReceived;
                if (handler != null)
                {
                    _service.Raise(() => handler(this, new ImapEnvelopeDataChunkReceivedEventArgs(bytes)));
                }
            });
            MimeKit.MimeMessage mime = Service.Run(() => indexIsUid
                ? Folder.GetMessage(new UniqueId((uint)index), CancellationToken.None, progress)
                : Folder.GetMessage((int)index - 1, CancellationToken.None, progress));
            return new MailMessage(mime);
        }

        public void Disconnect()
        {
            _folder = null;
            _service.Disconnect();
        }

        // Closing the connection makes the pending call fail with a MailBeeException.
        public void Abort()
        {
            _client.Dispose();
        }

        private IMailFolder Folder
        {
            get
            {
                if (_folder == null)
                {
                    throw new MailBeeException("No folder is selected.");
                }
                return _folder;
            }
        }
    }

    public delegate void ImapEnvelopeDownloadedEventHandler(object sender, ImapEnvelopeDownloadedEventArgs e);

    public delegate void ImapEnvelopeDataChunkReceivedEventHandler(object sender, ImapEnvelopeDataChunkReceivedEventArgs e);

    public class ImapEnvelopeDownloadedEventArgs : EventArgs
    {
        internal ImapEnvelopeDownloadedEventArgs(Envelope envelope)
        {
            Envelope = envelope;
        }

        public Envelope Envelope { get; private set; }
    }

    public class ImapEnvelopeDataChunkReceivedEventArgs : EventArgs
    {
        internal ImapEnvelopeDataChunkReceivedEventArgs(int totalBytesReceived)
        {
            TotalBytesReceived = totalBytesReceived;
        }

        public int TotalBytesReceived { get; private set; }
    }
}

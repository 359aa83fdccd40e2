// Stand-in for the mail library that the samples call (see README.md): what the SMTP, POP3 and IMAP
// classes share, handing on to MailKit's clients.
using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Threading;
using System.Threading.Tasks;
using MailKit;
using MailKit.Security;
using MailBee.Security;

namespace MailBee
{
    internal class Service
    {
        private readonly MailService _client;
        private readonly CancellationTokenSource _abort = new CancellationTokenSource();
        // The context of the thread that created the client (a form's, in the WinForms samples).
        private readonly SynchronizationContext _context = SynchronizationContext.Current;
        private Task _connecting;
        // Raised events in order: Mono may run a context's posts out of order, so each post runs the oldest.
        private readonly ConcurrentQueue<Action> _raised = new ConcurrentQueue<Action>();

        internal Service(MailService client)
        {
            _client = client;
            // Any server certificate is accepted; the caller checks it through SslCertificates. MailKit's
            // sender is the host name.
            _client.ServerCertificateValidationCallback = (sender, certificate, chain, errors) =>
            {
                SslCertificates = new ClientServerCertificates(new Certificate(new X509Certificate2(certificate), sender as string));
                return true;
            };
        }

        internal ClientServerCertificates SslCertificates { get; private set; }

        // Passed to every call of the client, so that Abort makes the pending one throw.
        internal CancellationToken AbortToken
        {
            get { return _abort.Token; }
        }

        internal void Abort()
        {
            _abort.Cancel();
        }

        internal void Connect(string host, int port, SslStartupMode mode)
        {
            SecureSocketOptions options = mode == SslStartupMode.OnConnect ? SecureSocketOptions.SslOnConnect
                : mode == SslStartupMode.UseStartTls ? SecureSocketOptions.StartTls : SecureSocketOptions.None;
            Run(() => _client.Connect(host, port, options, AbortToken));
        }

        // Runs connect on a worker thread, which then runs the callback with state as its AsyncState.
        internal IAsyncResult BeginConnect(Action connect, AsyncCallback callback, object state)
        {
            _connecting = Task.Factory.StartNew(s => connect(), state,
                CancellationToken.None, TaskCreationOptions.LongRunning, TaskScheduler.Default);
            if (callback != null)
            {
                _connecting.ContinueWith(task => callback(task), TaskContinuationOptions.LongRunning);
            }
            return _connecting;
        }

        // Rethrows what the connect of BeginConnect threw.
        internal void EndConnect()
        {
            _connecting.GetAwaiter().GetResult();
        }

        // With SslMode UseStartTls, Connect has already secured the connection.
        internal void StartTls()
        {
            if (!_client.IsSecure)
            {
                throw new MailBeeException("STARTTLS is started on Connect when SslMode is UseStartTls.");
            }
        }

        internal void Login(string accountName, string password, AuthenticationMethods methods)
        {
            if (methods == AuthenticationMethods.None)
            {
                return;
            }
            if ((methods & AuthenticationMethods.All) == AuthenticationMethods.Regular)
            {
                foreach (string mechanism in _client.AuthenticationMechanisms.ToList())
                {
                    if (mechanism != "PLAIN" && mechanism != "LOGIN")
                    {
                        _client.AuthenticationMechanisms.Remove(mechanism);
                    }
                }
            }
            Run(() => _client.Authenticate(accountName, password, AbortToken));
        }

        // Raises an event on the creating thread's context without waiting for it, else right here.
        internal void Raise(Action raise)
        {
            if (_context == null)
            {
                raise();
            }
            else
            {
                _raised.Enqueue(raise);
                _context.Post(state =>
                {
                    Action oldest;
                    _raised.TryDequeue(out oldest);
                    oldest();
                }, null);
            }
        }

        internal void Disconnect()
        {
            Run(() => _client.Disconnect(true, AbortToken));
        }

        // Runs a call of the MailKit client and turns its failures into the exceptions callers catch.
        internal static T Run<T>(Func<T> call)
        {
            try
            {
                return call();
            }
            catch (MailBeeException)
            {
                throw;
            }
            catch (SslHandshakeException ex)
            {
                throw new MailBeeSslWin32Exception(ex.Message, ex);
            }
            catch (System.Security.Authentication.AuthenticationException ex)
            {
                throw new MailBeeSslWin32Exception(ex.Message, ex);
            }
            catch (Exception ex)
            {
                throw new MailBeeException(ex.Message, ex);
            }
        }

        internal static void Run(Action call)
        {
            Run<object>(() => { call(); return null; });
        }
    }

    // Reports the bytes of a message received so far.
    internal class Progress : ITransferProgress
    {
        private readonly Action<int> _report;

        internal Progress(Action<int> report)
        {
            _report = report;
        }

        public void Report(long bytesTransferred, long totalSize)
        {
            _report((int)bytesTransferred);
        }

        public void Report(long bytesTransferred)
        {
            _report((int)bytesTransferred);
        }
    }
}

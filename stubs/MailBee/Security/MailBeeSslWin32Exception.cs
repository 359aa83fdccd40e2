// Stand-in for the mail library that the samples call (see README.md): a failed TLS handshake.
using System;

namespace MailBee.Security
{
    public class MailBeeSslWin32Exception : MailBeeException
    {
        public MailBeeSslWin32Exception(string message, Exception inner) : base(message, inner) { }
    }
}

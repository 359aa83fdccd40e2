// Stand-in for the mail library that the samples call (see README.md): its exceptions.
using System;

namespace MailBee
{
    public class MailBeeException : Exception
    {
        public MailBeeException(string message) : base(message) { }

        public MailBeeException(string message, Exception inner) : base(message, inner) { }
    }

    public class MailBeeIOException : MailBeeException
    {
        public MailBeeIOException(string message, Exception inner) : base(message, inner) { }
    }
}

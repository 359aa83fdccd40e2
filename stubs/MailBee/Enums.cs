// Stand-in for the mail library that the samples call (see README.md): settings shared by the
// SMTP, POP3 and IMAP classes, and the argument of the TlsStarted event.
using System;

namespace MailBee
{
    [Flags]
    public enum AuthenticationMethods
    {
        None = 0,
        Regular = 1,
        TrySimple = 1,
        All = 1023,
        Auto = 1023,
        UseAuto = 1023
    }

    [Flags]
    public enum AuthenticationOptions
    {
        None = 0,
        AllowProtectedPasswordAuthentication = 4
    }

    public enum SslStartupMode
    {
        Manual = 0,
        OnConnect = 1,
        UseStartTls = 2
    }

    // The argument of Smtp.TlsStarted.
    public class TlsStartedEventArgs : EventArgs
    {
    }
}

// Stand-in for the mail library that the samples call (see README.md): the failed checks of a certificate.
using System;

namespace MailBee.Security
{
    // The chain checks keep the values of X509ChainStatusFlags.
    [Flags]
    public enum CertificateValidationFlags
    {
        None = 0,
        NotTimeValid = 1,
        Revoked = 4,
        NotSignatureValid = 8,
        NotValidForUsage = 16,
        UntrustedRoot = 32,
        RevocationStatusUnknown = 64,
        Cyclic = 128,
        PartialChain = 65536,
        NameMismatch = 0x40000000
    }
}

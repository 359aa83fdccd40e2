// Stand-in for the mail library that the samples call (see README.md): a certificate.
using System;
using System.Security.Cryptography.X509Certificates;

namespace MailBee.Security
{
    public class Certificate
    {
        internal Certificate(X509Certificate2 certificate)
        {
            X509 = certificate;
        }

        internal X509Certificate2 X509 { get; private set; }

        public string IssuedTo
        {
            get { return X509.GetNameInfo(X509NameType.SimpleName, false); }
        }

        public string IssuedBy
        {
            get { return X509.GetNameInfo(X509NameType.SimpleName, true); }
        }

        public DateTime ValidToDate
        {
            get { return X509.NotAfter; }
        }

        public bool HasPrivateKey
        {
            get { return X509.HasPrivateKey; }
        }
    }

    public class ClientServerCertificates
    {
        internal ClientServerCertificates(Certificate server)
        {
            Server = server;
        }

        public Certificate Server { get; private set; }
    }
}

// Stand-in for the mail library that the samples call (see README.md): a certificate.
using System;
using System.Security.Cryptography.X509Certificates;
using Org.BouncyCastle.Crypto;

namespace MailBee.Security
{
    public class Certificate
    {
        internal Certificate(X509Certificate2 certificate)
        {
            X509 = certificate;
        }

        // A certificate of a .pfx file or a .cer file, read by BouncyCastle, with its private key if any.
        internal Certificate(Org.BouncyCastle.X509.X509Certificate certificate, AsymmetricKeyParameter key)
            : this(new X509Certificate2(certificate.GetEncoded()))
        {
            Bc = certificate;
            Key = key;
        }

        internal X509Certificate2 X509 { get; private set; }

        internal Org.BouncyCastle.X509.X509Certificate Bc { get; private set; }

        internal AsymmetricKeyParameter Key { get; private set; }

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
            get { return Key != null || X509.HasPrivateKey; }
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

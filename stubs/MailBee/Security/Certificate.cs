// Stand-in for the mail library that the samples call (see README.md): a certificate.
using System;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using Org.BouncyCastle.Crypto;

namespace MailBee.Security
{
    public class Certificate
    {
        internal Certificate(X509Certificate2 certificate, string hostName = null)
        {
            X509 = certificate;
            _hostName = hostName;
        }

        // A certificate of a .pfx file or a .cer file, read by BouncyCastle, with its private key if any.
        internal Certificate(Org.BouncyCastle.X509.X509Certificate certificate, AsymmetricKeyParameter key)
            : this(new X509Certificate2(certificate.GetEncoded()))
        {
            Bc = certificate;
            Key = key;
        }

        // The host the certificate was received from; null for certificates from files and stores.
        private readonly string _hostName;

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

        public CertificateValidationFlags Validate()
        {
            CertificateValidationFlags flags = CertificateValidationFlags.None;
            using (X509Chain chain = new X509Chain())
            {
                chain.ChainPolicy.RevocationMode = X509RevocationMode.NoCheck;
                if (!chain.Build(X509))
                {
                    foreach (X509ChainStatus status in chain.ChainStatus)
                    {
                        flags |= (CertificateValidationFlags)status.Status;
                    }
                }
            }
            if (_hostName != null && !NamesHost())
            {
                flags |= CertificateValidationFlags.NameMismatch;
            }
            return flags;
        }

        private bool NamesHost()
        {
            // The subject alternative names ("DNS Name=a, IP Address=b") or else the common name.
            X509Extension altNames = X509.Extensions["2.5.29.17"];
            string[] names = altNames == null ? new[] { X509.GetNameInfo(X509NameType.SimpleName, false) }
                : altNames.Format(false).Split(',').Select(n => n.Substring(n.IndexOf('=') + 1).Trim()).ToArray();
            int dot = _hostName.IndexOf('.');
            return names.Any(n => string.Equals(n, _hostName, StringComparison.OrdinalIgnoreCase)
                || n.StartsWith("*.") && dot > 0 && string.Equals(n.Substring(1), _hostName.Substring(dot), StringComparison.OrdinalIgnoreCase));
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

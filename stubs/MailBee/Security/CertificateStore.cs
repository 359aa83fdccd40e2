// Stand-in for the mail library that the samples call (see README.md): certificate stores (a .pfx file,
// a .cer file or the current user's system store), read through BouncyCastle.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using MimeKit.Cryptography;
using Org.BouncyCastle.Pkcs;
using Org.BouncyCastle.Security;
using Org.BouncyCastle.X509;

namespace MailBee.Security
{
    public enum CertStoreType
    {
        PfxFile = 1,
        FileStoreFile = 1,
        CertPfx = 1,
        FileCert = 2,
        FileStoreCertFile = 2,
        CertCer = 2,
        OsCertStore = 3,
        WinCurrentUserMy = 3,
        CertSysStore = 3
    }

    public enum CertificateFields
    {
        EmailAddress = 1
    }

    public class CertificateCollection : List<Certificate>
    {
    }

    // NativeErrorCode is the Windows error code of the failure, as callers test it.
    public class MailBeeCertificateStoreWin32Exception : MailBeeException
    {
        internal const int PathNotFound = 3;
        internal const int InvalidPassword = 86;
        internal const int InvalidArgument = unchecked((int)0x80070057);
        internal const int BadEncoding = unchecked((int)0x80092002);

        internal MailBeeCertificateStoreWin32Exception(string message, int code, Exception inner) : base(message, inner)
        {
            NativeErrorCode = code;
        }

        public int NativeErrorCode { get; private set; }
    }

    public class CertificateStore
    {
        private readonly List<Certificate> _certificates = new List<Certificate>();

        public CertificateStore(string name, CertStoreType type, string password)
        {
            name = name ?? string.Empty;
            if (type == CertStoreType.OsCertStore)
            {
                LoadSystemStore(name);
            }
            else if (type == CertStoreType.PfxFile)
            {
                LoadPfx(Read(name, true), password ?? string.Empty);
            }
            else
            {
                LoadCertificates(Read(name, false));
            }
        }

        internal IEnumerable<Certificate> Certificates
        {
            get { return _certificates; }
        }

        public CertificateCollection FindCertificates(string value, CertificateFields field)
        {
            var found = new CertificateCollection();
            found.AddRange(_certificates.Where(c => string.Equals(c.Bc.GetSubjectEmailAddress(), value, StringComparison.OrdinalIgnoreCase)));
            return found;
        }

        private static byte[] Read(string path, bool pfx)
        {
            try
            {
                byte[] data = File.ReadAllBytes(path);
                if (data.Length == 0 && pfx)
                {
                    throw new IOException("The file " + path + " is empty.");
                }
                return data;
            }
            catch (Exception ex) when (pfx && (ex is IOException || ex is ArgumentException || ex is UnauthorizedAccessException))
            {
                throw new MailBeeIOException("Cannot read the file \"" + path + "\": " + ex.Message, ex);
            }
            catch (Exception ex) when (ex is IOException || ex is ArgumentException || ex is UnauthorizedAccessException)
            {
                throw new MailBeeCertificateStoreWin32Exception("Cannot open the certificate file \"" + path + "\": " + ex.Message,
                    MailBeeCertificateStoreWin32Exception.PathNotFound, ex);
            }
        }

        private void LoadPfx(byte[] data, string password)
        {
            var store = new Pkcs12StoreBuilder().Build();
            try
            {
                store.Load(new MemoryStream(data), password.ToCharArray());
            }
            catch (IOException ex) when (ex.Message.Contains("wrong password"))
            {
                throw new MailBeeCertificateStoreWin32Exception("The PFX password is not valid.",
                    MailBeeCertificateStoreWin32Exception.InvalidPassword, ex);
            }
            catch (Exception ex)
            {
                throw new MailBeeCertificateStoreWin32Exception("The file is not a PFX file: " + ex.Message,
                    MailBeeCertificateStoreWin32Exception.BadEncoding, ex);
            }
            foreach (string alias in store.Aliases)
            {
                X509CertificateEntry entry = store.GetCertificate(alias);
                if (entry != null)
                {
                    _certificates.Add(new Certificate(entry.Certificate, store.IsKeyEntry(alias) ? store.GetKey(alias).Key : null));
                }
            }
        }

        private void LoadCertificates(byte[] data)
        {
            try
            {
                foreach (Org.BouncyCastle.X509.X509Certificate certificate in new X509CertificateParser().ReadCertificates(data))
                {
                    _certificates.Add(new Certificate(certificate, null));
                }
            }
            catch (Exception ex)
            {
                throw new MailBeeCertificateStoreWin32Exception("The file is not a certificate file: " + ex.Message,
                    MailBeeCertificateStoreWin32Exception.BadEncoding, ex);
            }
            if (_certificates.Count == 0)
            {
                throw new MailBeeCertificateStoreWin32Exception("The file holds no certificate.",
                    MailBeeCertificateStoreWin32Exception.BadEncoding, null);
            }
        }

        private void LoadSystemStore(string name)
        {
            if (name.IndexOfAny(new[] { '/', '\\', '.' }) >= 0)
            {
                throw new MailBeeCertificateStoreWin32Exception("\"" + name + "\" is not the name of a system certificate store.",
                    MailBeeCertificateStoreWin32Exception.InvalidArgument, null);
            }
            var store = new X509Store(name.Length == 0 ? "My" : name, StoreLocation.CurrentUser);
            store.Open(OpenFlags.ReadOnly);
            foreach (X509Certificate2 certificate in store.Certificates)
            {
                _certificates.Add(new Certificate(DotNetUtilities.FromX509Certificate(certificate),
                    certificate.HasPrivateKey ? DotNetUtilities.GetKeyPair(certificate.PrivateKey).Private : null));
            }
            store.Close();
        }
    }
}

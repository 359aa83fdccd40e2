// Stand-in for the mail library that the samples call (see README.md): signing, encrypting, decrypting
// and verifying messages with S/MIME, handing on to MimeKit's BouncyCastle-based context.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using MailBee.Mime;
using MimeKit;
using MimeKit.Cryptography;
using Org.BouncyCastle.Cms;
using Org.BouncyCastle.Pkcs;
using Org.BouncyCastle.Security;
using BcCertificate = Org.BouncyCastle.X509.X509Certificate;

namespace MailBee.Security
{
    // The checks of Verify: a flag is set in the result when its check was asked for and failed.
    [Flags]
    public enum MessageVerificationFlags
    {
        None = 0,
        SignatureIntegrity = 1,
        CertificateValidityPeriod = 2,
        TrustedRoot = 4,
        SignerEmailMatchesSender = 8,
        Default = 7,
        All = 15
    }

    public class SmimeResult
    {
        public MailMessage DecryptedMessage { get; internal set; }

        public MessageVerificationFlags VerificationResult { get; internal set; }
    }

    public class MailBeeSmimeWin32Exception : MailBeeException
    {
        internal const int NoDecryptCertificate = unchecked((int)0x8009200C);

        internal MailBeeSmimeWin32Exception(string message, int code, Exception inner) : base(message, inner)
        {
            NativeErrorCode = code;
        }

        public int NativeErrorCode { get; private set; }
    }

    public class Smime
    {
        public Smime()
        {
            License.Check(Powerup.LicenseKey);
        }

        public MailMessage Sign(MailMessage message, Certificate certificate)
        {
            using (var context = new TemporarySecureMimeContext())
            {
                var signer = new CmsSigner(certificate.Bc, certificate.Key) { DigestAlgorithm = DigestAlgorithm.Sha256 };
                return WithBody(message, MultipartSigned.Create(context, signer, message.Mime.Body));
            }
        }

        public MailMessage Encrypt(MailMessage message, CertificateCollection certificates)
        {
            var recipients = new CmsRecipientCollection();
            foreach (Certificate certificate in certificates)
            {
                recipients.Add(new CmsRecipient(certificate.Bc));
            }
            using (var context = new TemporarySecureMimeContext())
            {
                return WithBody(message, ApplicationPkcs7Mime.Encrypt(context, recipients, message.Mime.Body));
            }
        }

        public SmimeResult Decrypt(MailMessage message, params CertificateStore[] stores)
        {
            using (var context = new TemporarySecureMimeContext())
            {
                // The context takes private keys as PKCS#12 only.
                var pfx = new Pkcs12StoreBuilder().Build();
                foreach (Certificate certificate in stores.SelectMany(s => s.Certificates).Where(c => c.Key != null))
                {
                    pfx.SetKeyEntry("key" + pfx.Count, new AsymmetricKeyEntry(certificate.Key), new[] { new X509CertificateEntry(certificate.Bc) });
                }
                var data = new MemoryStream();
                pfx.Save(data, new char[0], new SecureRandom());
                data.Position = 0;
                context.Import(data, string.Empty);
                try
                {
                    return new SmimeResult { DecryptedMessage = WithBody(message, ((ApplicationPkcs7Mime)message.Mime.Body).Decrypt(context)) };
                }
                catch (CmsException ex)
                {
                    throw new MailBeeSmimeWin32Exception("Cannot decrypt the message: " + ex.Message,
                        MailBeeSmimeWin32Exception.NoDecryptCertificate, ex);
                }
            }
        }

        public SmimeResult Verify(MailMessage message, MessageVerificationFlags flags, CertificateStore caStore)
        {
            var failed = MessageVerificationFlags.SignatureIntegrity;
            var signed = message.Mime.Body as MultipartSigned;
            using (var context = new TemporarySecureMimeContext())
            {
                DigitalSignatureCollection signatures;
                try
                {
                    signatures = signed.Verify(context);
                }
                catch (Exception)
                {
                    return new SmimeResult { VerificationResult = flags & failed };
                }
                foreach (SecureMimeDigitalSignature signature in signatures)
                {
                    var signer = ((SecureMimeDigitalCertificate)signature.SignerCertificate).Certificate;
                    failed = MessageVerificationFlags.None;
                    if (!VerifiesSignature(signature))
                    {
                        failed |= MessageVerificationFlags.SignatureIntegrity;
                    }
                    if (!signer.IsValidNow)
                    {
                        failed |= MessageVerificationFlags.CertificateValidityPeriod;
                    }
                    if (!IsTrusted(signer, caStore))
                    {
                        failed |= MessageVerificationFlags.TrustedRoot;
                    }
                    if (!string.Equals(signer.GetSubjectEmailAddress(), message.From.Email, StringComparison.OrdinalIgnoreCase))
                    {
                        failed |= MessageVerificationFlags.SignerEmailMatchesSender;
                    }
                }
            }
            return new SmimeResult { VerificationResult = flags & failed };
        }

        private static bool VerifiesSignature(SecureMimeDigitalSignature signature)
        {
            try
            {
                return signature.Verify(true);
            }
            catch (DigitalSignatureVerifyException)
            {
                return false;
            }
        }

        // The signer's certificate must be, or be issued by, a certificate of the CA store or of the user's or
        // machine's trusted root store.
        private static bool IsTrusted(BcCertificate certificate, CertificateStore caStore)
        {
            var roots = new List<BcCertificate>();
            if (caStore != null)
            {
                roots.AddRange(caStore.Certificates.Select(c => c.Bc));
            }
            foreach (StoreLocation location in new[] { StoreLocation.CurrentUser, StoreLocation.LocalMachine })
            {
                var store = new X509Store(StoreName.Root, location);
                store.Open(OpenFlags.ReadOnly);
                roots.AddRange(store.Certificates.Cast<X509Certificate2>().Select(DotNetUtilities.FromX509Certificate));
                store.Close();
            }
            return roots.Any(root => root.Equals(certificate) || IsIssuer(root, certificate));
        }

        private static bool IsIssuer(BcCertificate issuer, BcCertificate certificate)
        {
            if (!issuer.SubjectDN.Equivalent(certificate.IssuerDN))
            {
                return false;
            }
            try
            {
                certificate.Verify(issuer.GetPublicKey());
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        // A copy of the message's headers with the given body.
        private static MailMessage WithBody(MailMessage message, MimeEntity body)
        {
            var mime = new MimeMessage(message.Mime.Headers.Where(h => !h.Id.ToString().StartsWith("Content", StringComparison.Ordinal) && h.Id != HeaderId.MimeVersion));
            mime.Body = body;
            return new MailMessage(mime);
        }
    }
}

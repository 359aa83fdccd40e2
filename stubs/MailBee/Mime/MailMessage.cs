// Stand-in for the mail library that the samples call (see README.md): an e-mail message, composed
// by the caller or parsed from a downloaded one, handing on to MimeKit.
using System;
using System.Collections.Generic;
using System.Linq;
using MimeKit;
using MimeKit.Cryptography;

namespace MailBee.Mime
{
    public class MailMessage
    {
        private readonly MimeMessage _mime;
        private string _plain;
        private string _html;
        private bool _bodyChanged;

        public MailMessage() : this(new MimeMessage())
        {
        }

        internal MailMessage(MimeMessage mime)
        {
            _mime = mime;
            _plain = mime.TextBody ?? string.Empty;
            _html = mime.HtmlBody ?? string.Empty;
            Parser = new MessageParserConfig();
        }

        // The MimeKit message to send: a composed body is built from BodyPlainText and BodyHtmlText.
        internal MimeMessage Mime
        {
            get
            {
                if (_bodyChanged)
                {
                    var builder = new BodyBuilder();
                    if (_plain.Length > 0 || _html.Length == 0)
                    {
                        builder.TextBody = _plain;
                    }
                    if (_html.Length > 0)
                    {
                        builder.HtmlBody = _html;
                    }
                    _mime.Body = builder.ToMessageBody();
                    _bodyChanged = false;
                }
                return _mime;
            }
        }

        // Set for a message of which only the headers were downloaded.
        internal bool HeadersOnly { get; set; }

        public MessageParserConfig Parser { get; private set; }

        public EmailAddress From
        {
            get { return new EmailAddress(_mime.From, Parser); }
        }

        public EmailAddressCollection To
        {
            get { return new EmailAddressCollection(_mime.To, Parser); }
        }

        public string Subject
        {
            get { return Parser.Header(_mime.Subject ?? string.Empty); }
            set { _mime.Subject = value; }
        }

        public DateTime Date
        {
            get { return _mime.Date.LocalDateTime; }
        }

        public string BodyPlainText
        {
            get
            {
                if (_plain.Length == 0 && _html.Length > 0 && Parser.HtmlToPlainMode == HtmlToPlainAutoConvert.IfNoPlain)
                {
                    return MessageParserConfig.HtmlToPlain(_html);
                }
                return _plain;
            }
            set
            {
                _plain = value ?? string.Empty;
                _bodyChanged = true;
            }
        }

        public string BodyHtmlText
        {
            get
            {
                if (_html.Length == 0 && _plain.Length > 0 && Parser.PlainToHtmlMode == PlainToHtmlAutoConvert.IfNoHtml)
                {
                    return Parser.PlainToHtml(_plain);
                }
                return _html;
            }
            set
            {
                _html = value ?? string.Empty;
                _bodyChanged = true;
            }
        }

        public AttachmentCollection Attachments
        {
            get
            {
                // Attached messages, which MimeKit gives as MessagePart rather than MimePart, are
                // left out in this stub, although MailBee lists them among the attachments.
                var attachments = new AttachmentCollection();
                // A signed message's signature is not one of its attachments.
                attachments.AddRange(_mime.Attachments.OfType<MimePart>().Where(part => !(part is ApplicationPkcs7Signature)).Select(part => new Attachment(part)));
                return attachments;
            }
        }

        public bool HasAttachments
        {
            get
            {
                if (HeadersOnly)
                {
                    return _mime.Body != null && _mime.Body.ContentType.IsMimeType("multipart", "mixed");
                }
                return Attachments.Count > 0;
            }
        }

        public int SizeOnServer { get; internal set; }

        public int IndexOnServer { get; internal set; }

        public bool IsEncrypted
        {
            get
            {
                var pkcs7 = _mime.Body as ApplicationPkcs7Mime;
                return pkcs7 != null && pkcs7.SecureMimeType == SecureMimeType.EnvelopedData;
            }
        }

        public bool IsSigned
        {
            get
            {
                var pkcs7 = _mime.Body as ApplicationPkcs7Mime;
                return _mime.Body is MultipartSigned || (pkcs7 != null && pkcs7.SecureMimeType == SecureMimeType.SignedData);
            }
        }

        public EmailAddressCollection GetAllRecipients()
        {
            var all = new InternetAddressList();
            all.AddRange(_mime.To.Concat(_mime.Cc).Concat(_mime.Bcc));
            return new EmailAddressCollection(all, Parser);
        }
    }

    public class MailMessageCollection : List<MailMessage>
    {
    }
}

// Stand-in for the mail library that the samples call (see README.md): attachments of a message.
using System.Collections.Generic;
using System.IO;
using MimeKit;

namespace MailBee.Mime
{
    public class Attachment
    {
        private readonly MimePart _part;

        internal Attachment(MimePart part)
        {
            _part = part;
            Filename = part.FileName ?? string.Empty;
        }

        public string Filename { get; private set; }

        // The decoded size, worked out only when asked for.
        public int Size
        {
            get
            {
                using (var content = new MemoryStream())
                {
                    if (_part.Content != null)
                    {
                        _part.Content.DecodeTo(content);
                    }
                    return (int)content.Length;
                }
            }
        }
    }

    public class AttachmentCollection : List<Attachment>
    {
    }
}

// Stand-in for the mail library that the samples call (see README.md): attachments of a message.
using System.Collections.Generic;
using System.IO;
using MimeKit;

namespace MailBee.Mime
{
    public class Attachment
    {
        internal Attachment(MimePart part)
        {
            Filename = part.FileName ?? string.Empty;
            using (var content = new MemoryStream())
            {
                if (part.Content != null)
                {
                    part.Content.DecodeTo(content);
                }
                Size = (int)content.Length;
            }
        }

        public string Filename { get; private set; }

        public int Size { get; private set; }
    }

    public class AttachmentCollection : List<Attachment>
    {
    }
}

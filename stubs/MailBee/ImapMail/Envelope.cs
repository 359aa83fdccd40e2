// Stand-in for the mail library that the samples call (see README.md): message envelopes, body
// structures and UID sets of the IMAP client, handing on to MailKit.
using System;
using System.Collections.Generic;
using MailKit;
using MailKit.Search;
using MimeKit;
using MailBee.Mime;

namespace MailBee.ImapMail
{
    [Flags]
    public enum EnvelopeParts
    {
        None = 0,
        Envelope = 1,
        Uid = 2,
        Size = 4,
        BodyStructure = 8,
        Flags = 16,
        All = 31
    }

    public class Envelope
    {
        private readonly IMessageSummary _summary;

        internal Envelope(IMessageSummary summary)
        {
            _summary = summary;
        }

        internal static MessageSummaryItems Items(EnvelopeParts parts)
        {
            var items = MessageSummaryItems.None;
            items |= (parts & EnvelopeParts.Envelope) != 0 ? MessageSummaryItems.Envelope : 0;
            items |= (parts & EnvelopeParts.Uid) != 0 ? MessageSummaryItems.UniqueId : 0;
            items |= (parts & EnvelopeParts.Size) != 0 ? MessageSummaryItems.Size : 0;
            items |= (parts & EnvelopeParts.BodyStructure) != 0 ? MessageSummaryItems.BodyStructure : 0;
            items |= (parts & EnvelopeParts.Flags) != 0 ? MessageSummaryItems.Flags : 0;
            return items;
        }

        public EmailAddress From
        {
            get { return new EmailAddress(_summary.Envelope.From, new MessageParserConfig()); }
        }

        public EmailAddressCollection To
        {
            get { return new EmailAddressCollection(_summary.Envelope.To, new MessageParserConfig()); }
        }

        public string Subject
        {
            get { return _summary.Envelope.Subject ?? string.Empty; }
        }

        public DateTime Date
        {
            get { return _summary.Envelope.Date.HasValue ? _summary.Envelope.Date.Value.LocalDateTime : DateTime.MinValue; }
        }

        public int Size
        {
            get { return (int)_summary.Size.GetValueOrDefault(); }
        }

        public long Uid
        {
            get { return _summary.UniqueId.Id; }
        }

        public ImapBodyStructure BodyStructure
        {
            get { return new ImapBodyStructure(_summary.Body); }
        }
    }

    public class EnvelopeCollection : List<Envelope>
    {
    }

    public class ImapBodyStructure
    {
        private readonly BodyPart _part;

        internal ImapBodyStructure(BodyPart part)
        {
            _part = part;
        }

        public string ContentType
        {
            get { return _part.ContentType.MimeType.ToLowerInvariant(); }
        }

        public string Disposition
        {
            get
            {
                var basic = _part as BodyPartBasic;
                return basic == null || basic.ContentDisposition == null ? null : basic.ContentDisposition.Disposition;
            }
        }

        public string Filename
        {
            get
            {
                var basic = _part as BodyPartBasic;
                return basic == null ? null : basic.FileName;
            }
        }

        // This part and every part inside it, depth first.
        public ImapBodyStructureCollection GetAllParts()
        {
            var parts = new ImapBodyStructureCollection();
            parts.Add(this);
            var multipart = _part as BodyPartMultipart;
            if (multipart != null)
            {
                foreach (BodyPart child in multipart.BodyParts)
                {
                    parts.AddRange(new ImapBodyStructure(child).GetAllParts());
                }
            }
            return parts;
        }
    }

    public class ImapBodyStructureCollection : List<ImapBodyStructure>
    {
    }

    public class UidCollection
    {
        private readonly UniqueIdSet _uids;

        internal UidCollection(IList<UniqueId> uids)
        {
            _uids = new UniqueIdSet(uids, SortOrder.Ascending);
        }

        public int Count
        {
            get { return _uids.Count; }
        }

        // The UIDs as an IMAP set, e.g. "1:3,7".
        public override string ToString()
        {
            return _uids.ToString();
        }
    }
}

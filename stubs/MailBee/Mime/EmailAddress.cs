// Stand-in for the mail library that the samples call (see README.md): e-mail addresses of a message.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using MimeKit;

namespace MailBee.Mime
{
    /// <summary>
    /// Unlike MailBee's EmailAddress, which holds one address, this stub wraps a whole MimeKit
    /// address list and edits it in place, so AsString shows and replaces every address in it, and
    /// Email gives only the first mailbox's address, or empty.
    /// </summary>
    public class EmailAddress
    {
        private readonly InternetAddressList _list;
        private readonly MessageParserConfig _parser;

        internal EmailAddress(InternetAddressList list, MessageParserConfig parser)
        {
            _list = list;
            _parser = parser;
        }

        public string AsString
        {
            get { return _parser.Header(_list.ToString()); }
            set
            {
                _list.Clear();
                if (string.IsNullOrWhiteSpace(value))
                {
                    return;
                }
                InternetAddressList parsed;
                if (!InternetAddressList.TryParse(value, out parsed))
                {
                    throw new MailBeeException("Not an e-mail address list: " + value);
                }
                _list.AddRange(parsed);
            }
        }

        public string Email
        {
            get
            {
                MailboxAddress mailbox = _list.Mailboxes.FirstOrDefault();
                return mailbox == null ? string.Empty : mailbox.Address;
            }
        }

        public override string ToString()
        {
            return AsString;
        }
    }

    public class EmailAddressCollection : IEnumerable
    {
        private readonly InternetAddressList _list;
        private readonly MessageParserConfig _parser;
        // The whole list, read and written as one address field.
        private readonly EmailAddress _field;

        internal EmailAddressCollection(InternetAddressList list, MessageParserConfig parser)
        {
            _list = list;
            _parser = parser;
            _field = new EmailAddress(list, parser);
        }

        public string AsString
        {
            get { return _field.AsString; }
            set { _field.AsString = value; }
        }

        public int Count
        {
            get { return _list.Mailboxes.Count(); }
        }

        public IEnumerator GetEnumerator()
        {
            return Addresses().GetEnumerator();
        }

        private IEnumerable<EmailAddress> Addresses()
        {
            foreach (MailboxAddress mailbox in _list.Mailboxes)
            {
                yield return new EmailAddress(new InternetAddressList(new InternetAddress[] { mailbox }), _parser);
            }
        }

        public override string ToString()
        {
            return AsString;
        }
    }
}

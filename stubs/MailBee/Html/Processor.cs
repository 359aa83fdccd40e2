// Stand-in for the mail library that the samples call (see README.md): cleaning HTML of a message body,
// handing on to HtmlSanitizer.
using Ganss.Xss;

namespace MailBee.Html
{
    public class Processor
    {
        public Processor()
        {
            Dom = new Dom();
        }

        public Dom Dom { get; private set; }
    }

    public class Dom
    {
        public string OuterHtml { get; set; }

        // Cleans the HTML by the rules, keeps the result as OuterHtml and returns it.
        public string Process(RuleSet rules, object options)
        {
            OuterHtml = rules.Sanitizer.Sanitize(OuterHtml ?? string.Empty);
            return OuterHtml;
        }
    }

    public class RuleSet
    {
        private RuleSet(HtmlSanitizer sanitizer)
        {
            Sanitizer = sanitizer;
        }

        internal HtmlSanitizer Sanitizer { get; private set; }

        // Drops scripts, event attributes and other unsafe markup; keeps the ftp: and mailto: links that
        // MessageParserConfig.PlainToHtml makes.
        public static RuleSet GetSafeHtmlRules()
        {
            var sanitizer = new HtmlSanitizer();
            sanitizer.AllowedSchemes.Add("ftp");
            sanitizer.AllowedSchemes.Add("mailto");
            return new RuleSet(sanitizer);
        }
    }
}

// Stand-in for the mail library that the samples call (see README.md): how a message's headers and
// bodies are rendered when they are read.
using System.Net;
using System.Text.RegularExpressions;

namespace MailBee.Mime
{
    public class MessageParserConfig
    {
        public HtmlToPlainAutoConvert HtmlToPlainMode { get; set; }
        public bool HeadersAsHtml { get; set; }
        public PlainToHtmlAutoConvert PlainToHtmlMode { get; set; }
        public PlainToHtmlConvertOptions PlainToHtmlOptions { get; set; }

        internal string Header(string text)
        {
            return HeadersAsHtml ? WebUtility.HtmlEncode(text) : text;
        }

        internal string PlainToHtml(string plain)
        {
            string html = WebUtility.HtmlEncode(plain);
            if ((PlainToHtmlOptions & PlainToHtmlConvertOptions.UriToLink) != 0)
            {
                html = Regex.Replace(html, @"\b(?:https?|ftp)://[^\s<>""]+", "<a href=\"$0\">$0</a>");
            }
            if ((PlainToHtmlOptions & PlainToHtmlConvertOptions.FormatEmails) != 0)
            {
                html = Regex.Replace(html, @"(?<![/\w.@])[\w.+-]+@[\w-]+(?:\.[\w-]+)+", "<a href=\"mailto:$0\">$0</a>");
            }
            if ((PlainToHtmlOptions & PlainToHtmlConvertOptions.ConvertCRLFToBR) != 0)
            {
                html = Regex.Replace(html, "\r?\n", "<br>");
            }
            return html;
        }

        internal static string HtmlToPlain(string html)
        {
            // The text nodes are joined as they stand, so a br or a block end adds no line break
            // here, unlike MailBee's conversion, which breaks the lines.
            var document = new AngleSharp.Html.Parser.HtmlParser().ParseDocument(html);
            return document.Body == null ? string.Empty : document.Body.TextContent;
        }
    }
}

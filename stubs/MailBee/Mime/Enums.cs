// Stand-in for the mail library that the samples call (see README.md): body conversion settings.
using System;

namespace MailBee.Mime
{
    public enum HtmlToPlainAutoConvert
    {
        IfNoPlain = 0,
        None = 1,
        No = 1,
        Never = 1
    }

    public enum PlainToHtmlAutoConvert
    {
        IfNoHtml = 0,
        NoConversion = 1,
        Off = 1,
        DoNotAutoConvert = 1
    }

    [Flags]
    public enum PlainToHtmlConvertOptions
    {
        None = 0,
        UriToLink = 1,
        ProcessUrls = 1,
        ConvertCRLFToBR = 2,
        FormatEmails = 4
    }
}

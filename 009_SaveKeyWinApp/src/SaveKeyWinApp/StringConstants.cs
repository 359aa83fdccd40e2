/*
 * Holds message texts, the MailBee type full names used as product names, and the accepted license
 * key format.
 */
namespace SaveKeyWinApp
{
    public struct StringConstants
    {
        public const string MessageBoxCaption = "Save Key";
        /// <summary>
        /// The {0} placeholder takes the reason text.
        /// </summary>
        public const string ExceptionInfo = "Failed to store the license key in the registry.\r\n\r\nReason: {0}";
        public const string InputLicenseKey = "Your must input valid license key!";
        public const string OperationSuccessful = "License key(s) successfully saved in registry.";

        public const string SmtpFullName = "MailBee.SmtpMail.Smtp";
        public const string Pop3FullName = "MailBee.Pop3Mail.Pop3";
        public const string ImapFullName = "MailBee.ImapMail.Imap";
        public const string PowerupFullName = "MailBee.Security.Powerup";
        public const string AntiSpamFullName = "MailBee.AntiSpam.BayesFilter";

        /// <summary>
        /// MN plus three digits makes the five-character first part that SecureLicenseKey expects,
        /// as in MN123.
        /// </summary>
        public const string LicenseKeyPattern = @"MN\d{3}-\w{28}-\w{4}";
    }
}

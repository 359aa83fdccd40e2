// Stand-in for the mail library that the samples call (see README.md): the security classes' licence key.
namespace MailBee.Security
{
    public static class Powerup
    {
        public static string LicenseKey { get; set; }
    }
}

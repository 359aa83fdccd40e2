// Stand-in for the mail library that the samples call (see README.md): the licence check.
namespace MailBee
{
    internal static class License
    {
        // This replacement cannot tell a real key from any other text, so it refuses every key.
        // Only a test's own call sets this.
        internal static bool LiftedForTests;

        internal static void Check(string key)
        {
            if (!LiftedForTests)
            {
                throw new MailBeeException("The license key is not valid.");
            }
        }
    }
}

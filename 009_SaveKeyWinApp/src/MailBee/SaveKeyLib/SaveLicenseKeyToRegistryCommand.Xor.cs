/*
 * Masks every byte with one fixed XOR byte and returns the result as hex via BytesToHexString.
 */
namespace MailBee.SaveKeyLib
{
	public partial class SaveLicenseKeyToRegistryCommand
	{
		private static string GetXoredStringFromBytes(byte[] bytes)
		{
			byte[] xored = new byte[bytes.Length];
			for(int i = 0; i < bytes.Length; i++)
				xored[i] = (byte)(bytes[i] ^ 0x5A);
			return BytesToHexString(xored);
		}
	}
}

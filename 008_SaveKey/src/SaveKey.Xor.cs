/*
 * Masks each byte of the input with one fixed XOR byte and returns the masked bytes as hex text
 * via BytesToHexString.
 */
namespace SaveKey
{
    partial class SaveLicenseKeyToRegistryCommand
    {
        static private string GetXoredStringFromBytes(byte[] bytes)
        {
            byte[] xored = new byte[bytes.Length];
            for (int i = 0; i < bytes.Length; i++)
            {
                xored[i] = (byte)(bytes[i] ^ 0x5A);
            }
            return BytesToHexString(xored);
        }
    }
}

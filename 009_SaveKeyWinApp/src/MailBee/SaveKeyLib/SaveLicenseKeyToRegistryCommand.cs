/*
 * Writes or removes a product's license key under HKLM\Software\AllaVo\MailBee.NET Objects.
 * Execute walks down that path with OpenOrCreateRegistrySubKey, creating missing levels, then
 * stores the key as a value named after the product. Before storing, SecureLicenseKey rewrites the
 * last two dash-separated parts of a matching key: it parses them as hex with HexStringToBytes and
 * passes the bytes through GetXoredStringFromBytes. Security and I/O failures are rewrapped as
 * ApplicationException with a short message, so GetErrorDesc can report both lines.
 */
using System;
using System.Text.RegularExpressions;
using System.IO;
using System.Security;
using System.Security.Permissions;
using Microsoft.Win32;

namespace MailBee.SaveKeyLib
{
	public partial class SaveLicenseKeyToRegistryCommand : SaveLicenseKeyCommand
	{
		#region static constants
		private const string IO_ERROR = "Disk read/write failure";
		private const string WRONG_PERM = "Insufficient permissions to access the registry key.";
		private const string BRANCH_OPEN_FAILED = "HKLM/Software does not exist in the registry.";
		#endregion

		#region constructors
		public SaveLicenseKeyToRegistryCommand(string licenseKey, string productName) : 
			base(licenseKey, productName)
		{
		}
		#endregion

		#region Execute members
		public override void Execute()
		{
			RegistryKey regMailBeeWinKey = null;
			
			try
			{
				regMailBeeWinKey = Registry.LocalMachine.OpenSubKey("Software", true);

				// A null from any level passes through the next call, so a missing Software branch
				// ends up as null here and is reported below.
				regMailBeeWinKey = OpenOrCreateRegistrySubKey(regMailBeeWinKey, "AllaVo", true);
				regMailBeeWinKey = OpenOrCreateRegistrySubKey(regMailBeeWinKey, "MailBee.NET Objects", true);
				if (regMailBeeWinKey != null)
				{
					// A null or empty key deletes the value named "<product>.LicenseKey"; false
					// keeps the delete from failing when that value is absent.
					if (_licenseKey != null && _licenseKey.Length > 0)
						regMailBeeWinKey.SetValue(string.Format("{0}.LicenseKey", _productName), SecureLicenseKey(_licenseKey));
					else
						regMailBeeWinKey.DeleteValue(string.Format("{0}.LicenseKey", _productName), false);
				}
				else
				{
					throw new ApplicationException(BRANCH_OPEN_FAILED);
				}
			}
			catch (SecurityException ex)
			{
				throw new ApplicationException(WRONG_PERM, ex);
			}
			catch (IOException ex)
			{
				throw new ApplicationException(IO_ERROR, ex);
			}
			catch (Exception)
			{
				throw;
			}
			finally
			{
				if (regMailBeeWinKey != null)
					regMailBeeWinKey.Close();
			}
		}

		public override void UnExecute()
		{
		}

		/// <summary>
		/// Returns null for a null parent so calls can be chained; the writable flag applies only
		/// to opening, since CreateSubKey already returns a writable key.
		/// </summary>
		private static RegistryKey OpenOrCreateRegistrySubKey(
			RegistryKey key, string subKeyName, bool writable)
		{
			if (key == null)
				return key;

			RegistryKey subKey = key.OpenSubKey(subKeyName, writable);
			if (subKey == null)
				subKey = key.CreateSubKey(subKeyName);
			
			return subKey;
		}

		private static string SecureLicenseKey(string key)
		{
			string newKey = key;
			// The pattern is unanchored, so the first match anywhere in the input is used and text
			// around it is dropped; \w also admits non-hex letters.
			string pattern = @"(?<firstPart>\w{5})-(?<secondPart>\w{28})-(?<thirdPart>\w{4})";
			Regex licenceKeyRegex = new Regex(pattern, RegexOptions.IgnoreCase);
			Match licenceKeyMatch = licenceKeyRegex.Match(key);

			if (licenceKeyMatch.Success)
			{
				string firstPart = licenceKeyMatch.Groups["firstPart"].Value;
				string secondPart = licenceKeyMatch.Groups["secondPart"].Value;
				string thirdPart = licenceKeyMatch.Groups["thirdPart"].Value;

				// 28 characters give 14 bytes and 4 give 2.
				byte[] secondPartBytes = HexStringToBytes(secondPart);
				byte[] lastPartBytes = HexStringToBytes(thirdPart);

				secondPart = GetXoredStringFromBytes(secondPartBytes);
				thirdPart = GetXoredStringFromBytes(lastPartBytes);

				return string.Format("{0}-{1}-{2}", firstPart, secondPart, thirdPart);
			}
			else
				return newKey;
		}

		private static byte[] HexStringToBytes(string hexString)
		{
			byte[] bytes = new byte[] {};
			// An odd length yields an empty array; a pair that fails to parse ends the call,
			// leaving that byte and all later bytes zero, so "0A1G" gives {10, 0}.
			if (hexString.Length % 2 == 0)
			{
				bytes = new byte[hexString.Length / 2];
				int count = 0;
				for(int i = 0; i < hexString.Length; i += 2)
				{
					try
					{
						string str = hexString.Substring(i, 2);
						byte currentByte = byte.Parse(str, System.Globalization.NumberStyles.HexNumber | 
							System.Globalization.NumberStyles.AllowLeadingWhite);
						bytes[count] = currentByte;
						count++;
					}
					catch(FormatException)
					{
						return bytes;
					}
				}
			}
			return bytes;
		}

		private static string BytesToHexString(byte[] bytes)
		{
			System.Text.StringBuilder newString = new System.Text.StringBuilder();
			string currentHexString;
			foreach(byte curByte in bytes)
			{
				currentHexString = curByte.ToString("X");
				newString.Append((currentHexString.Length > 1 ? currentHexString : "0" + currentHexString));
			}
			return newString.ToString();
		}
		#endregion
	}
}

/*
 * Stores a license key for a named product in one of two places, each behind a shared command
 * shape built from the key and the product name. One command copies the running runtime's
 * machine.config to a backup, then appends an add element to its appSettings section, with the
 * product name as key and the license key as value. The other writes the key under a fixed path in
 * the local machine registry hive, or deletes the value when the key is empty. Before writing, it
 * passes the key's second and third groups through hex parsing and GetXoredStringFromBytes.
 * Neither command undoes its work.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Microsoft.Win32;

namespace SaveKey
{
    // Command Interface
    abstract class SaveLicenseKeyCommand
    {
        protected string _licenseKey = string.Empty;
        protected string _productName = string.Empty;

        public SaveLicenseKeyCommand(string licenseKey, string productName)
        {
            this._licenseKey = licenseKey;
            this._productName = productName;
        }
        /// <summary>
        /// Execute does the storing, while UnExecute is the reverse step, which both commands shown
        /// here leave empty.
        /// </summary>
        public abstract void Execute();
        public abstract void UnExecute();
    }

    // Concrete Command
    class SaveLicenseKeyToMachineConfigCommand : SaveLicenseKeyCommand
    {
        public SaveLicenseKeyToMachineConfigCommand(string licenseKey, string productName)
            : base(licenseKey, productName) { }

        public override void Execute()
        {
            // This is the machine.config of the running CLR, so a 32-bit and a 64-bit process edit
            // different machine.config files.
            string configFile = RuntimeEnvironment.SystemConfigurationFile;
            string configDirectory = Path.GetDirectoryName(configFile);
            if (File.Exists(configFile))
            {
                // backup config file
                string backupFile = Path.Combine(configDirectory, "machine.config.bak");
                // The backup sits next to machine.config and is overwritten on every run, so it
                // holds the file as it was just before the latest change.
                File.Copy(configFile, backupFile, true/*overwrite*/);

                // modify config file
                XmlDocument xmlDocument = new XmlDocument();
                // Clearing the resolver keeps Load from fetching external DTDs or entities that
                // the file references.
                xmlDocument.XmlResolver = null;
                xmlDocument.Load(configFile);

                // GetElementsByTagName searches the whole document, so the first appSettings
                // element in document order receives the entry.
                XmlNodeList appSettingsList = xmlDocument.GetElementsByTagName("appSettings");

                // A new add element is appended on every call, even when one with the same key
                // already exists.
                if (appSettingsList.Count > 0)
                {
                    // create key/value pair in appSettings section
                    XmlElement addKeyElement = xmlDocument.CreateElement("add");

                    XmlAttribute keyAttribute = xmlDocument.CreateAttribute("key");
                    keyAttribute.Value = _productName;
                    addKeyElement.Attributes.Append(keyAttribute);

                    keyAttribute = xmlDocument.CreateAttribute("value");
                    keyAttribute.Value = this._licenseKey;
                    addKeyElement.Attributes.Append(keyAttribute);

                    // When no appSettings element exists, the document is still saved with no
                    // entry added.
                    appSettingsList[0].AppendChild(addKeyElement);
                 }

                // write modification to file
                xmlDocument.Save(configFile);
            }
            else
            {
                // Raised when the runtime's config file is missing, and no backup is made in that
                // case.
                throw new System.IO.FileNotFoundException(string.Format("Machine.config file not found in directory '{0}'", configDirectory));
            }
        }
        public override void UnExecute()
        {
            // there is nothing to do
        }
    }

    // Concrete Command
    partial class SaveLicenseKeyToRegistryCommand : SaveLicenseKeyCommand
    {
        public SaveLicenseKeyToRegistryCommand(string licenseKey, string productName) 
            : base(licenseKey, productName) { }

        public override void Execute() 
        {
            RegistryKey subKey = null;

            try
            {
                // Opening this key for writing needs administrative rights. If they are lacking,
                // the exception reaches the catch below and is rethrown.
                subKey = Registry.LocalMachine.OpenSubKey("Software", true);
                // Each step opens the child key writable or creates it. A null from any step
                // passes through the next, so subKey ends null if any level failed.
                subKey = OpenOrCreateRegistrySubKey(subKey, "AllaVo", true);
                subKey = OpenOrCreateRegistrySubKey(subKey, "MailBee.NET Objects", true);

                if (subKey != null)
                {
                    if (this._licenseKey != null && this._licenseKey.Length > 0)
                    {
                        // The value name is the product name plus ".LicenseKey", so product "Foo"
                        // gives "Foo.LicenseKey".
                        subKey.SetValue(string.Format("{0}.LicenseKey", this._productName), SecureLicenseKey(this._licenseKey));
                    }
                    else
                    {
                        // An empty or null key removes the value instead. The false argument stops
                        // an exception when the value does not exist.
                        subKey.DeleteValue(string.Format("{0}.LicenseKey", this._productName), false);
                    }
                }
                else
                {
                    // Reached when any level of the key path could not be opened or created.
                    throw new System.ApplicationException("Failed to store license key in registry.");
                }
            }
            catch(Exception)
            {
                throw;
            }
            finally
            {
                if (subKey != null)
                {
                    subKey.Close();
                }
            }
        }
        public override void UnExecute() 
        {
            // there is nothing to do
        }

        /// <summary>
        /// Returns null both when the parent is null and when opening or creating throws, so
        /// callers can chain calls and test the result once at the end.
        /// </summary>
        static private RegistryKey OpenOrCreateRegistrySubKey(RegistryKey key, string subKeyName, bool writable) 
        {
            if (key == null)
                return key;
            RegistryKey sk = null;
            try
            {
                sk = key.OpenSubKey(subKeyName, writable);
                if (sk == null)
                {
                    sk = key.CreateSubKey(subKeyName);
                }
            }
            catch(Exception)
            {
                return null;
            }
            return sk;
        }

        /// <summary>
        /// Changes second and third groups in license key.
        /// </summary>
        static private string SecureLicenseKey(string key) 
        {
            string secured = key;

            // The groups are 5, 28 and 4 word characters long, so the second and third give 14 and
            // 2 bytes after hex parsing. The match is not anchored, so any text before or after it
            // is dropped from the result. Also, \w admits non-hex letters and underscores.
            string licensePattern = @"(?<firstPart>\w{5})-(?<secondPart>\w{28})-(?<thirdPart>\w{4})";

            Regex regex = new Regex(licensePattern, RegexOptions.IgnoreCase);
            Match match = regex.Match(key);
            
            // Without a match, the key is returned exactly as given.
            if (match.Success)
            {
                string part1 = match.Groups["firstPart"].Value;
                string part2 = match.Groups["secondPart"].Value;
                string part3 = match.Groups["thirdPart"].Value;

                byte[] bytesPart2 = HexStringToBytes(part2);
                byte[] bytesPart3 = HexStringToBytes(part3);
            
                part2 = GetXoredStringFromBytes(bytesPart2);
                part3 = GetXoredStringFromBytes(bytesPart3);

                return string.Format("{0}-{1}-{2}", part1, part2, part3);
            }

            return secured;
        }

        static private byte[] HexStringToBytes(string hexString)
        {
            byte[] bytes = new byte[0];

            // Odd-length input gives an empty array. At the first pair that is not hex, the array
            // is returned at full length with the remaining bytes zero, so "0AZZ" gives {0x0A,
            // 0x00}.
            if (hexString.Length%2==0)
            {
                bytes = new byte[hexString.Length/2];
                int index = 0;
                for (int i=0; i<hexString.Length; i+=2)
                {
                    try
                    {
                        string byteString = hexString.Substring(i, 2);
                        byte hexByte = byte.Parse(byteString, System.Globalization.NumberStyles.HexNumber);
                        bytes[index] = hexByte;
                        ++index;
                    }
                    catch(FormatException)
                    {
                        return bytes;
                    }
                }
            }
            return bytes;
        }

        static private string BytesToHexString(byte[] bytes) 
        {
            StringBuilder sb = new StringBuilder();
            foreach (byte b in bytes)
            {
                // convert the byte to a string and add to the stringbuilder
                string hex = b.ToString("X"); // upper case
                // Single-digit output is padded, so 0x0A becomes "0A" and 0xFF stays "FF". The
                // result is always two uppercase characters per byte.
                sb.Append(hex.Length > 1 ? hex : ("0" + hex));
            }
            return sb.ToString();
        }
    }
}

/*
 * Wraps saving in a Command: SaveKeyToRegistryCommand runs one SaveLicenseKeyToRegistryCommand per
 * ProductInfo, using the type full name as the product name in the registry value.
 */
using System;
using System.Diagnostics;
using MailBee.SaveKeyLib;

namespace SaveKeyWinApp
{
	public abstract class Command
	{
		#region constructors
		public abstract void Execute();

		protected Command() { }
		#endregion
	}

    public class SaveKeyToRegistryCommand : Command
    {
        ProductInfo[] _saveInfo = new ProductInfo[] { };
        
        public SaveKeyToRegistryCommand(ProductInfo[] infos)
        {
            _saveInfo = infos;
        }

        public override void Execute()
        {
            // A null array saves nothing; an exception from any product stops the loop, leaving
            // keys already written in place.
            if (_saveInfo != null)
            {
                SaveLicenseKeyToRegistryCommand cmd;

                foreach (ProductInfo product in _saveInfo)
                {
                    cmd = new SaveLicenseKeyToRegistryCommand(product.licenseKey, product.typeFullName);
                    cmd.Execute();
                }
            }
        }

        /// <summary>
        /// Runs savekey.exe hidden with "-r &lt;type&gt; &lt;key&gt;", waits for it to end, and
        /// treats a nonzero exit code as failure.
        /// </summary>
        private void SaveToRegistryWithConsoleProcess(string typeName, string licenseKey)
        {
            ProcessStartInfo startInfo = new ProcessStartInfo();
            startInfo.FileName = "savekey.exe";
            startInfo.Arguments = string.Format("-r {0} {1}", QuoteArgument(typeName), QuoteArgument(licenseKey));
            startInfo.WindowStyle = ProcessWindowStyle.Hidden;

            try
            {
                Process saveKeyProcess = Process.Start(startInfo);
                saveKeyProcess.WaitForExit();

                if (saveKeyProcess.ExitCode != 0)
                {
                    throw new ApplicationException("Failed to store the license key in the registry.");
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Wraps the value in double quotes and backslash-escapes inner quotes, so ab"c becomes
        /// "ab\"c"; null becomes an empty quoted argument.
        /// </summary>
        private static string QuoteArgument(string value)
        {
            if (value == null)
                return "\"\"";
            return "\"" + value.Replace("\"", "\\\"") + "\"";
        }
    }
}

/*
 * Base for commands that store a license key under a product name: subclasses implement Execute
 * and UnExecute over the two protected fields, and GetErrorDesc turns an exception into message
 * lines.
 */
using System;
using System.Collections;
using System.Security;
using System.Security.Permissions;
using Microsoft.Win32;

namespace MailBee.SaveKeyLib
{
	public abstract class SaveLicenseKeyCommand
	{
		protected string _licenseKey = string.Empty;
		protected string _productName = string.Empty;

		#region abstract operational methods
		public abstract void Execute();
		public abstract void UnExecute();
		#endregion

		#region constructors
		public SaveLicenseKeyCommand(string licenseKey, string productName)
		{
			_licenseKey = licenseKey;
			_productName = productName;
		}

		/// <summary>
		/// Returns the exception message, plus the inner message only for an ApplicationException
		/// wrapper, giving one or two lines.
		/// </summary>
		public static ArrayList GetErrorDesc(Exception ex)
		{
			ArrayList alMsg = new ArrayList();

			alMsg.Add(ex.Message);

			if (ex is ApplicationException && ex.InnerException != null && ex.InnerException.Message != null)
				alMsg.Add(ex.InnerException.Message);

			return alMsg;
		}
		#endregion
	}
}

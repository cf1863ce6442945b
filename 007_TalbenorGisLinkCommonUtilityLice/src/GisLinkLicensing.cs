/*
 * Asks TalbenorLicChecker whether a feature and version are licensed, optionally allowing its
 * network fallback, and turns the result into a flag and a readable message. The bool overload
 * wraps the out form, and the message box shows a failure text to the user.
 */
using System.Windows.Forms;

using Talbenor.Licencing;

namespace Talbenor.GisLink.Common.Utility.Licensing
{
	public static class GisLinkLicensing
	{
		public static void LicenceCheck( string feature, string version, bool networkFallback, out bool licenced, out string errMsg )
		{
			licenced = false;
			// This default message stays when the checker returns a value not handled below, since
			// the default branch leaves it unchanged.
			errMsg = "Failed to locate a valid licence.";

			FeatureLicence featureLicence = new FeatureLicence( feature, version );

			switch( TalbenorLicChecker.IsLicensed( featureLicence, networkFallback ) )
			{
				case LicCheckResultEnum.IsLicensed:
					{
						licenced = true;
						break;
					}
				case LicCheckResultEnum.LicenceNotFound:
					{
						errMsg = "Licence not found.";
						break;
					}
				case LicCheckResultEnum.TimeExpired:
					{
						errMsg = "Licence expired.";
						break;
					}
				case LicCheckResultEnum.TrialTimeExpired:
					{
						errMsg = "Trial licence expired.";
						break;
					}
				case LicCheckResultEnum.UnknownFailure:
					{
						errMsg = "Unknown licence failure.";
						break;
					}
				default:
					{
						break;
					}
			}
		}

		/// <summary>
		/// The same check for callers that want the result returned; errMsg gets the message.
		/// </summary>
		public static bool LicenceCheck( string feature, string version, bool networkFallback, ref string errMsg )
		{
			bool licenced;
			// The out call overwrites errMsg, so the incoming ref value is never read; on success
			// it holds the default failure text.
			LicenceCheck( feature, version, networkFallback, out licenced, out errMsg );
			return licenced;
		}

		public static void LicenceFailureMessageBox( string errorMessage, string title )
		{
			// The message box is owned by a new form marked TopMost rather than by any caller
			// window.
			Form form = new Form();
			form.TopMost = true;
			MessageBox.Show( form, string.Format( "Licence failure: {0}", errorMessage ), title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation );
		}
	}
}

namespace Talbenor.Licencing
{
	/// <summary>
	/// Result of a feature check. The callers spell the five results differently, so each result
	/// also carries their names as aliases of the same value.
	/// </summary>
	public enum LicCheckResultEnum
	{
		eLicCheckResultSuccess,
		eLicCheckResulFailLicNotFound,
		eLicCheckResultFailLicExpired,
		eLicCheckResultFailTrialLicExpired,
		eLicCheckResultFailOtherErr,

		IsLicensed = eLicCheckResultSuccess,
		LicCheckOK = eLicCheckResultSuccess,
		Ok = eLicCheckResultSuccess,
		Authorised = eLicCheckResultSuccess,

		LicenceNotFound = eLicCheckResulFailLicNotFound,
		LicCheckFeatureNotFound = eLicCheckResulFailLicNotFound,
		NotFound = eLicCheckResulFailLicNotFound,
		LicenceMissing = eLicCheckResulFailLicNotFound,

		TimeExpired = eLicCheckResultFailLicExpired,
		LicCheckLicenceExpired = eLicCheckResultFailLicExpired,
		Expired = eLicCheckResultFailLicExpired,
		LicenceExpired = eLicCheckResultFailLicExpired,

		TrialTimeExpired = eLicCheckResultFailTrialLicExpired,
		LicCheckLicenceTrialExpired = eLicCheckResultFailTrialLicExpired,
		TrialExpired = eLicCheckResultFailTrialLicExpired,

		UnknownFailure = eLicCheckResultFailOtherErr,
		LicCheckFailed = eLicCheckResultFailOtherErr,
		ErrorOccurred = eLicCheckResultFailOtherErr,
		ErrorInLicenceFile = eLicCheckResultFailOtherErr
	}
}

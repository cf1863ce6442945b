namespace Talbenor.Licencing
{
	/// <summary>
	/// The facade the programs and add-ins call: one feature, checked through SentinelLicence.
	/// </summary>
	public static class TalbenorLicChecker
	{
		/// <summary>
		/// Fills the feature's result, error code and error string and returns the result. Errors
		/// of the licence client itself are thrown, as SentinelLicence throws them.
		/// </summary>
		public static LicCheckResultEnum IsLicensed(FeatureLicence feature, bool networkFallback)
		{
			FeatureLicence[] features = new FeatureLicence[] { feature };
			SentinelLicence.IsLicenced(features, networkFallback);

			// A cached result comes back as a copy in the array, so it is copied onto the
			// caller's record.
			feature.LicCheckResult = features[0].LicCheckResult;
			feature.ErrorCode = features[0].ErrorCode;
			feature.ErrorString = features[0].ErrorString;
			return feature.LicCheckResult;
		}
	}
}

/*
 * Holds the outcome of a licence check for one feature and version pair, together with an error
 * code and text. A key of the form "feature/version" is rebuilt whenever either part changes. The
 * result reads as licence-not-found until a caller sets it.
 */
using System;

namespace Talbenor.Licencing
{
	public class FeatureLicence
    {
        /// <summary>
        /// Cached lookup key kept in step by the constructor and both setters, so "Editor" and
        /// "2.1" give "Editor/2.1".
        /// </summary>
        private string m_key;
        private string m_feature;
        private string m_version;
        private LicCheckResultEnum m_eLicCheckResult;
        private uint m_errorCode;
        private string m_errorString;

        public string Feature
        {
            get
            {
                return m_feature;
            }
            set
            {
                m_feature = value;
                // Rebuild so Key never reflects the old feature.
                CreateKey();
            }
        }

        public string Version
        {
            get
            {
                return m_version;
            }
            set
            {
                m_version = value;
                CreateKey();
            }
        }

        public LicCheckResultEnum LicCheckResult
        {
            get
            {
                return m_eLicCheckResult;
            }
            set
            {
                m_eLicCheckResult = value;
            }
        }

        public uint ErrorCode
        {
            get
            {
                return m_errorCode;
            }
            set
            {
                m_errorCode = value;
            }
        }

        public string ErrorString
        {
            get
            {
                return m_errorString;
            }
            set
            {
                m_errorString = value;
            }
        }

        public FeatureLicence(string feature, string version)
        {
            m_feature = feature;
            m_version = version;
            // A new licence counts as not found until a check assigns LicCheckResult.
            m_eLicCheckResult = LicCheckResultEnum.eLicCheckResulFailLicNotFound;

            CreateKey();
        }

        private void CreateKey()
        {
            // A null part formats as empty, so a null feature yields "/2.1".
            m_key = string.Format("{0}/{1}", m_feature, m_version);
        }

        public FeatureLicence Copy()
        {
            // A shallow clone that carries over the current key without calling CreateKey.
            return (FeatureLicence)(this.MemberwiseClone());
        }

        public string Key
        {
            get { return m_key; }
        }
    }
}

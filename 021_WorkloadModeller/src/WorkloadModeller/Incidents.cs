/*
 * Batch operation that carries a prediction model name, an output file and two profile-backed
 * settings. The full constructor reads the two settings from the profile. SetOptions writes all
 * four values back and sets ModellerUtilities.SpareCounter and ScratchText from them. ToString
 * describes the run using the same calculation test as SetOptions.
 */
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Utilities;
using System;
using System.Globalization;
using System.Linq;
using System.Text;

namespace WorkloadModeller
{
    public class Incidents : BatchOperation
    {
        /// <summary>
        /// Leaves mSIS null and every setting empty until setSIS and the properties supply them.
        /// </summary>
        public Incidents()
        {
        }
        private Desktop mSIS = null;

        /// <summary>
        /// Link together a batch operation and an instance of prediction model.
        /// </summary>
        /// <param name="sis">Instance of ggSIS.Desktop</param>
        /// <param name="modelName">Prediction Model</param>
        /// <param name="outputFile">Output Table</param>
        public Incidents(Desktop sis, string modelName, string outputFile)
        {
            this.Operation = EmbeddedStringLoader.GetString(942369898);
            mSIS = sis;
            mModelName = modelName;
            mOutputFile = outputFile;
            // Profile keys "144" and "145" default to "1" and "0" when unset; SetOptions writes
            // them back under the same keys.
            mTotalCalcUsing = DesktopBridge.GetProfileString(sis, "144", "1");
            mExclusionFile = DesktopBridge.GetProfileString(sis, "145", "0");
        }
        string mOutputFile = string.Empty;
        string mModelName = string.Empty;
        string mTotalCalcUsing = string.Empty;
        string mExclusionFile = string.Empty;
        public override void setSIS(Desktop sis)
        {
            mSIS = sis;
        }

        public void SetOptions()
        {
            DesktopBridge.SetProfileString(this.mSIS, "52", mModelName);
            DesktopBridge.SetProfileString(this.mSIS, "51", mOutputFile);
            DesktopBridge.SetProfileString(this.mSIS, "144", mTotalCalcUsing);
            DesktopBridge.SetProfileString(this.mSIS, "145", mExclusionFile);

            // A calculation setting that starts with the fixed prefix, compared in upper case,
            // selects counter 1 and a fixed text and skips the model check. Otherwise the counter
            // is 2, and the text is that same fixed one only for a single named model; any other
            // model gets a prefix followed by the model name.
            if (mTotalCalcUsing.ToUpper().StartsWith(EmbeddedStringLoader.GetString(942361680)))
            {
                ModellerUtilities.SpareCounter = 1;
                ModellerUtilities.ScratchText = EmbeddedStringLoader.GetString(942362110);
                return;
            }
            ModellerUtilities.SpareCounter = 2;
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(mModelName.ToUpper(), EmbeddedStringLoader.GetString(942362082), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                ModellerUtilities.ScratchText = EmbeddedStringLoader.GetString(942362110);
            else
                ModellerUtilities.ScratchText = EmbeddedStringLoader.GetString(942362020) + mModelName;

        }
       
        /// <summary>
        /// The name of the operation
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {

            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            // This uses the same prefix test as SetOptions, so the description follows the branch
            // SetOptions takes. The other branch adds the model name and only the file-name part
            // of the output path.
            if (mTotalCalcUsing.ToUpper().StartsWith(EmbeddedStringLoader.GetString(942361680)))
                sb.Append(EmbeddedStringLoader.GetString(942357976));
            else
            {
                sb.Append(EmbeddedStringLoader.GetString(942358000));
                sb.AppendFormat(EmbeddedStringLoader.GetString(942361972), mModelName, Common.GetFileNameFromFullPath(mOutputFile));
            }
            return sb.ToString();
        }
        public string OutputFile
        {
            get { return mOutputFile; }
            set { mOutputFile = value; }
        }
        public string ModelName
        {
            get { return mModelName; }
            set { mModelName = value; }
        }

        /// <summary>
        /// Backs profile key "144" and decides which branch SetOptions and ToString take.
        /// </summary>
        public string Calculation
        {
            get { return mTotalCalcUsing; }
            set { mTotalCalcUsing = value; }
        }
        /// <summary>
        /// Reads and writes the field that is stored under profile key "145".
        /// </summary>
        public string RespondingSpider
        {
            get { return mExclusionFile; }
            set { mExclusionFile = value; }
        }
    }
}

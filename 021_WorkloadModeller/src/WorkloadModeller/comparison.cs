/*
 * Describes one batch comparison: a base-case workbook, a list of scenario workbooks and an output
 * file path. The detailed constructor copies the base case and each wmWorkbook in a ListBox into
 * new batchWorkbook objects. SetOptions stores the output file in the profile through the current
 * desktop. ToString builds a summary line whose format depends on how many scenarios there are.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;

using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Utilities;

namespace WorkloadModeller
{
    public class Comparison : BatchOperation
    {

        #region properties

        public string OutputFile
        {
            get
            {
                return outputFile;
            }
            set
            {
                outputFile = value;
            }
        }

        private Desktop desk;
        private batchWorkbook baseCase;
        private string outputFile = string.Empty;

        private List<batchWorkbook> scenarios;

        public batchWorkbook BaseCase
        {
            get 
            {
                return baseCase;
            }
            set
            {
                baseCase = value;
            }
        }

        public List<batchWorkbook> Scenarios
        {
            get
            {
                return scenarios;
            }
            set
            {
                scenarios = value;
            }
        }

        #endregion properties

        /// <summary>
        /// Leaves desk and scenarios null, so setSIS must be called and Scenarios set before
        /// SetOptions or ToString.
        /// </summary>
        public Comparison() : base()
        {
        }

        public Comparison(Desktop sis, wmWorkbook baseCase, ListBox lb, string outputFile) : base()
        {
            Operation = EmbeddedStringLoader.GetString(942366488);
            
            desk = sis;
            // Copies only type and location, so later changes to the ListBox do not alter this
            // operation.
            this.baseCase = new batchWorkbook(baseCase.workbookType, baseCase.fileLocation);
            
            scenarios = new List<batchWorkbook>();

            // foreach casts each ListBox item, so every item must be a wmWorkbook.
            foreach (wmWorkbook wk in lb.Items)
            {
                batchWorkbook tmpWb = new batchWorkbook(wk.workbookType, wk.fileLocation);
                scenarios.Add(tmpWb);
            }

            this.outputFile = outputFile;
        }

        public override void setSIS(Desktop sis)
        {
            desk = sis;
        }
        
        public void SetOptions()
        {
            // Uses whichever desktop setSIS or the constructor last assigned.
            DesktopBridge.SetProfileString(desk, EmbeddedStringLoader.GetString(942361639), outputFile);
        }

        /// <summary>
        /// Summary of comparison options
        /// </summary>
        public override string ToString()
        {
            string op = null;

            // Exactly one scenario uses a format without a count. Any other count, including zero,
            // is passed in; with 3 scenarios, for example, the value 3 fills the count slot.
            if (scenarios.Count == 1)
            {
                op = String.Format(EmbeddedStringLoader.GetString(942366510), Common.GetFileNameFromFullPath(baseCase.FileLocation),
                        Common.GetFileNameFromFullPath(outputFile));
            }
            else
            {
                op = String.Format(EmbeddedStringLoader.GetString(942362838), Common.GetFileNameFromFullPath(baseCase.FileLocation),
                        scenarios.Count, Common.GetFileNameFromFullPath(outputFile));
            }

            return op;
        }

    }
}

/*
 * Holds the page-size rule the layer layouts use to decide how many attribute rows fit on a page,
 * and creates template-backed Page objects.
 */
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;
using System;

namespace Talbenor.WML.FindIT.Templating.PageFormatting
{
    public class PageFormatter
    {
        private int m_PageHeight = 23;
        private double m_RowHeightCoefficient = 0.9;

        public double RowHeightCoefficient
        {
            get { return m_RowHeightCoefficient; }
            set { m_RowHeightCoefficient = value; }
        }

        public int PageHeight
        {
            get { return m_PageHeight; }
            set { m_PageHeight = value; }
        }

        public int MaxAttributesPerPage
        {
            // Floor of page height times the coefficient: with the defaults 23 and 0.9, 20.7
            // becomes 20.
            get { return (int)Math.Floor(PageHeight * RowHeightCoefficient); }
        }

        public bool ShouldSplit(int totalAttributes)
        {
            // The comparison is strictly greater, so exactly MaxAttributesPerPage still fits on
            // one page.
            return totalAttributes > MaxAttributesPerPage;
        }

        public bool ShouldSplitSingleFeature(FeatureAttributes featureAttributes)
        {
            return featureAttributes.Attributes.Count > MaxAttributesPerPage;
        }

        public Page CreatePage(Spire.Doc.Document resultsTemplate)
        {
            Page page = new Page(resultsTemplate);
            return page;
        }
    }
}

/*
 * Lays out a layer whose features are each too long for one page. Every feature starts a new page
 * with its heading, and its further attribute chunks go onto extra pages.
 */
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;
using System.Collections.Generic;
using System.Linq;

namespace Talbenor.WML.FindIT.Templating.PageFormatting
{
    public class SplitLargeFeaturesFormat : IFormatLayerStrategy
    {
        public PageFormatter Formatter { get; }
        public string ResultTemplatePath { get; set; }
        public SplitLargeFeaturesFormat(PageFormatter formatter, string resultTemplatePath)
        {
            Formatter = formatter;
            ResultTemplatePath = resultTemplatePath;
        }

        public IEnumerable<Page> FormatLayer(LayerAttributes layer)
        {
            List<Page> pages = new List<Page>();
            // One row is kept back for the feature heading, so with the default limit of 20,
            // chunks are requested at 19 attributes.
            int attributesPerPage = Formatter.MaxAttributesPerPage - 1;  // First row will be attribute header 

            for (int i = 0; i < layer.Features.Count; i++)
            {
                FeatureAttributes featureAttributes = layer.Features[i];
                Page page = Formatter.CreatePage(TemplateLoader.GetTableTemplate(ResultTemplatePath));
                // Only the first feature's page keeps the layer heading; later pages remove it.
                if (i == 0)
                    page.AddLayerHeader(layer);
                else
                    page.RemoveLayerHeader();

                page.AddFeatureHeader(featureAttributes);

                var chunkedFeatures = featureAttributes.GetChunked(attributesPerPage, 1);
                page.AddAttributes(chunkedFeatures.First());

                pages.Add(page);
                // Continuation pages carry neither the layer heading nor a repeated feature
                // heading.
                foreach(var attributes in chunkedFeatures.Skip(1))
                {
                    Page morePage = Formatter.CreatePage(TemplateLoader.GetTableTemplate(ResultTemplatePath));
                    morePage.RemoveLayerHeader();
                    morePage.AddAttributes(attributes);
                    pages.Add(morePage);
                }
            }
            // A layer with no features yields an empty list.
            return pages;
        }
    }
}

/*
 * Lays out a layer of short features by grouping whole features per page; the first page carries
 * the layer heading and later pages carry none.
 */
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;
using System.Collections.Generic;
using System.Linq;

namespace Talbenor.WML.FindIT.Templating.PageFormatting
{
    public class SplitSmallFeaturesFormat : IFormatLayerStrategy
    {
        public PageFormatter Formatter { get; set; }
        public string ResultTemplatePath { get; set; }
        public SplitSmallFeaturesFormat(PageFormatter formatter, string resultTemplatePath)
        {
            Formatter = formatter;
            ResultTemplatePath = resultTemplatePath;
        }
        public IEnumerable<Page> FormatLayer(LayerAttributes layer)
        {
            List<Page> pages = new List<Page>();
            Page page = Formatter.CreatePage(TemplateLoader.GetTableTemplate(ResultTemplatePath));
            page.AddLayerHeader(layer);
            // Integer division of the page limit by the size from GetFeatureSize: 20 / 6 gives 3
            // features per page.
            int featuresPerPage = Formatter.MaxAttributesPerPage / layer.GetFeatureSize();
            var chunkedFeatures = layer.GetChunked(featuresPerPage, 0);
            page.AddFeatures(chunkedFeatures.First());
            pages.Add(page);
            foreach (var chunk in chunkedFeatures.Skip(1))
            {
                Page morePage = Formatter.CreatePage(TemplateLoader.GetTableTemplate(ResultTemplatePath));
                morePage.RemoveLayerHeader();
                morePage.AddFeatures(chunk);
                pages.Add(morePage);
            }
            // The result always holds at least the first page, with its layer heading.
            return pages;
        }
    }
}

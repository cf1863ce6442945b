/*
 * Lays out a whole layer on one page from a fresh copy of the results template, with the layer
 * heading followed by every feature.
 */
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;
using System.Collections.Generic;

namespace Talbenor.WML.FindIT.Templating.PageFormatting
{
    public class SinglePageFormatter : IFormatLayerStrategy
    {
        public PageFormatter Formatter { get; set; }
        public string ResultTemplatePath { get; set; }
        public SinglePageFormatter(PageFormatter formatter, string resultTemplatePath)
        {
            Formatter = formatter;
            ResultTemplatePath = resultTemplatePath;
           
        }

        public IEnumerable<Page> FormatLayer(LayerAttributes layer)
        {
            Page page = Formatter.CreatePage(TemplateLoader.GetTableTemplate(ResultTemplatePath));
            page.AddLayerHeader(layer);
            page.AddFeatures(layer.Features);

            // Always returns exactly one page, however many attributes the layer has.
            return new[] { page };
        }
    }
}

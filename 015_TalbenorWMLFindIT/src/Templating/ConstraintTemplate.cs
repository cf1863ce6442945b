using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Constraints;
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;
using Talbenor.WML.FindIT.Templating.PageFormatting;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;
using Spire.Doc;
#if XCEED_DOCX
using Xceed.Document.NET;
using Xceed.Words.NET;
#endif
using Document = Spire.Doc.Document;
#if XCEED_DOCX
using Table = Xceed.Document.NET.Table;
using Row = Xceed.Document.NET.Row;
using Paragraph = Xceed.Document.NET.Paragraph;
#endif

namespace Talbenor.WML.FindIT.Templating
{
    /// <summary>
    /// Builds the constraint report from Word templates, either page by page through NewMethodology
    /// or as one interpolated document through Interpolate.
    /// </summary>
    public class ConstraintTemplate
    {
#if XCEED_DOCX // The older Xceed DocX version of the report, out of the build.
        /// <summary>
        /// Front and back templates are only read by Interpolate and the Get*Template methods;
        /// Formatter stays null here, so GetFormatStrategy cannot be used with this constructor.
        /// </summary>
        public ConstraintTemplate(string tableTemplatePath, string frontPageTemplatePath, string backPageTemplatePath)
        {
            m_tableTemplatePath = tableTemplatePath;
            m_backPageTemplatePath = backPageTemplatePath;
            m_frontPageTemplatePath = frontPageTemplatePath;
        }

#endif
        /// <summary>
        /// Front and back page paths stay null with this constructor, so Interpolate and the front
        /// or back template getters need the other one.
        /// </summary>
        public ConstraintTemplate(PageFormatter formatter, string tableTemplatePath)
        {
            Formatter = formatter;
            m_tableTemplatePath = tableTemplatePath;
        }

        public virtual Document GetTableTemplate()
        {
            return TemplateLoader.GetTableTemplate(m_tableTemplatePath);
        }

        public virtual Document GetBackPageTemplate()
        {
            return TemplateLoader.GetBackPageTemplate(m_backPageTemplatePath);
        }

        public virtual Document GetFrontPageTemplate()
        {
            return TemplateLoader.GetFrontPageTemplate(m_frontPageTemplatePath);
        }

        public PageFormatter Formatter { get; set; }

        /// <summary>
        /// Checks the first feature before the attribute total, so a layer whose first feature
        /// alone needs splitting always gets the large-feature format. Throws on a layer with no
        /// features.
        /// </summary>
        public virtual IFormatLayerStrategy GetFormatStrategy(LayerAttributes layer)
        {
            if (Formatter.ShouldSplitSingleFeature(layer.Features.First()))
            {
                return new SplitLargeFeaturesFormat(Formatter, m_tableTemplatePath);
            }
            if (Formatter.ShouldSplit(layer.TotalAttributes))
            {
                return new SplitSmallFeaturesFormat(Formatter, m_tableTemplatePath);
            }

            return new SinglePageFormatter(Formatter, m_tableTemplatePath);
        }

        public FrontPage FrontTemplate { get; set; }
        public BackPage BackTemplate { get; set; }

        /// <summary>
        /// Only the first page of each stream is taken, so every rendered page must fit on one PDF
        /// page or the rest is dropped.
        /// </summary>
        private MemoryStream ConcatenatePdfs(IEnumerable<MemoryStream> pdfStreams)
        {
            var concat = new PdfDocument();
            foreach (MemoryStream pdf in pdfStreams)
            {
                PdfDocument pdfDoc = PdfReader.Open(pdf, PdfDocumentOpenMode.Import);
                concat.AddPage(pdfDoc.Pages[0]);
            }
            MemoryStream pdfStream = new MemoryStream();
            // The stream is left at its end after saving; callers must rewind it before reading.
            concat.Save(pdfStream, false);
            return pdfStream;
        }

        /// <summary>
        /// Each page goes out as DOCX and is loaded back through Spire to render it as PDF/A-1b.
        /// The streams are left at the end Spire wrote to.
        /// </summary>
        private IEnumerable<MemoryStream> RenderToPdfStreams(List<PageBase> pages)
        {
            var pdfStreams = new List<MemoryStream>();
            foreach (var page in pages)
            {
                MemoryStream stream = page.Save();
                var document = new Document(stream, FileFormat.Docx);
                var pdfMem = new MemoryStream();
                document.SaveToStream(pdfMem, new ToPdfParameterList
                {
                    PdfConformanceLevel = Spire.Pdf.PdfConformanceLevel.Pdf_A1B
                });
                pdfStreams.Add(pdfMem);
            }
            return pdfStreams;
        }

        /// <summary>
        /// FrontTemplate must be set before this call; BackTemplate is optional.
        /// </summary>
        public MemoryStream NewMethodology(ConstraintSearchResults results)
        {
            FrontTemplate.SetSummaryInfo(results);
            FrontTemplate.SetContextImage(results);

            var pages = new List<PageBase> { FrontTemplate };
            foreach (LayerAttributes layer in results.Layers)
            {
                // Layers with no attributes add no pages.
                if (layer.TotalAttributes != 0)
                {
                    IFormatLayerStrategy strategy = GetFormatStrategy(layer);
                    IEnumerable<Page> layerPages = strategy.FormatLayer(layer);
                    pages.AddRange(layerPages);
                }
            }

            if (BackTemplate != null)
            {
                BackTemplate.SetSummaryInfo(results);
                BackTemplate.SetContextImage(results);
                pages.Add(BackTemplate);
            }

            // Numbering must come after the back page is added so that the total counts every
            // page.
            pages.SetPageNumbers();

            IEnumerable<MemoryStream> pdfs = RenderToPdfStreams(pages);
            MemoryStream stream = ConcatenatePdfs(pdfs);

            return stream;
        }

#if XCEED_DOCX // The older Xceed DocX version of the report, out of the build.
        public InterpolatedTemplate Interpolate(ConstraintSearchResults results)
        {
            var nCountPages = 1;
            using (var tableTemplate = DocX.Load(m_tableTemplatePath))
            {
                var resultsTemplate = DocX.Load(m_frontPageTemplatePath);
                Xceed.Document.NET.Document resultsDocument = resultsTemplate.Copy();
                XElement layerHeaderXML = GetLayerHeaderTableXml(tableTemplate);
                XElement featureRowsXML = GetFeatureTableXml(tableTemplate);

                // Front page
                InterpolateHeader(resultsDocument, results.SearchDateTime, results.PolygonId, results.TotalFeatures);
                // Tags each placeholder with its page count, e.g. the front page becomes
                // %PAGE_NUMBER%_1. Later passes only touch the untagged placeholders that each
                // added layer brings in.
                resultsDocument.ReplaceText("%PAGE_NUMBER%", $"%PAGE_NUMBER%_{nCountPages}");

                // Layers run last to first because each one is inserted straight after the
                // %RESULTS_TABLE% marker, so the final order matches results.Layers.
                for (int i = results.Layers.Count - 1; i >= 0; i--)
                {
                    nCountPages += 1;

                    LayerAttributes layer = results.Layers[i];

                    Table layerHeaderTable = resultsDocument.AddTable(1, 1);
                    layerHeaderTable.Xml = new XElement(layerHeaderXML);

                    InterpolateLayerHeader(layer.LayerName, layer.Features.Count, layerHeaderTable);

                    // A layer with no features gives null here.
                    FeatureAttributes feature = layer.Features.FirstOrDefault();

                    // Second row (1)
                    if (feature != null)
                    {
                        InterpolateHeaderFeature(feature, layerHeaderTable);
                    }

                    // Add paragraph to avoid the merge of tables
                    resultsDocument.InsertParagraph("");

                    // Features are added in reverse for the same reason: each insert lands just
                    // after the marker, ahead of the previous one.
                    foreach (Paragraph p in resultsDocument.Paragraphs)
                    {
                        if (p.Text.Contains("%RESULTS_TABLE%"))
                        {
                            foreach (FeatureAttributes feat in layer.Features.Skip(1).Reverse())
                            {
                                Table featureTable = resultsDocument.AddTable(1, 1);
                                featureTable.Xml = new XElement(featureRowsXML);

                                InterpolateFeature(feat, featureTable);
                                p.InsertTableAfterSelf(featureTable);
                            }
                            p.InsertTableAfterSelf(layerHeaderTable);
                            layerHeaderTable.InsertPageBreakBeforeSelf();
                            p.InsertParagraphAfterSelf(" ");
                        }
                    }

                    foreach (Paragraph pageParagraph in resultsDocument.Paragraphs)
                    {
                        if (pageParagraph.Text.Contains("%PAGE_NUMBER%") && !pageParagraph.Text.Contains("%PAGE_NUMBER%_"))
                        {
                            pageParagraph.ReplaceText("%PAGE_NUMBER%", $"%PAGE_NUMBER%_{nCountPages}");
                        }
                    }
                }
                // The marker is cleared only once every layer has been inserted, because each pass
                // looks for it.
                resultsDocument.ReplaceText("%RESULTS_TABLE%", "");

                return new InterpolatedTemplate(resultsDocument);
            }
        }

        private void InterpolateFeature(FeatureAttributes feature, Table table)
        {
            // The first attribute is the identifying attribute
            SisAttribute identifier = feature.GetIdentifyingAttribute();
            // Row 0 of the feature table holds the identifier; rows 1 and 2 are the template rows
            // for the column name and the value.
            Row featureHeader = table.Rows[0];

            featureHeader.ReplaceText("%ID%", identifier.Key);
            featureHeader.ReplaceText("%IDVALUE%", identifier.Value);
            table.Rows.Add(featureHeader);

            IEnumerable<SisAttribute> attrs = feature.GetNonIdentifyingAttributes();
            foreach (SisAttribute attribute in attrs)
            {
                // Copies the template rows, fills them in, appends them, then removes the
                // originals. Removing row 2 before row 1 keeps the indexes valid.
                Row columnName = table.InsertRow(table.Rows[1]);
                Row attributeValue = table.InsertRow(table.Rows[2]);
                columnName.ReplaceText("%COLUMN_NAME%", attribute.Key);
                attributeValue.ReplaceText("%ATTRIBUTE%", attribute.Value);

                table.Rows.Add(columnName);
                table.Rows.Add(attributeValue);
            }

            table.Rows[2].Remove();
            table.Rows[1].Remove();
        }

        private void InterpolateHeaderFeature(FeatureAttributes feature, Table table)
        {
            // The first attribute is the identifying attribute
            SisAttribute identifier = feature.GetIdentifyingAttribute();
            // In the layer header table, row 0 is the layer name, so every row index here is one
            // higher than in InterpolateFeature.
            Row featureHeader = table.Rows[1];

            featureHeader.ReplaceText("%ID%", identifier.Key);
            featureHeader.ReplaceText("%IDVALUE%", identifier.Value);
            table.Rows.Add(featureHeader);

            IEnumerable<SisAttribute> attrs = feature.GetNonIdentifyingAttributes();
            foreach (SisAttribute attribute in attrs)
            {
                Row columnName = table.InsertRow(table.Rows[2]);
                Row attributeValue = table.InsertRow(table.Rows[3]);
                columnName.ReplaceText("%COLUMN_NAME%", attribute.Key);
                attributeValue.ReplaceText("%ATTRIBUTE%", attribute.Value);

                table.Rows.Add(columnName);
                table.Rows.Add(attributeValue);
            }

            table.Rows[3].Remove();
            table.Rows[2].Remove();
        }

        private void InterpolateHeader(Xceed.Document.NET.Document resultsTemplate, DateTime searchDate, string polygonId, int nResults)
        {
            // The date and time are formatted exactly as given, with no time zone conversion.
            resultsTemplate.ReplaceText("%SEARCHDATE%", searchDate.ToString("dd/MM/yyyy"));
            resultsTemplate.ReplaceText("%SEARCHTIME%", searchDate.ToString("HH:mm:ss"));
            resultsTemplate.ReplaceText("%POLYGONID%", polygonId);
            resultsTemplate.ReplaceText("%RESULTS_TOTAL%", nResults.ToString());
        }

        private XElement GetLayerHeaderTableXml(DocX tableTemplate)
        {
            // The table template must contain at least two tables: the first is the layer header
            // and the second the feature table.
            var parsedDoxcxXML = XElement.Parse(tableTemplate.Tables[0].Xml.ToString());
            return parsedDoxcxXML;
        }

        private XElement GetFeatureTableXml(DocX tableTemplate)
        {
            var parsedDoxcxXML = XElement.Parse(tableTemplate.Tables[1].Xml.ToString());
            return parsedDoxcxXML;
        }

        private void InterpolateLayerHeader(string layerName, int featuresCount, Table table)
        {
            Row layerNameRow = table.Rows[0];
            layerNameRow.ReplaceText("%LAYERNAME%", layerName);

            table.Rows.Add(layerNameRow);

            // Replaced across every paragraph, so the total is filled in wherever the placeholder
            // sits in the table.
            table.Paragraphs.ForEach(p => p
                .ReplaceText("%LAYER_TOTAL_FEATURES%", featuresCount.ToString()));
        }

#endif
        private string m_backPageTemplatePath;
        private string m_frontPageTemplatePath;
        private string m_tableTemplatePath;
    }
}

/*
 * Builds one page of the constraint results report from a Word template whose first section holds
 * three tables: a layer heading, a feature heading and a feature attribute table. The constructor
 * detaches the last two so they act as templates. Each AddFeatureHeader or AddAttributes call
 * clones one of them, fills its placeholders and appends it to the section, while the layer
 * heading is filled in place or removed. Rewriting placeholder text can drop the template's
 * character styling. So every fill first captures the placeholder's CharacterFormat, then finds
 * the new text and copies that format onto it through reflection.
 */
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;
using Talbenor.WML.FindIT.Extensions;
using Spire.Doc;
using Spire.Doc.Documents;
using Spire.Doc.Fields;
using Spire.Doc.Formatting;
using Spire.Doc.Interface;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;

namespace Talbenor.WML.FindIT.Templating
{
    public class Page : PageBase
    {
        /// <summary>
        /// The layer heading stays in the document and is edited in place; the other two tables are
        /// detached and only ever cloned.
        /// </summary>
        private readonly Table m_layerHeadTable;
        private readonly Table m_featureTable;
        private readonly Table m_featureHeaderTable;
        private readonly string m_featureAttributeTableXml;
        private readonly string m_featureAttributeIdXml;
        private readonly string m_featureAttributeValueXml;

        /// <summary>
        /// Needs at least three tables in the first section, in the order layer heading, feature
        /// heading, feature attributes.
        /// </summary>
        public Page(Document docx) : base(docx)
        {
            Section section = docx.Sections[0];

            m_layerHeadTable = (Table)section.Tables[0];
            m_featureHeaderTable = (Table)section.Tables[1];
            m_featureTable = (Table)section.Tables[2];
            section.Tables.Remove(m_featureTable);
            section.Tables.Remove(m_featureHeaderTable);
        }

        public void AddFeatureHeader(FeatureAttributes features)
        {
            Table table = m_featureHeaderTable.Clone();
            // The identifying attribute supplies the heading: its key replaces %ID% and its value
            // replaces %IDVALUE%.
            SisAttribute id = features.GetIdentifyingAttribute();

            TableRow row = table.FirstRow;
            Paragraph paragraph = row.Cells[0].Paragraphs[0];
            var idTextSelection = paragraph.Find("%ID%", true, true);
            // Formats are read before the text is rewritten, because the placeholders no longer
            // exist afterwards; the format of %ID% goes to the key and the format of %IDVALUE% to
            // the value.
            CharacterFormat idValueCharFormat =  idTextSelection.GetAsOneRange().CharacterFormat;
            var idValueTextSelection = paragraph.Find("%IDVALUE%", true, true); 
            CharacterFormat idPareCharFormat = idValueTextSelection.GetAsOneRange().CharacterFormat;

            string paraText = paragraph.Text;
            paraText = paraText.Replace("%ID%", id.Key);
            paraText = paraText.Replace("%IDVALUE%", id.Value);

            //replacing the paragraphs text with updated text since we have coloured the text with styles
            //hence the .Replace() method was not working due to multiple runs (paragraph has been coloured in from the
            // template document and the replace id and idvalue will not be part of any of those "runs")
            //so just do a simple strin replacement and replace the text within the paragraph.
            paragraph.Text = paraText;

            //format the new texts to be the same as the old templated ones. 
            var textSelection = paragraph.Find(id.Key, true, true);
            CopyFormatting(idValueCharFormat, textSelection.GetAsOneRange().CharacterFormat); 

            // An empty value is skipped because there is no text to find and restyle.
            if (!string.IsNullOrEmpty(id.Value))
            {
                var textSelection1 = paragraph.Find(id.Value, true, true);
                CopyFormatting(idPareCharFormat, textSelection1.GetAsOneRange().CharacterFormat);
            }

            Section section = Document.Sections[0];
            // Appended after any tables already in the section, so headings and attribute tables
            // appear in call order.
            section.Tables.Add(table);
        }
        /// <summary>
        /// Copies each public instance property that has both a public getter and setter from
        /// source to destination, so every style property the library exposes carries over without
        /// naming them.
        /// </summary>
        private void CopyFormatting(CharacterFormat source, CharacterFormat destination)
        {
            PropertyInfo[] properties = typeof(CharacterFormat).GetProperties(BindingFlags.Instance | BindingFlags.Public);
            //reflection test every applicable property in CharFormat instance and copy its value on the other instance

            foreach (var property in properties)
            {
                if (!property.CanWrite || !property.CanRead) continue;
                var getter = property.GetGetMethod(false);
                var setter = property.GetSetMethod(false);
                if (getter == null) continue;
                if (setter == null) continue;
                property.SetValue(destination, property.GetValue(source));
            }
        }
        /// <summary>
        /// Fills the layer heading in place and does nothing if that table is null. For example, a
        /// layer with 12 features gets its name and 12 written in, each styled like the placeholder
        /// it replaced.
        /// </summary>
        public void AddLayerHeader(LayerAttributes layer)
        {
            if (m_layerHeadTable != null)
            {
                var res = m_layerHeadTable.Find(
                    new Regex("%LAYERNAME%"));
                var res1 = m_layerHeadTable.Find(
                    new Regex("%LAYER_TOTAL_FEATURES%"));
                CharacterFormat formatForLayerName = res.GetAsOneRange().CharacterFormat;
                CharacterFormat formatForLayerTotal = res1.GetAsOneRange().CharacterFormat;
               
                m_layerHeadTable.Replace("%LAYERNAME%", layer.LayerName, false, true);
                m_layerHeadTable.Replace("%LAYER_TOTAL_FEATURES%", layer.Features.Count.ToString(), false, true);

                //we have replaced text earlier so need to format the new text to be the same as earlier
                var res2 = m_layerHeadTable.Find(new Regex(Regex.Escape(layer.LayerName)));
                CopyFormatting(formatForLayerName, res2.GetAsOneRange().CharacterFormat);
                var res3 = m_layerHeadTable.Find(new Regex(layer.Features.Count.ToString()));
                CopyFormatting(formatForLayerTotal, res3.GetAsOneRange().CharacterFormat);

            }
        }

        /// <summary>
        /// Used on continuation pages so a layer's heading appears only once.
        /// </summary>
        public void RemoveLayerHeader()
        {
            if (m_layerHeadTable != null)
            {
                Section section = Document.Sections[0];
                section.Tables.Remove(m_layerHeadTable);
            }
        }

        public void AddAttributes(IEnumerable<SisAttribute> attributes)
        {
            
            // An empty attribute list adds no table at all.
            if (attributes.Any())
            {
               
                Table featureTable = m_featureTable.Clone();
                // The template's row count picks the layout: one row holds name and value
                // together, while two rows put the name above the value.
                if (featureTable.Rows.Count == 1)
                {
                    AddSingleRowPerAttribute(featureTable, attributes);
                }
                else
                {
                    AddMultipleRowsPerAttribute(featureTable, attributes);
                }

                Section section = Document.Sections[0];
                section.Tables.Add(featureTable);
            }
        }

        /// <summary>
        /// Clones the template row for each attribute and appends the clones, then drops the
        /// template at index 0. Three attributes give the rows template, a1, a2, a3, and then a1,
        /// a2, a3.
        /// </summary>
        private void AddSingleRowPerAttribute(Table featureTable, IEnumerable<SisAttribute> attributes)
        {
            TableRow row = featureTable.Rows[0];
            var res = row.Cells[0].Paragraphs[0].Find("%COLUMN_NAME%", true, true);
            CharacterFormat formatForColumn = res.GetAsOneRange().CharacterFormat;
            var res1 = row.Cells[0].Paragraphs[0].Find("%ATTRIBUTE%", true, true);
            CharacterFormat formatForAttribute = res1.GetAsOneRange().CharacterFormat;
            Regex columnNamePlaceHolder = new Regex(@"%COLUMN_NAME%");
            Regex attributePlaceHolder = new Regex(@"%ATTRIBUTE%");

            // A null or empty value is written as the text null, so the row and its restyling
            // still have something to find.
            string nullPlaceHolder = "null";

            foreach (SisAttribute attribute in attributes)
            {
                TableRow attributeRow = row.Clone();
                attributeRow.Cells[0].Paragraphs[0].Replace(columnNamePlaceHolder, attribute.Key);

                //format after replacing
                var res2 = attributeRow.Cells[0].Paragraphs[0].Find(attribute.Key, true, true);
                CopyFormatting(formatForColumn, res2.GetAsOneRange().CharacterFormat);

                attributeRow.Cells[0].Paragraphs[0].Replace(attributePlaceHolder, string.IsNullOrEmpty(attribute.Value) ? nullPlaceHolder : attribute.Value);

                //format after replacing
                var res3 = attributeRow.Cells[0].Paragraphs[0].Find(string.IsNullOrEmpty(attribute.Value) ? nullPlaceHolder : attribute.Value, true, true);
                CopyFormatting(formatForAttribute, res3.GetAsOneRange().CharacterFormat);

                featureTable.Rows.Add(attributeRow);
            }

            featureTable.Rows.RemoveAt(0);
        }

        /// <summary>
        /// Builds a name row and a value row per attribute from template rows 0 and 1, setting each
        /// text wholesale from the captured template text and then reapplying the placeholder
        /// formats.
        /// </summary>
        private void AddMultipleRowsPerAttribute(Table featureTable, IEnumerable<SisAttribute> attributes)
        {
            TableRow keyRow = featureTable.Rows[0];
            string keyText = keyRow.Cells[0].Paragraphs[0].Text;
            var res = keyRow.Cells[0].Paragraphs[0].Find("%COLUMN_NAME%", true, true);
            CharacterFormat formatForColumn = res.GetAsOneRange().CharacterFormat;
            TableRow valueRow = featureTable.Rows[1];
            string valueText = valueRow.Cells[0].Paragraphs[0].Text;
            var res1 = valueRow.Cells[0].Paragraphs[0].Find("%ATTRIBUTE%", true, true);
            CharacterFormat formatForAttribute = res1.GetAsOneRange().CharacterFormat;
            string nullPlaceHolder = "null";

            foreach (SisAttribute attribute in attributes)
            {
                TableRow newKeyRow = keyRow.Clone();
                newKeyRow.Cells[0].Paragraphs[0].Text = keyText.Replace("%COLUMN_NAME%", attribute.Key); 

                //format after replacing
                var res2 = newKeyRow.Cells[0].Paragraphs[0].Find(attribute.Key, true, true);
                CopyFormatting(formatForColumn, res2.GetAsOneRange().CharacterFormat);

                TableRow newValueRow = valueRow.Clone();
                newValueRow.Cells[0].Paragraphs[0].Text = valueText.Replace("%ATTRIBUTE%", string.IsNullOrEmpty(attribute.Value) ? nullPlaceHolder : attribute.Value);

                //format after replacing
                var res3 = newValueRow.Cells[0].Paragraphs[0].Find(string.IsNullOrEmpty(attribute.Value) ? nullPlaceHolder : attribute.Value, true, true);
                CopyFormatting(formatForAttribute, res3.GetAsOneRange().CharacterFormat);

                featureTable.Rows.Add(newKeyRow);
                featureTable.Rows.Add(newValueRow);
            }

            // Index 1 is removed before index 0; in the other order, the value template would
            // shift to index 0 and the first generated name row would be deleted instead.
            featureTable.Rows.RemoveAt(1);
            featureTable.Rows.RemoveAt(0);
        }

        /// <summary>
        /// A null feature list adds nothing; each feature gets a heading table followed by a table
        /// of its non-identifying attributes.
        /// </summary>
        public void AddFeatures(IEnumerable<FeatureAttributes> features)
        {
            if (features != null)
            {
                foreach (FeatureAttributes feature in features)
                {
                    AddFeatureHeader(feature);
                    AddAttributes(feature.GetNonIdentifyingAttributes());
                }
            }
        }
    }
}

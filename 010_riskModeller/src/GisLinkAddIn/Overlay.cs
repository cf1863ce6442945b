using System;
using System.Collections.Generic;
using System.Globalization;
using Talbenor.SIS.GisLink.Library;

namespace GisLinkAddIn
{
    /// <summary>
    /// The overlay status (_status&amp;) at which its items can be edited, so new schema columns
    /// can be written to it.
    /// </summary>
    public static class OverlayStatus
    {
        public const int ADMIN = 3;
    }

    /// <summary>
    /// The overlay status (_status&amp;) an overlay must have for results to go into a new column
    /// on it: editable.
    /// </summary>
    public static class ReadStatusValues
    {
        public const int ROMAPStatisticalCollection = OverlayStatus.ADMIN;
    }

    /// <summary>
    /// An overlay of the SIS map as the add-in lists it: its position, name, status, dataset and
    /// schema columns, read when it is created.
    /// </summary>
    public class Overlay
    {
        private const int OverlayAttribute = 5;
        private const int DatasetAttribute = 6;
        private const int SchemaAttribute = 11;
        private const string SchemaName = "GisLinkAddIn.OverlaySchema";

        private readonly Desktop _sis;
        private List<SchemaColumn> _schemaColumns = new List<SchemaColumn>();

        public Overlay(Desktop sis, int overlayNo)
        {
            _sis = sis;
            OverlayNo = overlayNo;
            Name = sis.GetStr(OverlayAttribute, overlayNo, "_name$");
            Status = sis.GetInt(OverlayAttribute, overlayNo, "_status&");
            DatasetNo = sis.GetInt(OverlayAttribute, overlayNo, "_nDataset&");
            DatasetClass = "";
            if (DatasetNo > 0)
            {
                DatasetClass = sis.GetStr(DatasetAttribute, DatasetNo, "_class$");
                LoadSchemaColumns();
            }
        }

        /// <summary>The object itself, for list controls that bind their values to a member.</summary>
        public Overlay ThisObject { get { return this; } }

        public int OverlayNo { get; private set; }
        public string Name { get; private set; }
        public int Status { get; private set; }
        public int DatasetNo { get; private set; }
        public string DatasetClass { get; private set; }
        public List<SchemaColumn> SchemaColumns { get { return _schemaColumns; } }

        /// <summary>
        /// Adds a column with this formula to the overlay's schema, unless the schema has one with
        /// the same formula (case ignored), then reads the columns again.
        /// </summary>
        public void AddSchemaColumn(string formula)
        {
            _sis.GetOverlaySchema(OverlayNo, SchemaName);
            _sis.LoadSchema(SchemaName);
            int count = _sis.GetInt(SchemaAttribute, 0, "items");
            for (int i = 0; i < count; i++)
            {
                if (string.Compare(_sis.GetStr(12, i, "formula"), formula, true, CultureInfo.InvariantCulture) == 0)
                {
                    return;
                }
            }
            _sis.InsertSchemaColumn(formula, count);
            _sis.StoreSchema(SchemaName);
            _sis.SetOverlaySchema(OverlayNo, SchemaName);
            LoadSchemaColumns();
        }

        private void LoadSchemaColumns()
        {
            _schemaColumns = new List<SchemaColumn>();
            _sis.GetOverlaySchema(OverlayNo, SchemaName);
            _sis.LoadSchema(SchemaName);
            int count = _sis.GetInt(SchemaAttribute, 0, "items");
            for (int i = 0; i < count; i++)
            {
                _schemaColumns.Add(new SchemaColumn(_sis, i));
            }
        }

        /// <summary>Two overlay objects stand for the same overlay when position and name agree.</summary>
        public override bool Equals(object obj)
        {
            Overlay other = obj as Overlay;
            return other != null && other.OverlayNo == OverlayNo && other.Name == Name;
        }

        public override int GetHashCode()
        {
            return OverlayNo;
        }

        public override string ToString()
        {
            return Name;
        }
    }
}

/*
 * Event data carrying one table's spatial metadata, set once in the constructor and exposed as a
 * public field.
 */
namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbSetExtents
{
    using System;
    using Talbenor.GisLink.Common.Data.Db;

    public class SpatialMetadataChangeEventArgs : EventArgs
    {
        public SpatialTableMetaData SpatialMetaData;

        public SpatialMetadataChangeEventArgs(SpatialTableMetaData spatialMetadata)
        {
            SpatialMetaData = spatialMetadata;
        }
    }
}

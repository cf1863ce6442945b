/*
 * Registers the Oracle Spatial Warehouse add-in with the host application and adds three ribbon
 * buttons for configuring tables, setting a spatial extent and validating geometry. Each button's
 * Enabled state follows the base loader's Licensed flag. Each click opens a modal wizard bound to
 * the modeller from the click arguments, and that modeller is disposed once the wizard returns.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Talbenor.GisLink.Common;
using Talbenor.SIS.GisLink.Library;
using System.IO;
using Talbenor.GisLink.Common.UI;
using Talbenor.GisLink.OracleSpatialDataWarehouse.Properties;

namespace Talbenor.GisLink.OracleSpatialDataWarehouse
{
  [GisLinkProgram("Oracle Spatial Warehouse")]
  public class OswLoader : GisLinkLoader
  {
    private string ResourceLocation;

    public OswLoader(SisApplication SisApplication)
      : base(SisApplication,
        "Oracle Spatial Warehouse",
        "SIS|OraSpatialWarehouse",
        "8.0")
    {
      // AddinPath comes from the base loader; this Resources folder is handed to the configure
      // wizard, which looks for its MapInfo style XML files there.
      ResourceLocation = Path.Combine(AddinPath, "Resources");
    }

    public override void Initialise(SisApplication SisApp)
    {
      SisRibbonGroup ribbonGroup = SisApp.RibbonGroup;
      ribbonGroup.Text = GisLinkName;

      // Create a new button - Configure
      var buttonConfigure = new SisRibbonButton("Configure", ConfigureSpatialWarehouse);
      buttonConfigure.Help = "Configure";
      buttonConfigure.Description = "Alter oracle tables to make them usable.";
      buttonConfigure.Icon = Resources.ConfigureSpatialWarehouse;
      buttonConfigure.MinSelection = 0;
      buttonConfigure.MaxSelection = -1;
      // When the add-in is not licensed, the buttons are still added but stay disabled.
      buttonConfigure.Enabled = Licensed;
      ribbonGroup.Controls.Add(buttonConfigure);

      // Create a new button - Set Extents
      var buttonExtents = new SisRibbonButton("Set Spatial Extent", SetSpatialExtent);
      buttonExtents.Help = "Set Spatial Extent";
      buttonExtents.Description = "Update the spatial extent of an Oracle table.";
      buttonExtents.Icon = Resources.SetSpatialExtent;
      buttonExtents.MinSelection = 0;
      buttonExtents.MaxSelection = -1;
      buttonExtents.Enabled = Licensed;
      ribbonGroup.Controls.Add(buttonExtents);

      // Create a new button - Validate Geometry
      var buttonValidate = new SisRibbonButton("Validate Geometry", ValidateGeometry);
      buttonValidate.Help = "Validate Geometry";
      buttonValidate.Description = "Validate and fix invalid geometry.";
      buttonValidate.Icon = Resources.ValidateGeometry;
      buttonValidate.MinSelection = 0;
      buttonValidate.MaxSelection = -1;
      buttonValidate.Enabled = Licensed;
      ribbonGroup.Controls.Add(buttonValidate);
    }

    private void ValidateGeometry(object sender, SisClickArgs e)
    {
      // The product binding is disposed once the dialog returns, because Show on each form blocks until
      // its dialog closes.
      using (IModeller sis = e.Modeller)
      {
        IGisLinkShowable validateGeom = new OswValidateGeomForm(sis);
        validateGeom.Show();
      }
    }

    private void ConfigureSpatialWarehouse(object sender, SisClickArgs e)
    {
      using (IModeller sis = e.Modeller)
      {
        // The profile namespace lets the login page persist connection details, and the resource
        // folder supplies the style sheets used by the MapInfo commands.
        IGisLinkShowable configure = new OswConfigureForm(sis, SisProfileNamespace, ResourceLocation);
        configure.Show();
      }
    }

    private void SetSpatialExtent(object sender, SisClickArgs e)
    {
      using (IModeller sis = e.Modeller)
      {
        // Only the profile namespace is passed here, because the set-extent wizard uses no style
        // resources.
        IGisLinkShowable setExtents = new OswSpatialExtentsForm(sis, SisProfileNamespace);
        setExtents.Show();
      }
    }
  }
}

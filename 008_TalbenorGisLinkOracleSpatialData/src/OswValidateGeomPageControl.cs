/*
 * Assembles the validate-geometry wizard page around logic bound to the given modeller. Logic is
 * public because the form asks it for the overlay count before showing the wizard.
 */
using Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom;
using Talbenor.SIS.GisLink.Library;

namespace Talbenor.GisLink.OracleSpatialDataWarehouse
{
  internal class OswValidateGeomPageControl
  {
    public ISisValidateGeomView View;
    public ISisValidateGeomModel Model;
    public ISisValidateGeomController Controller;
    public ISisValidateGeomLogic Logic;

    public OswValidateGeomPageControl(IModeller Sis)
    {
      View = new SisValidateGeomWizardPage("Select Overlay to Validate:");
      Model = new SisValidateGeomModel();
      Logic = new SisValidateGeomLogic(Sis);
      Controller = new SisValidateGeomController(View, Model, Logic);
    }
  }
}

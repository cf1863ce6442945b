/*
 * Defines the fixed-size dialog used by every wizard here, and the three wizards that the ribbon
 * buttons open. The configure and set-extent wizards act as the shared database container: their
 * pages receive the wizard itself, so whatever database is assigned to Db is seen by every page
 * and is disposed when the dialog closes. The validate wizard holds no database and opens only
 * when there are overlays to validate.
 */
using System;
using System.ComponentModel;
using Talbenor.GisLink.Common.UI;
using Talbenor.GisLink.Common.UI.WizardPageControls;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin;
using Talbenor.SIS.GisLink.Library;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbTable;

namespace Talbenor.GisLink.OracleSpatialDataWarehouse
{
  internal class OswAeroWizardForm : WizardControlForm
  {
    public OswAeroWizardForm()
    {
      wizardControl.SuppressParentFormCaptionSync = true;
      this.FormBorderStyle = FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.StartPosition = FormStartPosition.CenterParent;
      this.ClientSize = new System.Drawing.Size(560, 400);
      // With ControlBox off, the title bar shows no close, minimise or maximise buttons.
      this.ControlBox = false;
    }
  }

  /// <summary>
  /// This attribute keeps Visual Studio from opening the class in the forms designer.
  /// </summary>
  [System.ComponentModel.DesignerCategoryAttribute("Code")]
  internal class OswConfigureForm : ISpatialDbContainer, IGisLinkShowable
  {
    private WizardControlForm Form;
    private OswLoginPageControl Login;
    private OswConfigureOptionsPageControl Options;
    private OswProgressPageControl Progress;

    public SpatialDatabase Db { get; set; }

    public OswConfigureForm(IModeller Sis, string PersistenceProfileLocation, string ResourceFileLocation)
    {
      // Passing this makes the wizard the database container for every page, so all of them share
      // one Db.
      Login = new OswLoginPageControl(Sis, PersistenceProfileLocation, this);
      Options = new OswConfigureOptionsPageControl(this);
      // The progress page gets the options page's models so it can observe the chosen table and
      // commands.
      Progress = new OswProgressPageControl(Options.ConfigModel, Options.TableModel, this, ResourceFileLocation);  

      Form = new OswAeroWizardForm();
      Form.Text = "Configure";
      Form.AddWizardPage(Login.View);
      Form.AddWizardPage(Options.View);
      Form.AddWizardPage(Progress.View);
      Form.FinaliseComponentInit();
    }

    /// <summary>
    /// Exceptions from the dialog are shown in a message box rather than rethrown. The finally
    /// block disposes any database assigned to Db, however the dialog ended.
    /// </summary>
    public void Show()
    {
      try
      {
        Form.ShowDialog();
      }
      catch (Exception e)
      {
        MessageBox.Show(e.Message);
      }
      finally
      {
        if (Db != null)
        {
          Db.Dispose();
        }
      }
    }
  }

  internal class OswSpatialExtentsForm : ISpatialDbContainer, IGisLinkShowable
  {
    private WizardControlForm Form;
    private OswLoginPageControl Login;
    private OswSetExtentsPageControl SetExtents;

    public SpatialDatabase Db { get; set; }

    public OswSpatialExtentsForm(IModeller Sis, string PersistenceProfileLocation)
    {
      Login = new OswLoginPageControl(Sis, PersistenceProfileLocation, this);
      SetExtents = new OswSetExtentsPageControl(this);

      Form = new OswAeroWizardForm();
      Form.Text = "Set Spatial Extent";
      Form.AddWizardPage(Login.View);
      Form.AddWizardPage(SetExtents.View);
      Form.FinaliseComponentInit();
    }

    /// <summary>
    /// Uses the same handling as the configure wizard: errors are shown, and any assigned database
    /// is disposed on close.
    /// </summary>
    public void Show()
    {
      try
      {
        Form.ShowDialog();
      }
      catch (Exception e)
      {
        MessageBox.Show(e.Message);
      }
      finally
      {
        if (Db != null)
        {
          Db.Dispose();
        }
      }
    }
  }

  internal class OswValidateGeomForm : IGisLinkShowable
  {
    private WizardControlForm Form;
    private OswValidateGeomPageControl Validate;

    public OswValidateGeomForm(IModeller Sis)
    {
      Validate = new OswValidateGeomPageControl(Sis);

      Form = new OswAeroWizardForm();
      Form.Text = "Validate Geometry";
      Form.AddWizardPage(Validate.View);
      Form.FinaliseComponentInit();
    }

    public void Show()
    {
      try
      {
        // The overlay count is checked first, so an empty document gets a message instead of a
        // wizard with nothing to pick.
        if (Validate.Logic.GetOverlaysNumber() > 0)
        {
          Form.ShowDialog();
        }
        else
        {
          MessageBox.Show("There are no overlays in the current SWD to validate.", "Validate Geometry");
        }
      }
      catch (Exception e)
      {
        MessageBox.Show(e.Message);
      }
    }
  }
}

namespace Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom
{
    /// <summary>
    /// Interface for the <see cref="SisValidateGeomWizardPage" />
    /// </summary>
    public interface ISisValidateGeomView : ISisValidateGeomModelObserver, IWizardControlRegisterable
    {
        /// <summary>
        /// Attaches the controller to this view
        /// </summary>
        /// <param name="controller"> The controller to attach</param>
        void AttachController(ISisValidateGeomController controller);
    }
}

/*
 * Callback an observer receives when the model's catalog list changes.
 */
namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    public interface ISqlServerLoginModelObserver
    {
        void OnCatalogListChange(object sender, CatalogsUpdateEventArgs e);
    }
}

using AeroWizard;

namespace Talbenor.GisLink.Common.UI.WizardPageControls
{
    /// <summary>
    /// For classes that need to register their events with an
    /// <see cref="WizardControl"/> when the control is being constructed
    /// </summary>
    public interface IWizardControlRegisterable
    {
        /// <summary>
        /// Provides a hook for bindings between the <see cref="WizardControl"/>
        /// and the <see cref="IWizardControlRegisterable"/> control.
        /// <para>
        /// Called during the construction of the <see cref="WizardControl"/>,
        /// this method should register its appropriate events
        /// with <param name="ctl"/>.
        /// </para>
        /// </summary>
        /// <param name="ctl"> An instance of <see cref="WizardControl"/> to register its events with </param>
        void Register(WizardControl ctl);
    }
}

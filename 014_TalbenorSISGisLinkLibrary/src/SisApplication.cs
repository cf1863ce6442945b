using System;

namespace Talbenor.SIS.GisLink.Library
{
    /// <summary>
    /// Entry object for a GisLink program. The host builds it with a parameter array, then calls
    /// back through the delegate placed in that array to finish construction.
    /// </summary>
    public sealed class SisApplication
    {
        private SisRibbonGroup m_ribGroup;
        private SisContextMenu m_ctxtMenu;
        private SisCallback m_callback;
        private SisTriggerCollection m_triggers;
        private object m_program;

        /// <summary>
        /// inParams must hold at least two slots: slot 0 is read as the host callback delegate, and
        /// slot 1 is overwritten with the FinalConstruct delegate for the host to call. A
        /// non-Delegate in slot 0 fails the cast.
        /// </summary>
        public SisApplication(object[] inParams)
        {
            Delegate dg = (Delegate)inParams[0];
            // The host receives FinalConstruct through this slot, so it must be written before the
            // constructor returns.
            inParams[1] = new OnFinalConstruct(FinalConstruct);

            m_callback = new SisCallback(dg);
            m_ribGroup = new SisRibbonGroup(this);
            m_ctxtMenu = new SisContextMenu(this);
            m_triggers = new SisTriggerCollection(this);
            // A null program marks the object as not yet constructed; menu items and triggers
            // added before FinalConstruct are not registered with the host until then.
            m_program = null;
        }

        /// <summary>
        /// Called by the host once the program object exists. Setting m_program first makes
        /// IsConstructed true, which the registration calls below depend on; reversing the order
        /// would make them return without registering.
        /// </summary>
        private void FinalConstruct(Object inProgram)
        {
            // A null program would leave IsConstructed false for good, so it is rejected.
            if (inProgram == null)
            {
                throw new NullReferenceException();
            }

            m_program = inProgram;

            m_ribGroup.FinalConstruct();
            m_ctxtMenu.FinalConstruct();
            m_triggers.FinalConstruct();
        }

        /// <summary>
        /// Adds a trigger event listener.
        /// </summary>
        /// <param name="inTrigger">The name of the trigger to listen for.</param>
        /// <param name="inHandler">Your code to be invoked when thetrigger event is invoked</param>
        public void AddTrigger(string inTrigger, SisTriggerHandler inHandler)
        {
            m_triggers.AddTrigger(inTrigger, inHandler);
        }

        /// <summary>
        /// Returns the <see cref="SisContextMenu"/>, which can be preconfigured with
        /// controls to extend the host's context menus.
        /// </summary>
        public SisContextMenu ContextMenu
        {
            get { return m_ctxtMenu; }
        }

        internal SisCallback GetCallback()
        {
            return m_callback;
        }

        internal object GetProgram()
        {
            return m_program;
        }

        internal Boolean IsConstructed
        {
            get { return (m_program != null); }
        }

        /// <summary>
        /// Returns the <see cref="SisRibbonGroup"/> for the GisLink program.
        /// </summary>
        public SisRibbonGroup RibbonGroup
        {
            get { return m_ribGroup; }
        }

        /// <summary>
        /// Removes a trigger listener again.
        /// </summary>
        /// <param name="inTrigger">The name of the trigger to be removed.</param>
        public void RemoveTrigger(string inTrigger, SisTriggerHandler inHandler)
        {
            m_triggers.RemoveTrigger(inTrigger, inHandler);
        }

        /// <summary>
        /// Asks the host for a product interface and checks it against the expected type. Always
        /// returns a non-null SisProduct or throws InvalidOperationException; any exception from
        /// the host is swallowed and ends in that same exception.
        /// </summary>
        private SisProduct Takeover(EProduct inProduct, Type inProductType)
        {
            SisProduct sisResult = null;

            if (m_callback == null)
            {
                throw new NullReferenceException();
            }

            try
            {
                Object respIntf = m_callback.Takeover(inProduct);

                if (inProductType.IsInstanceOfType(respIntf))
                {
                    sisResult = respIntf as SisProduct;
                }

                // An object of the wrong type is released here because no caller will ever see it.
                if ((sisResult == null) && (respIntf is IDisposable))
                {
                    ((IDisposable)respIntf).Dispose();
                }
            }
            catch (Exception e)
            {
                e.ToString();
            }
            // Reached both when the host returned the wrong type and when it threw.
            if (sisResult == null)
            {
                throw new System.InvalidOperationException();
            }
            return sisResult;
        }

        /// <summary>
        /// Connect to an unlicensed control.  If this product cannot be connected, an exception is thrown.
        /// </summary>
        public ControlUnlicensed TakeoverControlUnlicensed()
        {
            return (ControlUnlicensed)Takeover(EProduct.eProductOcxUnlic, typeof(ControlUnlicensed));
        }

        /// <summary>
        /// Connect to a viewer (OCX).  If this product (OCX) cannot be connected, an exception is thrown.
        /// </summary>
        public ControlViewer TakeoverControlViewer()
        {
            return (ControlViewer)Takeover(EProduct.eProductOcxViewer, typeof(ControlViewer));
        }

        /// <summary>
        /// Connect to a manager (OCX).  If this product (OCX) cannot be connected, an exception is thrown.
        /// </summary>
        public ControlManager TakeoverControlManager()
        {
            return (ControlManager)Takeover(EProduct.eProductOcxManager, typeof(ControlManager));
        }

        /// <summary>
        /// Connect to a modeller (OCX).  If this product (OCX) cannot be connected, an exception is thrown.
        /// </summary>
        public ControlModeller TakeoverControlModeller()
        {
            return (ControlModeller)Takeover(EProduct.eProductOcxModeller, typeof(ControlModeller));
        }

        /// <summary>
        /// Connect to a desktop.  If this product cannot be connected, an exception is thrown.
        /// </summary>
        public Desktop TakeoverDesktop()
        {
            return (Desktop)Takeover(EProduct.eProductDesktop, typeof(Desktop));
        }

        /// <summary>
        /// Connect to a modeller (IModeller).  If this product (IModeller) cannot be connected, an exception is thrown.
        /// </summary>
        public IModeller TakeoverModeller()
        {
            return (IModeller)Takeover(EProduct.eProductIModeller, typeof(IModeller));
        }

    }
}

/*
 * Root of a menu tree that links menu items to their SisApplication, so any item can reach the
 * host callback through its parent chain.
 */
namespace Talbenor.SIS.GisLink.Library
{
    public sealed class SisContextMenu : SisMenu
    {
        private SisApplication m_pApplication;

        internal SisContextMenu(SisApplication inApplication)
            : base()
        {
            this.m_pApplication = inApplication;
        }

        /// <summary>
        /// Registers the items that were added before the application was constructed, whose
        /// registration was skipped at that time.
        /// </summary>
        internal void FinalConstruct()
        {
            foreach (SisMenuItem menuItem in this.MenuItems)
            {
                menuItem.RegisterWithChildren();
            }
        }

        public SisApplication GetApplication()
        {
            return this.m_pApplication;
        }

        public override SisContextMenu GetContextMenu()
        {
            return this;
        }
    }
}

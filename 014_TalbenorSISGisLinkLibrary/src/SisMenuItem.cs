/*
 * A node in the context menu tree that mirrors its state to the host through SisCallback. Property
 * setters store the value and then report an EControlChange for the item, or for its whole subtree
 * when the text changes. Registration and unregistration also cover the full subtree in one pass.
 * The host reaches back through the OnClickDelegate given at registration, which raises Click. An
 * item with no parent, or whose root is not a context menu, keeps its values locally and sends
 * nothing.
 */
using System;
using System.Collections;
using System.Drawing;

namespace Talbenor.SIS.GisLink.Library
{
    public sealed class SisMenuItem : SisMenu, ISisUIControl
    {
        private String m_strText = "";
        private String m_strHelp = "";
        private String m_strClass = "";
        private String m_strFilter = "";
        private String m_strLocus = "";
        private Int32 m_nMaxSelection = -1;
        private Int32 m_nMinStatus = 2;
        private Boolean m_bEnabled = true;
        private Image m_image;
        private Int32 m_nMinSelection;
        private Boolean m_bChecked;
        /// <summary>
        /// Set and cleared only by MenuItemCollection.Insert and RemoveAt; it is the only link used
        /// to find the application.
        /// </summary>
        internal SisMenu m_parent;

        public event SisClickHandler Click;

        public SisMenuItem()
        {
        }

        public SisMenuItem(String strText)
        {
            this.m_strText = strText;
        }

        public SisMenuItem(String strText, SisClickHandler onClick)
        {
            this.m_strText = strText;
            Click += onClick;
        }

        /// <summary>
        /// Pre-order walk: this item first, then each child's subtree. For A with children B (which
        /// holds C) and D, the list becomes A, B, C, D.
        /// </summary>
        private void AddChildren(ArrayList inChildren)
        {
            inChildren.Add(this);
            foreach (SisMenuItem menuItem in MenuItems)
            {
                menuItem.AddChildren(inChildren);
            }
        }

        public Boolean Checked
        {
            get { return m_bChecked; }
            // Unlike Class or Text, setting Checked sends no change to the host; Enabled behaves
            // the same way.
            set { this.m_bChecked = value; }
        }

        public String Class
        {
            get { return m_strClass; }
            set
            {
                m_strClass = value;
                OnPropertyChanged(EControlChange.eClass, false);
            }
        }

        public Boolean Enabled
        {
            get { return m_bEnabled; }
            set { m_bEnabled = value; }
        }

        public String Filter
        {
            get { return m_strFilter; }
            set
            {
                m_strFilter = value;
                OnPropertyChanged(EControlChange.eFilter, false);
            }
        }

        private SisApplication GetApplication()
        {
            SisContextMenu contextMenu = GetContextMenu();

            // Null when the item is detached or its root is not a SisContextMenu.
            return (contextMenu == null) ? null : contextMenu.GetApplication();
        }

        public override SisContextMenu GetContextMenu()
        {
            return (m_parent == null) ? null : m_parent.GetContextMenu();
        }

        public String Help
        {
            get { return m_strHelp; }
            set
            {
                m_strHelp = value;
                OnPropertyChanged(EControlChange.eHelp, false);
            }
        }

		public Image Image
        {
            get { return m_image; }
            set
            {
                if (value != null)
                {
                    // Only null or a 16 by 16 image is accepted; any other size throws before the
                    // stored image changes.
                    if ((value.Width != 16) || (value.Height != 16))
                    {
                        throw new GisLinkException(Errors.SIS_ERROR_INVALID_IMAGE, "Invalid image");
                    }
                }
                Image oldImage = m_image;

                m_image = value;
                try
                {
                    OnPropertyChanged(EControlChange.eImage, false);
                }
                catch (GisLinkException)
                {
                    // If the host rejects the change with GisLinkException, the previous image is
                    // restored; other exception types leave the new image in place.
                    m_image = oldImage;
                    throw;
                }
            }
        }

        public Int32 Index
        {
            // Returns -1 when the item has no parent; otherwise returns its position among its
            // siblings.
            get { return (m_parent == null) ? -1 : m_parent.MenuItems.IndexOf(this); }
        }

        public String Locus
        {
            get { return m_strLocus; }
            set
            {
                m_strLocus = value;
                OnPropertyChanged(EControlChange.eLocus, false);
            }
        }

        public Int32 MaxSelection
        {
            get { return this.m_nMaxSelection; }
            set
            {
                this.m_nMaxSelection = value;
                OnPropertyChanged(EControlChange.eMaxSelection, false);
            }
        }

        public Int32 MinSelection
        {
            get { return this.m_nMinSelection; }
            set
            {
                this.m_nMinSelection = value;
                OnPropertyChanged(EControlChange.eMinSelection, false);
            }
        }

        public Int32 MinStatus
        {
            get { return this.m_nMinStatus; }
            set
            {
                this.m_nMinStatus = value;
                OnPropertyChanged(EControlChange.eMinStatus, false);
            }
        }

        private void OnClick(SisClickArgs inArgs)
        {
            // Invoked through the delegate handed to the host in Register; with no handlers
            // attached, a click does nothing.
            if (Click != null)
            {
                Click(this, inArgs);
            }
        }

        private void OnPropertyChanged(EControlChange inControlChange, Boolean inAndChildren)
        {
            SisApplication pApp = this.GetApplication();
            SisCallback piCallback = pApp == null ? null : pApp.GetCallback();
            ArrayList arItems = new ArrayList();

            // Without a reachable callback the value is only stored locally and nothing is
            // reported.
            if (piCallback != null)
            {
                if (inAndChildren)
                {
                    AddChildren(arItems);
                }
                else
                {
                    arItems.Add(this);
                }

                foreach (SisMenuItem menuItem in arItems)
                {
                    piCallback.OnControlModified(menuItem, inControlChange);
                }
            }
        }

        public SisMenu Parent
        {
            get { return m_parent; }
        }

        private void Register(SisCallback cb)
        {
            // Every item registers as EControl.eContextMenuItem, with a delegate bound to this
            // item's OnClick.
            cb.OnControlAdded(this, new OnClickDelegate(this.OnClick), EControl.eContextMenuItem);
        }

        internal void RegisterWithChildren()
        {
            SisApplication pApp = this.GetApplication();
            SisCallback piCallback = (pApp == null) ? null : pApp.GetCallback();
            ArrayList arItems = new ArrayList();
            Int32 index = 0;

            // Registration is skipped until FinalConstruct sets the program;
            // SisContextMenu.FinalConstruct later registers those items.
            if ((pApp != null) && (!pApp.IsConstructed))
            {
                return;
            }

            if (piCallback != null)
            {
                AddChildren(arItems);

                try
                {
                    for (index = 0; index < arItems.Count; index++)
                    {
                        ((SisMenuItem)arItems[index]).Register(piCallback);
                    }
                }
                catch (Exception)
                {
                    // Rolls back the items registered before the failing one. If the third of four
                    // throws, index is 2, so the first two are unregistered and then the error is
                    // rethrown.
                    for (Int32 ind = 0; ind < index; ind++)
                    {
                        ((SisMenuItem)arItems[ind]).Unregister(piCallback);
                    }
                    throw;
                }
            }
        }

        public String Text
        {
            get { return m_strText; }
            set
            {
                m_strText = value;
                // Text is the only property here that reports to the whole subtree, sending one
                // OnControlModified per item in pre-order.
                OnPropertyChanged(EControlChange.eText, true);
            }
        }

        private void Unregister(SisCallback cb)
        {
            cb.OnControlRemoved(this);
        }

        internal void UnregisterWithChildren()
        {
            SisApplication pApp = this.GetApplication();
            SisCallback piCallback = (pApp == null) ? null : pApp.GetCallback();
            ArrayList arItems = new ArrayList();
            Int32 index = 0;

            if ((pApp != null) && (!pApp.IsConstructed))
            {
                return;
            }

            if (piCallback != null)
            {
                AddChildren(arItems);

                // There is no rollback here: if the host throws for one item, the later items in
                // the walk are not unregistered.
                for (index = 0; index < arItems.Count; index++)
                {
                    ((SisMenuItem)arItems[index]).Unregister(piCallback);
                }
            }
        }
    }
}

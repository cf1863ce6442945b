using System;
using System.Windows.Forms;

namespace Talbenor.SIS.GisLink.Library
{
    /// <summary>
    /// A class to pass background information arguments to a click event.
    /// </summary>
    public class SisClickArgs : EventArgs
    {
        private SisProduct m_product;
        private IWin32Window m_window;
        private object m_tag;

        /// <summary>
        /// The actual constructor for this class.
        /// </summary>
        /// <param name="inProduct"></param>
        /// <param name="inWindow"></param>
        /// <param name="inTag"></param>
        public SisClickArgs(SisProduct inProduct, IWin32Window inWindow, object inTag)
        {
            this.m_product = inProduct;
            this.m_window = inWindow;
            this.m_tag = inTag;
        }

        /// <summary>
        /// Returns the <see cref="ControlUnlicensed">Control Unlicensed</see> object; otherwise null if the object is not an ControlUnlicensed object.
        /// </summary>
        public ControlUnlicensed ControlUnlicensed
        {
            // Returns null rather than throwing when the product is of another type or was null.
            get { return m_product as ControlUnlicensed; }
        }

        /// <summary>
        /// Returns the <see cref="ControlViewer">Control Viewer</see> object; otherwise null if the object is not a ControlViewer object.
        /// </summary>
        public ControlViewer ControlViewer
        {
            get { return m_product as ControlViewer; }
        }

        /// <summary>
        /// Returns the <see cref="ControlManager">Control Manager</see> object; otherwise null if the object is not a ControlManager object.
        /// </summary>
        public ControlManager ControlManager
        {
            get { return m_product as ControlManager; }
        }

        /// <summary>
        /// Returns the <see cref="ControlModeller">Control Modeller</see> object; otherwise null if the object is not a ControlModeller object.
        /// </summary>
        public ControlModeller ControlModeller
        {
            get { return m_product as ControlModeller; }
        }

        /// <summary>
        /// Returns the <see cref="IWin32Window">Window</see>.</summary>
        public IWin32Window MainWindow
        {
            get { return this.m_window; }
        }

        /// <summary>
        /// Returns the <see cref="Desktop">Desktop</see> object; otherwise null if the object is not a Desktop object.
        /// </summary>
        public Desktop Desktop
        {
            get { return m_product as Desktop; }
        }


        /// <summary>
        /// Returns the <see cref="MapEditor">Map Editor</see> object; otherwise null if the object is not a MapEditor object.
        /// </summary>
        public MapEditor MapEditor
        {
            get { return m_product as MapEditor; }
        }

        /// <summary>
        /// Returns the <see cref="IModeller">Modeller</see> object; otherwise null if the object is not a Modeller object.</summary>
        public IModeller Modeller
        {
            get { return m_product as IModeller; }
        }

        /// <summary>
        /// Returns the tag that was passed in on construction; otherwise null if no tag
        /// was specified.
        /// </summary>
        public object Tag
        {
            get { return m_tag; }
        }


    }
}

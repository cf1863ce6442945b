/*
 * A Windows Forms button that the system draws itself, with an icon and a note text sent to the
 * native control through SendMessage whenever the Icon or Note property is set. Both setters read
 * Handle, which makes Windows Forms create the native window if it does not exist yet, so the
 * extra style bits from CreateParams are already applied when the messages arrive.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Talbenor.Applications.Utilities
{
    public class CommandLink : Button
    {
        private string note = string.Empty;

        private Icon commandIcon;

        private System.ComponentModel.IContainer components;

        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        private static extern IntPtr SendMessage(HandleRef hRef, uint msg, IntPtr wParam, string lParam);

        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        private static extern IntPtr SendMessage(HandleRef hRef, int msg, int wParam, int lParam);

        public CommandLink()
        {
            // System flat style hands drawing to the native button, so the style bits added in
            // CreateParams decide how it looks.
            FlatStyle = FlatStyle.System;
            InitializeComponent();
        }

        protected override CreateParams CreateParams
        {
            get
            {
                CreateParams createParams = base.CreateParams;
                // OR keeps every style bit Windows Forms already set; these bits take effect only
                // when the handle is created.
                createParams.Style |= 14;
                return createParams;
            }
        }

        public Icon Icon
        {
            get
            {
                return commandIcon;
            }
            set
            {
                commandIcon = value;
                // A null icon sends a zero handle instead of reading Handle from null.
                IntPtr iconHandle = IntPtr.Zero;
                if (commandIcon != null)
                {
                    iconHandle = commandIcon.Handle;
                }
                SendMessage(new HandleRef(this, Handle), 247, 1, iconHandle.ToInt32());
            }
        }

        public string Note
        {
            get
            {
                return note;
            }
            set
            {
                note = value;
                // The field is stored before the native call, so the getter returns the new text
                // even though the message result is ignored.
                SendMessage(new HandleRef(this, Handle), 5641u, IntPtr.Zero, note);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the container that Dispose releases when disposing is true.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            base.ClientSize = new Size(800, 450);
        }
    }
}

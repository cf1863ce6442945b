namespace WorkloadModeller 
{
    using System;
    using System.Windows.Forms;
    using System.Runtime.CompilerServices;
    
    
    #pragma warning disable 1591
    
    public partial class frmUnitUtilisation : System.Windows.Forms.Form {
        
        /// <summary>
        /// Synchronized locks this form instance, so swapping a control and moving its handler
        /// happen as one step.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetRadioButton(RadioButton al) {
            // Detach from the old button first so it stops calling HandleSourceChanged once
            // replaced; null leaves nothing wired.
            if ((bmk != null)) {
                bmk.CheckedChanged -= new System.EventHandler(this.HandleSourceChanged);
            }
            bmk = al;
            if ((bmk != null)) {
                bmk.CheckedChanged += new System.EventHandler(this.HandleSourceChanged);
            }
        }
        
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal DateTimePicker GetDatePicker() {
            return this.bml;
        }
        
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetDatePicker(DateTimePicker al) {
            if ((bml != null)) {
                // The status updates only when focus leaves the picker, not on each value change.
                bml.Leave -= new System.EventHandler(this.UpdateSelectedDateStatus);
            }
            bml = al;
            if ((bml != null)) {
                bml.Leave += new System.EventHandler(this.UpdateSelectedDateStatus);
            }
        }
        
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal CheckBox GetCheckBox() {
            return this.bmm;
        }
        
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetCheckBox(CheckBox al) {
            // Detaching first means setting the same box twice never adds a second handler.
            if ((bmm != null)) {
                bmm.CheckedChanged -= new System.EventHandler(this.OnIncludeDatesChanged);
            }
            bmm = al;
            if ((bmm != null)) {
                bmm.CheckedChanged += new System.EventHandler(this.OnIncludeDatesChanged);
            }
        }
    }
}

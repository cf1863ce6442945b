/*
 * Wires three form controls to handlers: each setter detaches the handler from the control
 * currently stored, stores the new one, then attaches the handler, so swapping a control moves the
 * subscription instead of duplicating it.
 */
namespace WorkloadModeller 
{
    using System;
    using System.Windows.Forms;
    using System.Runtime.CompilerServices;
    
    
    #pragma warning disable 1591
    
    public partial class frmUnitUtilisation : System.Windows.Forms.Form {
        
        /// <summary>
        /// Synchronized locks on this form instance, serialising calls to all these accessors.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetRadioButton(RadioButton value) {
            if ((AllUnitsRadio != null)) {
                // Without this, a replaced radio button would keep raising HandleSourceChanged; a
                // null value leaves no handler attached.
                AllUnitsRadio.CheckedChanged -= new System.EventHandler(this.HandleSourceChanged);
            }
            AllUnitsRadio = value;
            if ((AllUnitsRadio != null)) {
                AllUnitsRadio.CheckedChanged += new System.EventHandler(this.HandleSourceChanged);
            }
        }
        
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal DateTimePicker GetDatePicker() {
            return this.DatePicker;
        }
        
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetDatePicker(DateTimePicker value) {
            if ((DatePicker != null)) {
                // Status updates when focus leaves the picker, not on each value change.
                DatePicker.Leave -= new System.EventHandler(this.UpdateSelectedDateStatus);
            }
            DatePicker = value;
            if ((DatePicker != null)) {
                DatePicker.Leave += new System.EventHandler(this.UpdateSelectedDateStatus);
            }
        }
        
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal CheckBox GetCheckBox() {
            return this.HeaderCheck;
        }
        
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal void SetCheckBox(CheckBox value) {
            if ((HeaderCheck != null)) {
                // Passing the same box again removes then re-adds the handler, leaving one
                // subscription.
                HeaderCheck.CheckedChanged -= new System.EventHandler(this.OnIncludeDatesChanged);
            }
            HeaderCheck = value;
            if ((HeaderCheck != null)) {
                HeaderCheck.CheckedChanged += new System.EventHandler(this.OnIncludeDatesChanged);
            }
        }
    }
}

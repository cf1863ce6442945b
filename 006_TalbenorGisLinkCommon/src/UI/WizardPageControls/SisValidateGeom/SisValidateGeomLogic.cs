/*
 * Validates overlay geometry in SIS. The constructor registers two property filters and a combined
 * filter under fixed names. ValidateItems scans one overlay with the combined filter into a named
 * list, selects those items and runs the reverse command on them.
 */
using Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom;
using Talbenor.SIS.GisLink.Library;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.SisValidateGeom
{
    public class SisValidateGeomLogic : ISisValidateGeomLogic
    {
        private IModeller Sis;

        public SisValidateGeomLogic(IModeller sis)
        {
            Sis = sis;
            CreateFilters();
        }

        private void CreateFilters()
        {
            // create the "clockwise property" filter
            Sis.CreatePropertyFilter("Talbenor.Validate.ClockwiseFilter", "_bClockwise&<>0");
            // create the "simple property" filter
            Sis.CreatePropertyFilter("Talbenor.Validate.SimpleFilter", "_bSimple&<>0");

            // now combine the two, this allows them to be used with the ScanOverlay
            Sis.CombineFilter("Talbenor.Validate.ValidateFilter", "Talbenor.Validate.ClockwiseFilter", "Talbenor.Validate.SimpleFilter", 1);
        }

        public List<string> GetOverlayNames()
        {
            return Talbenor.GisLink.Common.SisLogic.SisOverlay.GetOverlayNameList(Sis);
        }

        public int GetOverlaysNumber()
        {
            return Talbenor.GisLink.Common.SisLogic.SisOverlay.GetNumOverlays(Sis);
        }

        public int ValidateItems(int overlayIndex)
        {
            // Gets the number of items in the overlay that match the combined filter. When it is
            // zero, the current selection is left unchanged and no command is issued.
            int novalid = Sis.ScanOverlay("Talbenor.Validate.ValidateableList",
                                          overlayIndex, "Talbenor.Validate.ValidateFilter", ""
                );

            // are there any? then get them selected
            if (novalid > 0)
            {
                // Clearing the selection first means the reverse command acts only on the scanned
                // items.
                Sis.DeselectAll();
                Sis.SelectList("Talbenor.Validate.ValidateableList");
                // issue the reverse command
                Sis.DoCommand("AComReverse");
            }
            return novalid;
        }
    }
}

/*
 * Lists a SIS modeller's overlays by reading the overlay count and then each overlay's name by
 * index, returning the names in index order.
 */
using Talbenor.SIS.GisLink.Library;
using Talbenor.GisLink.Common.SisLogic;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.SisLogic
{
    public static class SisOverlay
    {
        public static List<string> GetOverlayNameList(IModeller Sis)
        {
            List<string> LayerNameList = new List<string>();

            // The count is read again on every pass of the loop.
            for (int i = 0; i < GetNumOverlays(Sis); i++)
            {
                string layerName = Sis.GetStr(5, i, "_name$");
                LayerNameList.Add(layerName);
            }
            return LayerNameList;
        }

        public static int GetNumOverlays(IModeller Sis)
        {
            return Sis.GetInt(4, 0, "_nOverlay&");
        }
    }
}

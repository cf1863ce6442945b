using System.Drawing;
using System.Resources;

namespace Talbenor.RoutesToSchool
{
    /// <summary>
    /// The add-in's images: the ribbon icons of the two commands and the copy button's bitmap,
    /// from Images.resx.
    /// </summary>
    internal static class Images
    {
        private static readonly ResourceManager resources = new ResourceManager(typeof(Images));

        /// <summary>The Single command's icon.</summary>
        public static Icon GetIconPrimary()
        {
            return (Icon)resources.GetObject("IconPrimary");
        }

        /// <summary>The Batch command's icon.</summary>
        public static Icon GetIconSecondary()
        {
            return (Icon)resources.GetObject("IconSecondary");
        }

        public static Bitmap GetBitmapResource()
        {
            return (Bitmap)resources.GetObject("BitmapResource");
        }
    }
}

/*
 * Holds two string values, NolObject and PickedOverlay, as plain get/set properties with no
 * checks; both stay null until they are assigned.
 */
namespace MeldaRen
{
    public class JsonShowUiResponse
    {
        private string nolObject;
        private string pickedOverlay;

        /// <summary>
        /// Initializes a new instance of the <see cref="JsonShowUiResponse">JsonShowUiResponse</see>
        /// class.
        /// </summary>
        public JsonShowUiResponse()
        {
        }
        
        public string NolObject
        {
            get { return nolObject; }
            set { nolObject = value; }
        }

        public string PickedOverlay
        {
            get { return pickedOverlay; }
            set { pickedOverlay = value; }
        }
    }
}

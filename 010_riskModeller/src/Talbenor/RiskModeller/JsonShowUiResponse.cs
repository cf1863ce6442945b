/*
 * Holds two strings, a NolObject and a PickedOverlay name, each kept in its own private field.
 * Nothing is validated, and both start as null until they are set.
 */
namespace Talbenor.RiskModeller
{
    public class JsonShowUiResponse
    {
        public JsonShowUiResponse()
        {
        }

        private string m_NolObject;
        private string m_PickedOverlay;

        public string NolObject
        {
            get
            {
                return m_NolObject;
            }
            set
            {
                m_NolObject = value;
            }
        }

        public string PickedOverlay
        {
            get
            {
                return m_PickedOverlay;
            }
            set
            {
                m_PickedOverlay = value;
            }
        }
    }
}

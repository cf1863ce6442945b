/*
 * Plain data holder for two string values, NolObject and PickedOverlay, each backed by a private
 * field that stays null until set.
 */
namespace WorkloadModeller
{
    public class JsonShowUiResponse
    {
        public JsonShowUiResponse()
        { }
        string m_NolObject;
        public string NolObject
        {
            get { return m_NolObject; }
            set { m_NolObject = value; }
        }
        string m_PickedOverlay;
        public string PickedOverlay
        {
            get { return m_PickedOverlay; }
            set { m_PickedOverlay = value; }
        }
    }
}

/*
 * Lists the kinds of risk map the add-in builds; loader maps each value to and from a display
 * label.
 */
using System.Web.Script.Serialization;
using System.Windows;
using System.Windows.Forms;
using GisLinkAddIn;
using Talbenor.SIS.GisLink.Library;


namespace riskModeller
{
    public enum RiskType
    {
        None,
        LifeRisk,
        AttributeRisk,
        QuantityRisk,
        LinkRelatedRisk,
        RouteCost,
        AttributeRiskPlus
    }
    
}

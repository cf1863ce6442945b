using System.Web.Script.Serialization;
using GisLinkWorkshop;
using System.Windows;
using System.Windows.Forms;
using GisLinkAddIn;
using Talbenor.SIS.GIS;
using Talbenor.SIS.GisLink.Library;
using CommonLibrary.FormsUtils;


namespace riskModeller
{
    /// <summary>
    /// Ordinal values follow declaration order, so add new members at the end.
    /// </summary>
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

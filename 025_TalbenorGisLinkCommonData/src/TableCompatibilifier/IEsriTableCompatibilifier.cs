/*
 * Declares a settable flag for using materialised views in Esri table compatibility.
 */
using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.GisLink.Common.Data.TableCompatibilifier
{
    public interface IEsriTableCompatibilifier
    {
        bool UseMaterialisedViews { get; set; }
    }
}

/*
 * Declares a settable flag for applying MasterMap styles in MapInfo table compatibility.
 */
using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.GisLink.Common.Data.TableCompatibilifier
{
    public interface IMapInfoTableCompatibilifier
    {
        bool UseMasterMapStyles { get; set; }
    }
}

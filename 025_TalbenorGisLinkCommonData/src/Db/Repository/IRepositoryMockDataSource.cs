/*
 * Exposes a settable dictionary of repository items keyed by string.
 */
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.Data.Db.Repository
{
    public interface IRepositoryMockDataSource<T> where T : IUniqueId
    {
        Dictionary<string, T> Items { get; set; }
    }
}

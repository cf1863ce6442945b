/*
 * Defines a string-keyed item contract and a generic repository of such items.
 */
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.Data.Db.Repository
{
    public interface IUniqueId
    {
        string Id { get; }
    }

    /// <summary>
    /// Items must expose Id, which GetById and RemoveById take as their key.
    /// </summary>
    public interface IRepository<T> where T : IUniqueId
    {
        void Insert(T createdItem);

        T GetById(string id);

        void Update(T updateItem);

        bool Remove(T deleteItem);

        bool RemoveById(string id);

        List<T> GetAll();

        T[] GetFirstN(int numberOfItems);
    }
}

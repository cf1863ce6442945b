/*
 * Holds DocX templates keyed by string id for retrieval, saving and removal.
 */
using Xceed.Words.NET;

namespace Talbenor.WML.FindIT.Templating
{
    public interface ITemplateCache
    {
        DocX Retrieve(string id);
        void Save(string id, DocX template);
        void Remove(string id);
    }
}

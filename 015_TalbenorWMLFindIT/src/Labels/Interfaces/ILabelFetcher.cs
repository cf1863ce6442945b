/*
 * Looks up label text by id, or with a caller-supplied default.
 */
namespace Talbenor.WML.FindIT.Labels.Interfaces
{
    public interface ILabelFetcher
    {
        string Get(string labelId);
        string GetOrDefault(string labelId, string defaultValue);
    }
}

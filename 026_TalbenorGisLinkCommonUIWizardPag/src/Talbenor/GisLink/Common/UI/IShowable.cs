/*
 * Single-method contract for an object that can be asked to display itself.
 */
namespace Talbenor.GisLink.Common.UI
{
    public interface IShowable
    {
        void Show();
    }
}

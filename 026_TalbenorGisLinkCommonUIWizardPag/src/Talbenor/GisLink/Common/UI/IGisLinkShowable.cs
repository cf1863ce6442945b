/*
 * Defines one contract: a type that can be shown through a parameterless Show call.
 */
namespace Talbenor.GisLink.Common.UI
{
    public interface IGisLinkShowable
    {
        void Show();
    }
}

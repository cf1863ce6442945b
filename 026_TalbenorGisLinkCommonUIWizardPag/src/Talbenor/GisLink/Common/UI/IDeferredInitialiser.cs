/*
 * Single-method contract for setting an object's initial state in a call separate from
 * construction.
 */
namespace Talbenor.GisLink.Common.UI
{
    public interface IDeferredInitialiser
    {
        void SetInitialState();
    }
}

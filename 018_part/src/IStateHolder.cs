/*
 * Declares a contract for holders of a resettable, queryable current value.
 */
using Talbenor.WorkloadModeller.Utilities;

internal interface IStateHolder
{
    bool HasValue();

    object GetCurrentValue();

    void Reset();
}

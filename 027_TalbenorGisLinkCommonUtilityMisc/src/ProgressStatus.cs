namespace Talbenor.GisLink.Common.Utility.Misc
{
    /// <summary>
    /// The state of a long-running piece of work. The callers name the same three states in
    /// several vocabularies, so each state has aliases of equal value.
    /// </summary>
    public enum ProgressStatus
    {
        NotStarted = 0,

        Beginning = 1,
        InProgress = Beginning,
        ProgressInProgress = Beginning,
        ONGOING = Beginning,

        Failed = 2,
        Failure = Failed,
        ProgressFailure = Failed,
        ERROR = Failed,

        Succeeded = 3,
        Completed = Succeeded,
        Finished = Succeeded,
        ProgressSuccess = Succeeded,
        COMPLETE = Succeeded
    }
}

using Talbenor.Applications.Licensing;
using Xunit;

public class SentinelTests
{
    [Fact] // As 009 and 001 ask for their feature
    public void FeatureRequestIsRefused()
    {
        var sentinel = new Sentinel();
        // The client starts, so the refusal is the licence server's answer.
        Assert.True(sentinel.AllowRemoteSession(true));
        Assert.False(sentinel.Request("postgisarchivemanager"));
    }
}

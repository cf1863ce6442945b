using System.Collections.Generic;
using System.Dynamic;
using Talbenor.Applications.Utilities;
using Xunit;

public class LicenceTests
{
    /// <summary>The engine's side of the check, answering as an engine that holds no licence.</summary>
    class RefusingEngine : DynamicObject
    {
        public readonly List<string> Calls = new List<string>();

        public override bool TryInvokeMember(InvokeMemberBinder binder, object[] args, out object result)
        {
            Calls.Add(string.Join("|", args));
            result = false;
            return true;
        }
    }

    [Fact]
    public void CheckForIsRefusedByTheEngine()
    {
        var engine = new RefusingEngine();
        Assert.False(Licence.CheckFor(engine, "Routing"));
        // One setting, then the one check for the suffix: no second try without the variable.
        Assert.Equal(2, engine.Calls.Count);
        Assert.StartsWith("Routing|", engine.Calls[1]);
    }
}

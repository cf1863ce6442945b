/*
 * Round-trips a connection string through StringProtection under the current-user scope: the saved
 * Base64 text must not hold the password, must decode back to the original, and malformed input
 * must raise FormatException.
 */
using System;
using System.Security.Cryptography;
using Talbenor.GisLink.Common.Utility.Misc;
using Xunit;

public class StringProtectionTests
{
    [Fact]
    public void ProtectedConnectionStringReadsBack()
    {
        var protection = new StringProtection();
        const string connection = "Data Source=srv;User ID=owner;Password=s3cret";
        var saved = protection.StringToBase64(connection, DataProtectionScope.CurrentUser);
        Assert.DoesNotContain("s3cret", saved);
        Assert.Equal(connection, protection.Base64ToString(saved, DataProtectionScope.CurrentUser));
        Assert.Throws<FormatException>(() => protection.Base64ToString("not base64!", DataProtectionScope.CurrentUser));
    }
}

/*
 * Checks the license code when no usable key is given. SKeyReader must report twelve options, none
 * active, and a DateTime.MinValue expiration for null, empty, malformed or wrong keys.
 * LicenseModule must store loaded keys as given without unlocking Modbus or DCIEM, and must refuse
 * an invalid key with KeyInvalid and store nothing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using LicenseLibrary;
using Xunit;

public class KeyReaderTests
{
    [Theory]
    [InlineData(null)]
    [InlineData("")]
    [InlineData("not a key!")]
    [InlineData("AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA")]
    public void EmptyMalformedOrWrongKeyLeavesEveryOptionLockedAndNoExpiration(string key)
    {
        var reader = new SKeyReader(key);
        var options = new List<LicenseOption>();
        reader.GetLicenseOptions(ref options);

        Assert.Equal(12, options.Count);
        Assert.All(options, o => Assert.False(o.OptionActive));
        Assert.Equal(DateTime.MinValue, reader.Expiration);
    }

    [Fact]
    public void StoredKeysAreKeptAsGivenButUnlockNothing()
    {
        LicenseModule.LM_LoadLicenses(new[] { "KEYONE", "KEYTWO" });

        Assert.Equal(new[] { "KEYONE", "KEYTWO" }, LicenseModule.LM_StoredLicenses.Select(l => l.SerialKey));
        Assert.False(LicenseModule.LM_Unlocked_Modbus);
        Assert.False(LicenseModule.LM_Unlocked_DCIEM);
    }

    [Fact]
    public void AnInvalidKeyIsRefusedAndNotStored()
    {
        // LicenseModule is used through static members, so the stored list is set empty first and
        // Assert.Empty then tests only the refused key.
        LicenseModule.LM_LoadLicenses(new string[0]);

        Assert.Equal(LicenseResult.KeyInvalid, LicenseModule.LM_AddLicense("ABCDEFGHIJKLMNOPQRSTUVWXYZ234567ABCDEFGH"));
        Assert.Empty(LicenseModule.LM_StoredLicenses);
    }
}

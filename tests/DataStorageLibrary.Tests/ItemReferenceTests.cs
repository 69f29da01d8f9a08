/*
 * Checks that an ItemReference, read through ISavable, returns ID and RefName unchanged, including
 * surrounding spaces and non-GUID text.
 */
using DataStorageLibrary;
using Xunit;

public class ItemReferenceTests
{
    [Fact]
    public void AnyKeyFormatIsKeptAsGivenThroughTheSavableInterface()
    {
        ISavable r = new ItemReference { ID = " not-a-guid/42 ", RefName = "n" };
        Assert.Equal(" not-a-guid/42 ", r.ID);
        Assert.Equal("n", r.RefName);
    }
}

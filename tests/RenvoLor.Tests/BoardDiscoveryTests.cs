/*
 * Runs with no Sensoray board attached. GetDevices must return an empty, non-null list for both
 * board types, and an S2263 Sensoray object must return -1 from both Open and GetFirmwareVersion.
 */
using RenvoLor;
using Xunit;

public class BoardDiscoveryTests
{
    [Theory]
    [InlineData(SensorayDet.BoardType.S2253)]
    [InlineData(SensorayDet.BoardType.S2263)]
    public void NoBoardAttachedGivesAnEmptyDeviceList(SensorayDet.BoardType type)
    {
        var devices = SensorayDet.GetDevices(type);

        Assert.NotNull(devices);
        Assert.Empty(devices);
    }

    [Fact]
    public void AnS2263ThatIsNotAttachedFailsToOpenAndReportsNoFirmware()
    {
        using (var board = new Sensoray(Sensoray.BoardType.S2263, 0))
        {
            int version = 0;
            Assert.Equal(-1, board.Open());
            Assert.Equal(-1, board.GetFirmwareVersion(ref version));
        }
    }
}

/*
 * Checks the Linux DriveInfo against /proc/self/mounts: the entry for / must carry the same device
 * and file system type, be available, and count as a Disk exactly when /sys/class/block names its
 * device. Dispose must null the array and may be called twice.
 */
using System.IO;
using System.Linq;
using Xunit;

namespace Dorsarix.Tests
{
    public class DriveInfoTests
    {
        [Fact]
        public void ListsTheRootFileSystemWithItsDeviceAndType()
        {
            // Fields are device, mount point and type. The last entry for / is taken because a
            // later mount over / hides the earlier ones.
            string[] root = File.ReadAllLines("/proc/self/mounts").Select(l => l.Split(' ')).Last(f => f[1] == "/");

            using (var driveInfo = new DriveInfo())
            {
                // DriveLetter is expected to hold the mount point here.
                DriveInfo.DriveInformation drive = driveInfo.DriveInformationArray.Last(d => d.DriveLetter == "/");
                Assert.Equal(root[0], drive.DOSDeviceName);
                Assert.Equal(root[2], drive.FileSystemName);
                Assert.True(drive.IsMediaAvailable);
                Assert.Equal(Directory.Exists("/sys/class/block/" + Path.GetFileName(root[0])),
                    drive.DeviceType == DriveInfo.DeviceType.Disk);
            }
        }

        [Fact]
        public void DisposeLeavesTheArrayEmptyAndMayBeRepeated()
        {
            var driveInfo = new DriveInfo();
            Assert.NotEmpty(driveInfo.DriveInformationArray);
            driveInfo.Dispose();
            Assert.Null(driveInfo.DriveInformationArray);
            driveInfo.Dispose();
        }
    }
}

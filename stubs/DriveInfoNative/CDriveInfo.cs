// Stand-in for the native CDriveInfo of 002_Dorsarix, whose Windows volume, SetupAPI and storage
// queries can't run here: it reads this machine's drives from /proc/self/mounts and /sys/class/block.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using DriveInfo = Dorsarix.DriveInfo;

internal unsafe struct CDriveInfo
{
    private IntPtr m_drives;

    public static CDriveInfo* New()
    {
        CDriveInfo* driveInfo = (CDriveInfo*)Marshal.AllocHGlobal(sizeof(CDriveInfo));
        driveInfo->m_drives = GCHandle.ToIntPtr(GCHandle.Alloc(ReadDrives()));
        return driveInfo;
    }

    public DriveInfo.DriveInformation[] DriveInformationArray => (DriveInfo.DriveInformation[])GCHandle.FromIntPtr(m_drives).Target;

    public void Release() => GCHandle.FromIntPtr(m_drives).Free();

    /// <summary>One drive per mount outside the kernel's /proc, /sys and /dev trees.</summary>
    private static DriveInfo.DriveInformation[] ReadDrives()
    {
        var drives = new List<DriveInfo.DriveInformation>();
        foreach (string line in File.ReadAllLines("/proc/self/mounts"))
        {
            string[] f = line.Split(' ').Select(s => Regex.Replace(s, @"\\([0-7]{3})", m => ((char)Convert.ToInt32(m.Groups[1].Value, 8)).ToString())).ToArray();
            if (Regex.IsMatch(f[1], "^/(proc|sys|dev)(/|$)")) continue;
            bool readOnly = f[3].Split(',').Contains("ro");
            var drive = new DriveInfo.DriveInformation
            {
                DriveLetter = f[1],
                DOSDeviceName = f[0],
                FileSystemName = f[2],
                FileSystemFlags = readOnly ? DriveInfo.FileSystemFeature.ReadOnlyVolume : 0,
                Characteristics = DriveInfo.Characteristics.DeviceIsMounted,
                DeviceType = DriveInfo.DeviceType.Unknown,
                IsMediaAvailable = true,
            };
            string block = "/sys/class/block/" + Path.GetFileName(f[0]);
            if (f[0].StartsWith("/dev/") && Directory.Exists(block))
                ReadBlockDevice(drive, block);
            else
                drive.Characteristics |= DriveInfo.Characteristics.VirtualVolume;
            drives.Add(drive);
        }
        return drives.ToArray();
    }

    private static void ReadBlockDevice(DriveInfo.DriveInformation drive, string block)
    {
        string path = RealPath(block);
        // A partition's disk is the folder above it; the disk holds the removable flag and the device data.
        string disk = File.Exists(path + "/partition") ? Path.GetDirectoryName(path) : path;
        drive.DevicePath = path;
        drive.PartitionNumber = int.TryParse(Read(path + "/partition"), out int partition) ? partition : 0;
        drive.DeviceType = Path.GetFileName(disk).StartsWith("sr") ? DriveInfo.DeviceType.CdRom : DriveInfo.DeviceType.Disk;
        drive.IsRemoveable = Read(disk + "/removable") == "1";
        if (drive.IsRemoveable) drive.Characteristics |= DriveInfo.Characteristics.RemoveableMedia;
        if (Read(path + "/ro") == "1") drive.Characteristics |= DriveInfo.Characteristics.ReadOnlyDevice;
        drive.BusType = path.Contains("/usb") ? DriveInfo.BusType.Usb
            : path.Contains("/ata") ? DriveInfo.BusType.Ata
            : path.Contains("/mmc") ? DriveInfo.BusType.Mmc
            : path.Contains("/virtual/block/loop") ? DriveInfo.BusType.FileBackedVirtual
            : path.Contains("/virtio") || path.Contains("/virtual/") ? DriveInfo.BusType.Virtual
            : path.Contains("/host") ? DriveInfo.BusType.Scsi
            : DriveInfo.BusType.Unknown;
        drive.VendorId = Read(disk + "/device/vendor");
        drive.ProductId = Read(disk + "/device/model");
        drive.ProductRevision = Read(disk + "/device/rev");
        drive.SerialNumber = Read(disk + "/device/serial") ?? Read(disk + "/serial");
        string modalias = Read(disk + "/device/modalias");
        drive.HardwareIDs = modalias != null ? new[] { modalias } : null;
        for (string usb = disk; usb != null && usb.Length > "/sys/devices".Length; usb = Path.GetDirectoryName(usb))
        {
            if (!File.Exists(usb + "/idVendor")) continue;
            drive.Vid = Read(usb + "/idVendor");
            drive.Pid = Read(usb + "/idProduct");
            break;
        }
        if (Directory.Exists("/dev/disk/by-label"))
            drive.VolumeName = Directory.GetFiles("/dev/disk/by-label").Where(l => RealPath(l) == drive.DOSDeviceName)
                .Select(l => Regex.Unescape(Path.GetFileName(l))).FirstOrDefault();
    }

    private static string Read(string file)
    {
        if (!File.Exists(file)) return null;
        string text = File.ReadAllText(file).Trim();
        return text == "" ? null : text;
    }

    [DllImport("libc", EntryPoint = "realpath")]
    private static extern IntPtr realpath(string path, StringBuilder resolvedPath);

    private static string RealPath(string path)
    {
        var resolvedPath = new StringBuilder(4096);
        return realpath(path, resolvedPath) != IntPtr.Zero ? resolvedPath.ToString() : path;
    }
}

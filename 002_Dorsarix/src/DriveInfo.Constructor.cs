namespace Dorsarix
{
    public partial class DriveInfo
    {
        /// <summary>Reads the machine's drives into DriveInformationArray.</summary>
        public unsafe DriveInfo()
        {
            m_driveInfo = CDriveInfo.New();
            DriveInformationArray = m_driveInfo->DriveInformationArray;
        }
    }
}

using System;

namespace Dorsarix.FrontEnd
{
    /// <summary>
    /// An item as the wizard lists it: from the repository, or installed (OldVersion is the
    /// installed version, FileName the installed file, Folder the folder it goes to).
    /// </summary>
    public class RepoNode
    {
        public string Id, Name, FileName, Folder, Version, OldVersion, Author, Category, Description;

        public RepoNode(string id, string name, string fileName, string folder, string version, string author, string category, string description)
        {
            Id = id;
            Name = name;
            FileName = fileName;
            Folder = folder;
            Version = version;
            Author = author;
            Category = category;
            Description = description;
        }
    }

    /// <summary>
    /// One download entry of the repository list.
    /// </summary>
    public class RepoDownloadNode
    {
        public string Id, Name, Version, Author, Category, Description, Url, Folder, Parent;
        public object Tag;

        public RepoDownloadNode Clone()
        {
            return (RepoDownloadNode)MemberwiseClone();
        }
    }

    /// <summary>
    /// One file to download: from Url into DestinationFolder as FileName, then unpacked into
    /// ExtractionFolder when that is set.
    /// </summary>
    public class DownloadFileNode
    {
        public string Url, FileName, Category, DestinationFolder, ExtractionFolder, Folder;
        public bool NeedsPostProcessing;
        public object Tag;
    }

    /// <summary>
    /// A download in progress; frmDownload runs the downloads, so there is nothing to release.
    /// </summary>
    public class DownloadFile : IDisposable
    {
        public void Dispose()
        {
        }
    }

    public class DownloadStatusChangedEventArgs : EventArgs
    {
        public string Message;
        public bool IsError;

        public DownloadStatusChangedEventArgs(string message, bool isError)
        {
            Message = message;
            IsError = isError;
        }
    }
}

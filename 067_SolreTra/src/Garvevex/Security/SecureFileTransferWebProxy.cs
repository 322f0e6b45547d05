using SolreTra.Garvevex.FileManagement;
using SolreTra.Garvevex.WebServices;
using SolreTra.Garvevex.WebServices.Interfaces;
using SolreTra.GarvevexIII.Security;
using static SolreTra.Garvevex.FileManagement.FileTransfer;

namespace SolreTra.Garvevex.Security
{
	/// <summary>
	/// Proxy for the FileTransferwWeb web reference proxy which adds a secure header.
	/// </summary>
	/// <remarks>Although this class is sealed, if you change the public behaviors the interface will need to change.</remarks>
	public sealed class SecureFileTransferWebProxy : SecureWebServiceProtocol, IDeviceFileServiceProxy
	{
		private FileTransferWeb FileTransfer => (FileTransferWeb)proxyClass;

		/// <summary>
		/// Default Constructor.
		/// </summary>
		public SecureFileTransferWebProxy() : this(string.Empty)
		{ }

		/// <summary>
		/// Creates a new instance of a Garvevex File Transfer Web Proxy.
		/// </summary>
		/// <param name="hostName">The host name to connect to.</param>
		public SecureFileTransferWebProxy(string hostName) : base(new FileTransferWeb(hostName))
        {
			Hostname = hostName;
		}

		/// <summary>
		/// Creates a new instance of a Garvevex File Transfer Web Proxy.
		/// </summary>
		/// <param name="hostName">The host name to connect to.</param>
		/// <param name="timeout">The timeout value.</param>
		public SecureFileTransferWebProxy(string hostName, int timeout) : base(new FileTransferWeb(hostName))
		{
			Hostname = hostName;
			Timeout = timeout;
		}

		/// <summary>
		/// Creates a new instance of a Garvevex File Transfer Web Proxy.
		/// </summary>
		/// <param name="hostName">The host name to connect to.</param>
		/// <param name="port">The port number to connect to.</param>
		/// <param name="timeout">The timeout value.</param>
		public SecureFileTransferWebProxy(string hostName, int port, int timeout) : base(new FileTransferWeb(hostName))
        {
			Hostname = hostName;
			Port = port;
			if (timeout > 0)
			{
				Timeout = timeout;
			}
		}

		/// <summary>
		/// Creates the proxy object (connects to the server) if it wasn't already created.
		/// </summary>
		public void Open()
		{
			if (proxyClass == null)
			{
				proxyClass = new FileTransferWeb(Hostname);
			}
		}

		/// <summary>
		/// Closes the proxy object (disconnects from the server).
		/// </summary>
		public void Close()
		{
			Dispose();
			proxyClass = null;
		}

		/// <summary>
		/// Adds a piece to a file (moves the current file to a temp name, creates the new
		/// file at the original name putting the piece at the start of the file, then copies
		/// the original file to the new file just after the file piece).
		/// </summary>
		/// <param name="reference">The reference to the device that will be contacted.</param>
		/// <param name="filePath">Where to store the file (plus the name of the file).</param>
		/// <param name="pieceNum">The piece number (goes the the end of the current file).</param>
		/// <param name="fileData">The file piece to add (32K or less is suggested).</param>
		/// <param name="sessionID">The active file transfer session identifier.</param>
		public void PostFile(string reference, string filePath, int pieceNum, string fileData, string sessionID)
		{
			AddSoapHeader();
			FileTransfer.PostFile(reference, filePath, pieceNum, fileData, sessionID);
		}

		/// <summary>
		/// Adds a piece to a downloaded package file (same as PostFile here, but used in
		/// some implementations).
		/// </summary>
		/// <param name="reference">The reference to the device that will be contacted.</param>
		/// <param name="packageType">The package file type.</param>
		/// <param name="pieceNum">The piece number (goes the the end of the current file).</param>
		/// <param name="fileData">The file piece to add (32K or less is suggested).</param>
		/// <param name="sessionID">The active file transfer session identifier.</param>
		public void PostPackage(string reference, int packageType, int pieceNum, string fileData, string sessionID)
		{
			AddSoapHeader();
			FileTransfer.PostPackage(reference, packageType, pieceNum, fileData, sessionID);
		}

		/// <summary>
		/// Gets a piece of the given file.
		/// </summary>
		/// <param name="reference">The reference to the device that will be contacted.</param>
		/// <param name="filePath">The file name to get the piece from.</param>
		/// <param name="pieceNum">The piece number to retrieve.</param>
		/// <param name="sessionID">The active file transfer session identifier.</param>
		/// <returns>The file piece.</returns>
		public string GetFile(string reference, string filePath, int pieceNum, string sessionID)
		{
			AddSoapHeader();
			return FileTransfer.GetFile(reference, filePath, pieceNum, sessionID);
		}

		/// <summary>
		/// Finds out information about a file.
		/// </summary>
		/// <param name="reference">The reference to the device that will be contacted.</param>
		/// <param name="filePath">The name of the file to get information about.</param>
		/// <returns></returns>
		public JALBERIOFileInfo GetFileInfo(string reference, string filePath)
		{
			AddSoapHeader();
			return FileTransfer.GetFileInfo(reference, filePath);
		}

		/// <summary>
		/// Finds out information about a file.
		/// </summary>
		/// <param name="reference">The reference to the device that will be contacted.</param>
		/// <param name="filePath">The name of the file to get information about.</param>
		/// <param name="sessionID">The active file transfer session identifier.</param>
		/// <returns></returns>
		public JALBERIOFileInfo GetFileInfoAndPieces(string reference, string filePath, string sessionID)
		{
			AddSoapHeader();
			return FileTransfer.GetFileInfoAndPieces(reference, filePath, sessionID);
		}

		/// <summary>
		/// Changes the information filled out within a JALBERIOFileInfo structure on an existing file.  Current only
		/// the CreationDate and CreationTime fields are allowed to be changed.
		/// </summary>
		/// <param name="reference">The reference to the device that will be contacted.</param>
		/// <param name="newFileInfo">The new file information, including the file to update's name.</param>
		public void SetFileInfo(string reference, JALBERIOFileInfo newFileInfo)
		{
			AddSoapHeader();
			FileTransfer.SetFileInfo(reference, newFileInfo);
		}

		/// <summary>
		/// Deletes a temporary read or write file if it still exists, allowing another operation to
		/// be done on the same file.  If doing a write and deleteOriginal is false, rename the original
		/// file to originalfilename.bak.  Since POST and GET file only take the file name without the direction
		/// extension that FileTransferWeb will affix, this needs to be called after FinalizeFile if the caller
		/// really still wants the original to exist (renamed to a *.bak).
		/// </summary>
		/// <param name="reference">The reference to the device that will be contacted.</param>
		/// <param name="filePath">The file directory with the name of the temp file to delete.</param>
		/// <param name="forWriting">Whether we are done writing the temp file or done reading the temp file.</param>
		/// <param name="deleteOriginal">When forWriting is false, also delete the original file.</param>
		/// <param name="sessionID">The active file transfer session identifier.</param>
		public void DoneWithTempFile(string reference, string filePath, bool forWriting, bool deleteOriginal, string sessionID)
		{
			AddSoapHeader();
			FileTransfer.DoneWithTempFile(reference, filePath, forWriting, deleteOriginal, sessionID);
		}

		/// <summary>
		/// Passes the request to FileTransferWeb.FinalizeFile.
		/// </summary>
		/// <param name="reference">The reference to the device that will be contacted.</param>
		/// <param name="filePath">The file path of the file to finalize.</param>
		/// <param name="sessionID">The active file transfer session identifier.</param>
		public void FinalizeFile(string reference, string filePath, string sessionID)
		{
			AddSoapHeader();
			FileTransfer.FinalizeFile(reference, filePath, sessionID);
		}

		/// <summary>
		/// Passes the request to FileTransferWeb.FinalizePackage.
		/// </summary>
		/// <param name="reference">The reference to the device that will be contacted.</param>
		/// <param name="packageType">The type of file to for which to finalize the download.</param>
		/// <param name="sessionID">The active file transfer session identifier.</param>
		public void FinalizePackage(string reference, int packageType, string sessionID)
		{
			AddSoapHeader();
			FileTransfer.FinalizePackage(reference, packageType, sessionID);
		}

		/// <summary>
		/// Creates a directory if it doesn't already exist.
		/// </summary>
		/// <param name="reference">The reference to the device that will be contacted.</param>
		/// <param name="dirPath">The name of the directory to be created.  May be full path to the directory to be created?</param>
		public void CreateDir(string reference, string dirPath)
		{
			AddSoapHeader();
			FileTransfer.CreateDir(reference, dirPath);
		}

		/// <summary>
		/// Renames a file or directory, or moves a file from one directory to another if bCopy is false.
		/// </summary>
		/// <param name="reference">The reference to the device that will be contacted.</param>
		/// <param name="pathWithName">The full path with name of the file or directory to rename or copy.</param>
		/// <param name="newName">The new full path to which to rename or copy the file or directory.</param>
		/// <param name="bCopy">True if we just should copy the file.</param>
		public void RenameFile(string reference, string pathWithName, string newName, bool bCopy)
		{
			AddSoapHeader();
			FileTransfer.RenameFile(reference, pathWithName, newName, bCopy);
		}

		/// <summary>
		/// Deletes a file.
		/// </summary>
		/// <param name="reference">The reference to the device that will be contacted.</param>
		/// <param name="pathWithName">The full path and name of the file to delete.</param>
		public void DeleteFile(string reference, string pathWithName)
		{
			AddSoapHeader();
			FileTransfer.DeleteFile(reference, pathWithName);
		}

		/// <summary>
		/// Zips all the files in a directory.
		/// </summary>
		/// <param name="reference">The reference to the device that will be contacted.</param>
		/// <param name="zipFileName">The zip file to create.</param> 
		/// <param name="basePath">The full base path to zip up all files for.</param>
		public void Zip(string reference, string zipFileName, string basePath)
		{
			AddSoapHeader();
			FileTransfer.Zip(reference, zipFileName, basePath);
		}

		/// <summary>
		/// Unzips all the files from the zip file to the base dir, creating the base dir if
		/// it isn't already there.
		/// </summary>
		/// <param name="reference">The reference to the device that will be contacted.</param>
		/// <param name="zipFileName">The name of the zip file from which to unzip all files.</param>
		/// <param name="basePath">The directory where the zip file should be unpacked.</param>
		/// <param name="emptyBasePathFirst">Empty out the base path before unzipping.</param>
		/// <param name="deleteZipWhenDone">Delete the zip file after the unzip finishes.</param>
		public void Unzip(string reference, string zipFileName, string basePath, bool emptyBasePathFirst, bool deleteZipWhenDone)
		{
			AddSoapHeader();
			FileTransfer.Unzip(reference, zipFileName, basePath, emptyBasePathFirst, deleteZipWhenDone);
		}

		/// <summary>
		/// Unzips all the files from the previously downloaded package zip file.
		/// </summary>
		/// <param name="reference">The reference to the device that will be contacted.</param>
		/// <param name="packageType">The file type to unzip.</param>
		public void UnzipPackage(string reference, int packageType)
		{
			AddSoapHeader();
			FileTransfer.UnzipPackage(reference, packageType);
		}
	}
}

using System;
using System.IO;
using System.Text;
using System.Security.Cryptography;
using System.Collections;
using ICSharpCode.SharpZipLib.Zip;
using ICSharpCode.SharpZipLib.Checksum; 

namespace SolreTra.Garvevex.FileManagement
{
    public class FileTransfer
    {
        private static readonly string  DirectorySeparator = System.IO.Path.DirectorySeparatorChar.ToString();

		public FileTransfer()
		{
			string [] sTempPieces = new string[2];
            sTempPath = sDefTempPath;
            lTempFileTimeout = lDefTempFileTimeout;
            iMaxFiles = iDefMaxFiles;
            pieceSize = defaultPieceSize;
            hAliases.Clear();
            sStartingPath = System.Configuration.ConfigurationSettings.AppSettings["FileTransfer.AliasFilePath"];
			
            string sTemporaryAppSettings = System.Configuration.ConfigurationSettings.AppSettings["FileTransfer.TempPath"];
            if (!string.IsNullOrEmpty(sTemporaryAppSettings))
            {
                sTempPath = sTemporaryAppSettings;
            }

            sTemporaryAppSettings = System.Configuration.ConfigurationSettings.AppSettings["FileTransfer.TempFileTimeout"];
            if (!string.IsNullOrEmpty(sTemporaryAppSettings))
            {
                lTempFileTimeout = Convert.ToInt64(sTemporaryAppSettings);
            }

            sTemporaryAppSettings = System.Configuration.ConfigurationSettings.AppSettings["FileTransfer.MaxTempFiles"];
            if (!string.IsNullOrEmpty(sTemporaryAppSettings))
            {
                iMaxFiles = Convert.ToInt32(sTemporaryAppSettings);
            }

            sTemporaryAppSettings = System.Configuration.ConfigurationSettings.AppSettings["FileTransfer.PieceSizeInChars"];
            if (!string.IsNullOrEmpty(sTemporaryAppSettings))
            {
                pieceSize = Convert.ToInt32(sTemporaryAppSettings);
            }

            sTemporaryAppSettings = System.Configuration.ConfigurationSettings.AppSettings["FileTransfer.AliasFilePath"];
            if (!String.IsNullOrEmpty(sTemporaryAppSettings))
            {
                sConfigPath = sTemporaryAppSettings;
            }
            else
            {
                /*
                    VISTA - C:\ProgramData\SolreTra\GarvevexIII\FileTransfer\JALBERIOFileTransfer.options
                    XP    - C:\Documents and Settings\All Users\Application Data\SolreTra\GarvevexIII\FileTransfer\JALBERIOFileTransfer.options
                */

                sConfigPath = GetEnvironmentVariable("ALLUSERSPROFILE") +
                              System.IO.Path.DirectorySeparatorChar +
                              "Application Data" +
                              System.IO.Path.DirectorySeparatorChar +
                              "SolreTra" +
                              System.IO.Path.DirectorySeparatorChar +
                              "GarvevexIII" +
                              System.IO.Path.DirectorySeparatorChar +
                              "FileTransfer"; 
            }

            CheckOrCreateDir(sConfigPath, true);

            sConfigPath = sConfigPath + System.IO.Path.DirectorySeparatorChar + "JALBERIOFileTransfer.options";


			if (File.Exists(sConfigPath))
			{
				using (StreamReader sr = new StreamReader(File.OpenRead(sConfigPath)))
				{
					string sTemp = sr.ReadLine();

					while (sTemp != null)
					{
						sTemp = sTemp.Trim();
						sTempPieces = sTemp.Split('=');

						//For size check, allow the option that there's no space between
						// key and =
						sTempPieces[0] = sTempPieces[0].Trim();
						
						if (sTempPieces.Length >= 2)
						{
							if (sTemp[0] != '#')
							{
								sTempPieces[1] = sTempPieces[1].Trim();
								hAliases.Add(sTempPieces[0], sTempPieces[1]);
							}
						}

						sTemp = sr.ReadLine();
					}

					//Do this after we know where the fileConfig file is since 
					// it's possible that there is an alternate path for the 
					// temp files.
					if (sTempPath[sTempPath.Length - 1] == System.IO.Path.DirectorySeparatorChar)
					{
						sTempPath = sTempPath.Substring(0, sTempPath.Length - 1);
					}
                    CheckOrCreateDir(sTempPath, true);
				}
			}
		}

		private string GetEnvironmentVariable(string envVar)
		{
			return(System.Environment.GetEnvironmentVariable(envVar));
		}
        
        //Returns all the file information used by the FileTransferService.DataExchange methods
        public JALBERIOFileInfo ReadFileInfo(string sFilePath)
        {
            JALBERIOFileInfo jcifiReturn = new JALBERIOFileInfo();
            
            //Need to take out our aliases before getting info from the filesystem about the file.
            sFilePath = ReplaceAliases(sFilePath);
            FileInfo fiInfo = new FileInfo(sFilePath);

            if (fiInfo.Exists)
            {
                FileAttributes attributes = fiInfo.Attributes;
                bool bArchive; 
                bool bReadonly;
                bool bHidden;
                bool bSystem;
                DateTime dtModifiedDate;

                dtModifiedDate = System.IO.File.GetLastWriteTime(sFilePath);

                jcifiReturn.iPieces = 0;

                bArchive = ((attributes & FileAttributes.Archive) == FileAttributes.Archive);
                bReadonly = ((attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly);
                bHidden = ((attributes & FileAttributes.Hidden) == FileAttributes.Hidden);
                bSystem = ((attributes & FileAttributes.System) == FileAttributes.System);

                jcifiReturn.sFullPath = sFilePath;
                jcifiReturn.dtModifiedDate = dtModifiedDate;
                jcifiReturn.bArchive = bArchive;
                jcifiReturn.bReadonly = bReadonly;
                jcifiReturn.bHidden = bHidden;
                jcifiReturn.bSystem = bSystem;
            }
            else
            {
                throw new FileNotFoundException(sFilePath);
            }
                
            return(jcifiReturn);

        }

        public JALBERIOFileInfo ReadFileInfo(string sFilePath, bool bPrepAndIncludePieceCount, string sSessionID)
        {
            JALBERIOFileInfo jcifiReturn = new JALBERIOFileInfo();
            
            try
            {
                jcifiReturn = ReadFileInfo(sFilePath);
            }
            catch (Exception e)
            {
                throw new Exception("", e);
            }

            if (bPrepAndIncludePieceCount)
            {
                StreamReader prepFileContents = null;
                bool bRes = true;
                
                try
                {
                    string sTempPath = GetTempFilePath(sFilePath, false, sSessionID, false);
                    FileInfo temporaryFileInfo = new FileInfo(sTempPath);

                    if (temporaryFileInfo.Exists)
                    {
                        bRes = false;
                        prepFileContents = new StreamReader(sTempPath);
                        long prefixSize = 0;
                        String szBuffer = "";
                        
                        //Find length of line one
                        szBuffer = prepFileContents.ReadLine();
                        prefixSize += szBuffer.Length + Environment.NewLine.Length;

                        //Find length of line two
                        szBuffer = prepFileContents.ReadLine();
                        prefixSize += szBuffer.Length + Environment.NewLine.Length;

                        //Find length of line three
                        szBuffer = prepFileContents.ReadLine();
                        prefixSize += szBuffer.Length + Environment.NewLine.Length;

                        //Find length of line four
                        szBuffer = prepFileContents.ReadLine();
                        prefixSize += szBuffer.Length + Environment.NewLine.Length;

                        prepFileContents.DiscardBufferedData();
                        prepFileContents.Close();
                        bRes = true;

                        jcifiReturn.iPieces = (temporaryFileInfo.Length - prefixSize) / iPieceSizeInChars;

                        if (jcifiReturn.iPieces * iPieceSizeInChars < (temporaryFileInfo.Length - prefixSize))
                        {
                            jcifiReturn.iPieces++;
                        }
                    }
                    else
                    {
                        throw new FileNotFoundException(sTempPath);
                    }
                }
                finally
                {
                    if (!bRes)
                    {
                        prepFileContents.DiscardBufferedData();
                        prepFileContents.Close();
                    }
                }
            }
                
            return(jcifiReturn);
        }

        public void WriteFileInfo(JALBERIOFileInfo jcifiNewFileSettings)
        {
            jcifiNewFileSettings.sFullPath = ReplaceAliases(jcifiNewFileSettings.sFullPath);
            
            FileAttributes fileAttrs = 0;
                
            if (jcifiNewFileSettings.bArchive)
            {
                fileAttrs |= FileAttributes.Archive;
            }
            else
            {
                fileAttrs &= ~FileAttributes.Archive;
            }
                        
            if (jcifiNewFileSettings.bHidden)
            {
                fileAttrs |= FileAttributes.Hidden;
            }
            else
            {
                fileAttrs &= ~FileAttributes.Hidden;
            }
                        
            if (jcifiNewFileSettings.bReadonly)
            {
                fileAttrs |= FileAttributes.ReadOnly;
            }
            else
            {
                fileAttrs &= ~FileAttributes.ReadOnly;
            }
                        
            if (jcifiNewFileSettings.bSystem)
            {
                fileAttrs |= FileAttributes.System;
            }
            else
            {
                fileAttrs &= ~FileAttributes.System;
            }
                        
            File.SetLastWriteTime(jcifiNewFileSettings.sFullPath, jcifiNewFileSettings.dtModifiedDate);
            
            if (File.Exists(jcifiNewFileSettings.sFullPath))
            {
                FileInfo fiInfo = new FileInfo(jcifiNewFileSettings.sFullPath);
                fiInfo.Attributes = fileAttrs;
            }
            else
            {
                throw new FileNotFoundException(jcifiNewFileSettings.sFullPath);
            }
        }

        public string ReadFile(string sFilePath, int iPieceNum, string sSessionID)
        {
            StringBuilder sbContents = new StringBuilder();

            sFilePath = ReplaceAliases(sFilePath);
                    
            StreamReader fileContents = null;
            bool bRes = true;
            
            try
            {
                string sTempPath = GetTempFilePath(sFilePath, false, sSessionID, false);
                StringWriter pieceContents = new StringWriter(sbContents);
                
                bRes = false;
                int numCharsRead = 0;
                char[] cPiece = new char[iPieceSizeInChars];
                byte[] binarydata = new byte[1];
                // The first 4 lines of the file contain the last piece read, and
                // certain attributes we're using to verify we're working on the 
                // appropriate file.  We need to skip these 4 lines
                // and then remember that we will have to account for CR/LF pairs that
                // marked the end of the line in the non-binary mode (ie: 2 chars)
                
                long Offset = 0; //number of bytes we're offsetting our file-read by to ignore the first four lines in the temp file

                FileStream preambleStream = new FileStream(
                                  sTempPath,
                                  FileMode.Open,
                                  FileAccess.Read,
                                  FileShare.Read);
                int linesRead = 0;
                while (linesRead < 4)
                {
                    preambleStream.Read(binarydata, 0, 1); //grab one byte at a time
                    if (binarydata[0] == 10) //look for the new-line byte and stop after we've read in the 4th one
                        linesRead++;
                }
                Offset = preambleStream.Position;
                //STEPS:
                // 1. Offset our position in our file by the number of bytes it takes 
                //    to read our first four lines
                // 2. Offset our position by our optimal piece size (in bytes) times the piece number 
                //    we're trying to read in; thus giving us exactly where we want to start reading.
                Offset += iPieceNum * iPieceSizeInChars;
                preambleStream.Position = Offset;


                fileContents = new StreamReader(preambleStream);

                //Now that we know where we want to start reading from, we can get our piece and we're done.
                numCharsRead = fileContents.Read(cPiece, 0, iPieceSizeInChars);

                if (numCharsRead == 0)
                {
                    throw new Exception("Actual File: " + sFilePath + ", Temp File: " + sTempPath + ", Piece Number: " + iPieceNum.ToString());
                }
                         
                pieceContents.Write(cPiece, 0, numCharsRead);
                pieceContents.Flush();
                fileContents.DiscardBufferedData();
                fileContents.Close();
                bRes = true;
                File.SetLastWriteTime(sTempPath, DateTime.Now);
            }
            finally
            {
                if (!bRes)
                {
                    fileContents.DiscardBufferedData();
                    fileContents.Close();
                }
            }

            return(sbContents.ToString());
        }
        
        public void WriteFile(string sFilePath, int iPieceNum, string sSessionID, string sData)
        {
            sFilePath = ReplaceAliases(sFilePath);
            
            string sTempPath;
            sTempPath = GetTempFilePath(sFilePath, true, sSessionID, false);

            // Current Implementation:
            // Currently we only allow writes one piece after the last known value
            FileStream tempFile = null;
            
            try
            {
                // Open the temp file for reading
                tempFile = new FileStream(sTempPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
                StreamReader tempFileContents = new StreamReader(tempFile);
                
                //First record contains the number of the last piece written.
                int iLastPieceWritten = (int.Parse(tempFileContents.ReadLine()) + 1);


                tempFile.Close();
                tempFileContents.Close();

                //Are our piece numbers in order
                if (iLastPieceWritten == iPieceNum)
                {
                    //OK, the right piece.  Now that we know where it belongs, we need to add the piece to the temp.bin file
                    // Binary files don't do CR/LF thing, so once the temporary base64 string has been decoded
                    // it can just be appended to the end of the file

                    //Create a filestream capable of appending text to the end of the file
                    tempFile = new FileStream(sTempPath + sTempBinFileExt, FileMode.Append, FileAccess.Write, FileShare.ReadWrite);

                    //Create a stream specialized to decode the base64 string that was sent to us into binary before
                    //it is written out
                    StreamWriter pieceData = new StreamWriter(new CryptoStream(tempFile, new FromBase64Transform(FromBase64TransformMode.IgnoreWhiteSpaces), CryptoStreamMode.Write));

                    //Write the piece data
                    pieceData.Write(sData);
                    pieceData.Flush();
                    pieceData.Close();

                    tempFile = new FileStream(sTempPath, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite);

                    //No autoflush so it works better over the network so go to the top and write out the new piece
                    tempFile.Seek(0, SeekOrigin.Begin);
                    StreamWriter preambleWriter = new StreamWriter(tempFile);

                    preambleWriter.Write(iPieceNum.ToString().PadRight(iLineOneLength));
                    preambleWriter.Close();
                    tempFile.Close();
                }
                else if (iPieceNum > iLastPieceWritten)
                {
                    //We're trying to write after the next piece, which the client can't be doing currently.
                    throw new Exception("Received piece " + iPieceNum.ToString() + ", but expected piece " + iLastPieceWritten.ToString());
                }
            }
            finally
            {
                tempFile.Close();
            }
        }
        
        public void DoneWithFile(string sFilePath, bool bForWriting, bool bDeleteOriginal, string sSessionID)
        {
            sFilePath = ReplaceAliases(sFilePath);
            
            string sTempPath;
            sTempPath = GetTempFilePath(sFilePath, bForWriting, sSessionID, true);
            
            if (bDeleteOriginal)
            {
                File.Delete(sFilePath);
            }

            DeleteDirectory(Path.GetDirectoryName(sTempPath));
        }

        public void FinalizeFile(string sFilePath, string sSessionID)
        {
            string sTempPath = GetTempFilePath(sFilePath, true, sSessionID, false);
            sFilePath = ReplaceAliases(sFilePath);
            
            if (File.Exists(sFilePath))
            {
                File.Delete(sFilePath);
            }
            
            File.Move(sTempPath + sTempBinFileExt, sFilePath);
            File.Delete(sTempPath);
            DeleteDirectory(Path.GetDirectoryName(sTempPath));
        }

        public void CheckOrCreateDir(string sPath, bool bCreate)
        {
            sPath = ReplaceAliases(sPath);
            
            if (!Directory.Exists(sPath))
            {
                if (bCreate)
                {
                    try
                    {
                        Directory.CreateDirectory(sPath);
                    }
                    catch (Exception e)
                    {
                        throw new Exception("Directory: " + sPath, e);
                    }
                }
                else
                {
                    throw new DirectoryNotFoundException("Directory: " + sPath);
                }
            }
        }

        public void Zip(string sZipFileName, string sBasePath)
        {
            Zip(sZipFileName, sBasePath, null);
        }

        public void Zip(string sZipFileName, string sBasePath, string sZipComment)
        {
            sZipFileName = ReplaceAliases(sZipFileName);
            sBasePath = ReplaceAliases(sBasePath);

            if (File.Exists(sZipFileName))
            {
                File.Delete(sZipFileName);
            }
            
            //Gets a list of all the files in the base path
            string[] filePaths = Directory.GetFiles(sBasePath);
            
            // Terminate our base path with a directory separator, if its not already
            if (!sBasePath.EndsWith(DirectorySeparator))
            {
                sBasePath = sBasePath + Path.DirectorySeparatorChar;
            }

            //Zip all the files.  Loop to do it.

            Crc32 crc = new Crc32();
            ZipOutputStream zs = new ZipOutputStream(File.Create(sZipFileName));
            
            //Specify compression level.  Is from 0 to 9, with 9 being the highest level
            zs.SetLevel(6);

            foreach (string filePath in filePaths)
            {
                // We don't want to zip the target of our zip operation into our zip file.
                if (filePath != sZipFileName)
                {
                    //Read the file into our byte array
                    FileStream fs = File.OpenRead(filePath);
                    byte[] buffer = new byte[fs.Length];
                    fs.Read(buffer, 0, buffer.Length);

                    
                    //This entry will the file we're zipping into our zip
                    ZipEntry ze = null;

                    //This will be used to look for the filename in the path
                    int ipos = filePath.LastIndexOf(@"\");

                    if (ipos > -1)
                    {
                        ze = new ZipEntry(filePath.Substring(ipos+1));
                    }
                    else
                    {
                        ze = new ZipEntry(filePath);
                    }

                    ze.DateTime = DateTime.Now;
                    ze.Size = fs.Length;

                    // For text files, setting the UTF8 bit to true is a win-win for
                    //  both Java and .NET clients.
                    ze.IsUnicodeText = true;

                    fs.Close();

                    crc.Reset();
                    crc.Update(buffer); //Put our file in our crc
                    ze.Crc = crc.Value; //Set our CRC in our zip entry

                    //Put our entry in our zip file and put the binary data in our entry.
                    zs.PutNextEntry(ze);
                    zs.Write(buffer, 0, buffer.Length);
                }
            }

            //Set the comments in our zip file
            if (sZipComment != null)
            {
                zs.SetComment(sZipComment);
            }

            //Finishes the zip archive by writing its central directory
            zs.Finish();
            zs.Close();
        }

        public void Unzip(string sZipFileName, string sBasePath, bool bEmptyBasePathFirst, bool bDeleteZipWhenDone)
        {
            sZipFileName = ReplaceAliases(sZipFileName);
            sBasePath = ReplaceAliases(sBasePath);

            // Make sure the base path doesn't end with a directory separator,
            // just to make life a little simpler later.
            sBasePath = sBasePath.TrimEnd(System.IO.Path.DirectorySeparatorChar);

            if (bEmptyBasePathFirst)
            {
                string sTempZipPath;


                //
                // The trick here is to make sure that the zip we're going to unzip doesn't 
                // also get removed in our call to EmptyDirectory().  To prevent this, we'll
                // check to see if the zip file exists within the folder we're going to trash...
                // in which case, we'll temporarily move it into our temporary folder.  We need to 
                // be sure it's not contained within the directory we're going to remove content from.
                //
                // Once our call to EmptyDirectory() has been completed, we'll move the zip 
                // back home.
                //                
                // If the temporary path is within the base path then we need to use the system drive; otherwise use
                // our approved temp path
                
                //Since we need to save out our zip file, leave the base path and get into our temp path
                if(this.sTempPath.IndexOf(sBasePath) >= 0) //if our temp path is a sub directory of our base path
                    sTempZipPath = GetEnvironmentVariable("SystemDrive");
                else //if our temp pathis NOT a sub i.e. different path than our base, then use that.
                    sTempZipPath = sTempPath;
                
                //Form our path for our temp zip file
                sTempZipPath = sTempZipPath + System.IO.Path.DirectorySeparatorChar + sTempZipName;
                sTempZipPath = sTempZipPath + Guid.NewGuid().ToString();
                sTempZipPath = sTempZipPath + sTempZipExt;

                //Move the old zip file out of the way if it exists in the base path
                if (sZipFileName.IndexOf(sBasePath) >= 0)
                {
                    //Create our folder and move our file (we need to move it there to preserve the metadata of the current version)
                    CheckOrCreateDir(Path.GetDirectoryName(sTempZipPath), true);
                    System.IO.File.Move(sZipFileName, sTempZipPath);    

                    //OK, now we can empty out the base path
                    EmptyDirectory(sBasePath);

                    //Move the old zip file back where it was once we removed the base path's content
                    //  This uses the path of the zip file we want to unzip...to see if the zip is located
                    //  in a subdirectory we need to create (again)
                    CheckOrCreateDir(sZipFileName.Substring(0, sZipFileName.LastIndexOf(Path.DirectorySeparatorChar)), true);
                    System.IO.File.Move(sTempZipPath, sZipFileName);
                    DeleteDirectory(Path.GetDirectoryName(sTempZipPath));
                }
                else
                {
                    //OK, now we can empty out the base path
                    EmptyDirectory(sBasePath);
                }
                
            }

            // Make sure the base path ends with a directory separator (to help ensure correct
            // path when we unzip files).
            if (!sBasePath.EndsWith(DirectorySeparator))
            {
                sBasePath = sBasePath + Path.DirectorySeparatorChar;
            }

            UnzipFile(sZipFileName, sBasePath, bDeleteZipWhenDone);
        }

        private void UnzipFile(string sZipFileName, string sBasePath, bool bDeleteZipWhenDone)
        {
            ZipInputStream s = new ZipInputStream(File.OpenRead(sZipFileName));
            ZipEntry theEntry;
            int iSize = 2048;
            byte[] buffer = new byte[iSize]; 

            // Every entry has to end up inside the base path
            string sFullBasePath = Path.GetFullPath(sBasePath);
            if (!sFullBasePath.EndsWith(DirectorySeparator))
            {
                sFullBasePath = sFullBasePath + Path.DirectorySeparatorChar;
            }

            // Keep looking for files while we keep finding them
            while ((theEntry = s.GetNextEntry()) != null) {
                // Got one!

                if (theEntry.Name != String.Empty) {
                    // Java Zips put forward slashes in their zip index files.
                    // Whichever one we get, we're going to convert to the correct OS directory
                    // separator.
                    string sFileName = theEntry.Name.Trim();
                    sFileName = sFileName.Replace("/", DirectorySeparator);


                    // A trailing directory separator tells us it's a directory
                    // entry; subdirectories are created when their files are written
                    if (!sFileName.EndsWith(DirectorySeparator))
                    {
                        string sTargetPath = Path.GetFullPath(Path.Combine(sBasePath, sFileName));
                        if (!sTargetPath.StartsWith(sFullBasePath, StringComparison.OrdinalIgnoreCase))
                        {
                            s.Close();
                            throw new Exception("Zip Entry: " + theEntry.Name);
                        }

                        if (sFileName.IndexOf(DirectorySeparator) > 0)
                        {
                            //It's a subdirectory...lets make sure it exists
                            String sSubpath = Path.Combine(sBasePath, sFileName.Substring(0, sFileName.LastIndexOf(DirectorySeparator)));
                            CheckOrCreateDir(sSubpath, true);
                        }

                        // It's a file
                        FileStream streamWriter = File.Create(sTargetPath);
                        
                        iSize = 2048; //Grab 2K chunks at a time so memory can be managed

                        //Write our 2K chunks until we reach the end of the file
                        bool bRes = true;

                        while (bRes)
                        {
                            iSize = s.Read(buffer, 0, buffer.Length);
                            if (iSize > 0)
                            {
                                streamWriter.Write(buffer, 0, iSize);
                            }
                            else
                            {
                                bRes = false;
                            }
                        }
                        streamWriter.Close();
                    }
                }
            }

            //Close our zip to release the resources
            s.Close();

            if (bDeleteZipWhenDone)
            {
                System.IO.File.Delete(sZipFileName);
            }
        }

        public string ReadZipComment(string sZipFileName)
        {
            string sRet = null;
            ZipFile sZip = null;

            try
            {
                sZip = new ZipFile(sZipFileName);

                if (sZip.Count > 0)
                {
                    sRet = sZip.ZipFileComment;
                }
            } //try
            finally
            {
                if (sZip != null)
                {
                    sZip.Close();
                } //if
            }
            
            return(sRet);
        }

        #region Our Private Members

            private string GetTempFilePath(string sFilePath, bool bForWriting, string sSessionID, bool bDoneWithFile)
            {
                //By tagging the session ID onto the end of the sTemPath (i.e. c:\temp becomes c:\temp\1xB342, etc)
                //we can dish out different space on the temp drive to 1 or more users simultaneously without having
                //to change logic at lower levels of code
                string sTemporarySessionPath = this.sTempPath;
                if (!sTemporarySessionPath.EndsWith(Path.DirectorySeparatorChar + sSessionID))
                {
                    sTemporarySessionPath = this.sTempPath + Path.DirectorySeparatorChar + sSessionID;
                }
                string sTempPath = sTemporarySessionPath;

                sFilePath = ReplaceAliases(sFilePath);
            
                //Make sure our temp directory exists.
                CheckOrCreateDir(sTempPath, true);

                int i = 0;
                string sTempFilePath = "";
                bool bFound = false;
                bool bOpenedPrepReader = false;
                bool bOpenedWritePrep = false;
                StreamReader prepFileContents = null;
                FileStream fileContentsStream = null;
                FileStream prepStream = null;
                StreamWriter prepFileWriter = null;
                CryptoStream CStream = null;

                try
                {
                    //Look through our temporary files for one
                    //that matches our paramenters
                    string[] sTempFilePaths = Directory.GetFiles(sTempPath, sTempFilePrefix + "*" + sTempFileExt);

                    for (i = 0; ((i < sTempFilePaths.Length) && (!bFound)); ++i)
                    {
                        prepFileContents = new StreamReader(sTempFilePaths[i]);
                        bOpenedPrepReader = true;

                        //We don't actually need the first value, so don't keep it
                        prepFileContents.ReadLine();
                        string sPrepFilePath = prepFileContents.ReadLine();
                        string sPrepSessionID = prepFileContents.ReadLine();
                        string sPrepForWriting = prepFileContents.ReadLine();

                        prepFileContents.Close();
                        bOpenedPrepReader = false;

                        if ((sSessionID == sPrepSessionID) &&
                            (sFilePath == sPrepFilePath) &&
                            (sPrepForWriting == bForWriting.ToString()))
                        {
                            bFound = true;
                            
                            //Mark the file ready to be deleted if we're done with it.
                            if (bDoneWithFile)
                            {
                                File.Delete(sTempFilePaths[i]);

                                if (File.Exists(sTempFilePaths[i] + sTempBinFileExt))
                                {
                                    File.Delete(sTempFilePaths[i] + sTempBinFileExt);
                                }
                            }
                        }

                        //Has this file been written since the last timeout passes?
                        if (!bFound && TimeSpanToMinutes(DateTime.Now - File.GetLastWriteTime(sTempFilePaths[i])) > lTempFileTimeout)
                        {
                            File.Delete(sTempFilePaths[i]);

                            if (File.Exists(sTempFilePaths[i] + sTempBinFileExt))
                            {
                                File.Delete(sTempFilePaths[i] + sTempBinFileExt);
                            }
                        }
                    }

                    //At this point i is already 1 past the filename because of how the for loop steps (in spite
                    //of using prefix incrementation which is misleading).
                    if (bFound)
                    {
                        sTempFilePath = sTempFilePaths[(i - 1)];
                    }
                    else
                    {
                        if (!bDoneWithFile)
                        {
                            for (i = 1; ((i <= iMaxFiles + 1) && ((!bFound))); ++i)
                            {
                                if (!File.Exists(sTempPath + Path.DirectorySeparatorChar + sTempFilePrefix + i + sTempFileExt))
                                {
                                    bFound = true;
                                    sTempFilePath = sTempPath + Path.DirectorySeparatorChar + sTempFilePrefix + i + sTempFileExt;
                                }
                            }

                            if (!bFound)
                            {
                                throw new Exception("Max Temp Files Allowed: " + iMaxFiles);
                            }

                            if (bForWriting)
                            {
                                StreamWriter prepWriter = new StreamWriter(sTempFilePath);
                                prepWriter.WriteLine("-1".PadRight(iLineOneLength));
                                prepWriter.WriteLine(sFilePath);
                                prepWriter.WriteLine(sSessionID);
                                prepWriter.WriteLine(bForWriting.ToString());
                                prepWriter.Close();
                            }
                            else
                            {
                                fileContentsStream = new FileStream(sFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
                                CStream = new CryptoStream(fileContentsStream, new ToBase64Transform(), CryptoStreamMode.Read);
                                prepStream = new FileStream(sTempFilePath, FileMode.CreateNew, FileAccess.ReadWrite, FileShare.ReadWrite);
                                prepFileWriter = new StreamWriter(prepStream);
                                bOpenedWritePrep = true;

                                prepFileWriter.WriteLine("-1".PadRight(iLineOneLength));
                                prepFileWriter.WriteLine(sFilePath);
                                prepFileWriter.WriteLine(sSessionID);
                                prepFileWriter.WriteLine(false.ToString());
                                prepFileWriter.Flush();

                                int bytesRead;
                                byte[] buffer = new byte[4096];
                                do
                                {
                                    bytesRead = CStream.Read(buffer, 0, 4096);
                                    prepStream.Write(buffer, 0, bytesRead);
                                }
                                while (bytesRead > 0);

                                prepStream.Flush();

                                // DO NOT change the lines below to close
                                // FCC's API for closing: http://msdn.microsoft.com/en-us/library/system.security.cryptography.cryptostream.aspx                
                                fileContentsStream.Close();
                                prepFileWriter.Close();

                                if (CStream != null)
                                {
                                    CStream.Close();
                                }

                                prepStream.Close();
                                bOpenedWritePrep = false;
                            }
                        }
                    }
                }
                finally
                {
                    if (bOpenedPrepReader)
                    {
                        prepFileContents.Close();
                    }

                    if (bOpenedWritePrep)
                    {
                        // DO NOT change the lines below to close
                        // FCC's API for closing: http://msdn.microsoft.com/en-us/library/system.security.cryptography.cryptostream.aspx                
                        fileContentsStream.Close();
                        prepFileWriter.Close();

                        if (CStream != null)
                        {
                            CStream.Close();
                        }

                        //Cleanup our resources since they may still be open because of the expection
                        prepStream.Close();
                    }
                }

                return (sTempFilePath);
            } //GetTempFilePath()

            private string ReplaceAliases(string sValue)
            {
                foreach (DictionaryEntry de in hAliases)
                {
                    sValue = sValue.Replace("<" + de.Key + ">", de.Value.ToString());
                }

                if ((sValue.IndexOf("<") >= 0) || (sValue.IndexOf(">") >= 0))
                {
                    throw new Exception("Full Path: " + sValue);
                }
            
                return(sValue);
            }

            private long TimeSpanToMinutes(TimeSpan tsValue)
            {
                return((long)tsValue.TotalMinutes);
            }

            private void EmptyDirectory(string sBasePath)
            {
                // Just in case
                if (sBasePath.ToUpper() == GetEnvironmentVariable("SystemDrive").ToUpper())
                {
                    throw new Exception("Dangerous to clear system drive " + sBasePath);
                }

                if (GetEnvironmentVariable("SystemRoot").ToUpper().StartsWith(sBasePath.ToUpper()))
                {
                    throw new Exception("Dangerous to portions of the system root " + sBasePath);
                }

                FileAttributes fileAttrs = 0;
                fileAttrs = FileAttributes.Normal;

                //Recursively delete everything in the directory
                string [] sSubDirs = Directory.GetDirectories(sBasePath);
                                
                for (int i = 0; i < sSubDirs.Length; ++i)
                {
                    EmptyDirectory(sSubDirs[i]);
                    Directory.Delete(sSubDirs[i], true);
                }

                string [] sFiles = Directory.GetFiles(sBasePath);
                
                for (int i = 0; i < sFiles.Length; ++i)
                {
                    //Make sure the file can be deleted by clearing the read only bit and all other extranous bits
                    // that can screw up deleting.
                    System.IO.FileInfo fi = new System.IO.FileInfo(sFiles[i]);
                    fi.Attributes = fileAttrs;
                    File.Delete(sFiles[i]);
                }
            }

            //Delete the directory if it's empty.
            private void DeleteDirectory(string path)
            {
                try
                {
                    if (Directory.GetFileSystemEntries(path).Length == 0)
                    {
                        Directory.Delete(path);
                    }
                }
                catch {}
            }
        #endregion

        #region Our Private Fields

            private const int defaultPieceSize = 32768;
            private int pieceSize;
            private string sConfigPath = "c:\\JALBERIOFileTransfer.options";
            private const string sDefConfigPath = "c:\\JALBERIOFileTransfer.options";
            private string sStartingPath = @"C:\Documents and Settings\All Users\Application Data\SolreTra\GarvevexIII\FileTransfer\";

            private string sTempPath = "c:\\temp";
            private const string sTempFilePrefix = "JALBERIO_DWS_";
            private const string sTempFileExt = ".tmp";
            private const string sTempBinFileExt = ".bin";
            private const string sDefTempPath = "c:\\temp";

            private long lTempFileTimeout = 30;
            private const long lDefTempFileTimeout = 30;

            private int iMaxFiles = 999;
            private const int iDefMaxFiles = 999;
            private const int iLineOneLength = 32;

            private const string sTempZipName = "JALBERIO_Temp_Zip_File";
            private const string sTempZipExt = ".zip";

            private Hashtable hAliases = new Hashtable();
        #endregion

        #region Our Public Fields/Properties
        public int iPieceSizeInChars
        {
            get
            {
                return pieceSize;
            }
        }
        #endregion

        #region Our Public Structures
        public struct JALBERIOFileInfo
        {
            public string sFullPath;
            public DateTime dtModifiedDate;
            public long iPieces;
            public bool bReadonly;
            public bool bArchive;
            public bool bHidden;
            public bool bSystem;
        }
        #endregion

        #region Our Public Enums
        public enum OPERATION
        {
            READ,       // Used for operation type that do not involve changing
                        // the contents of the file
            WRITE,      // Used for operation types that change the contents of
                        // a file (general WRITE/MODIFY operation request)
            DELETE      // Used for operation types that delete data
        }
        #endregion
    }
}

/*
 * Reads and writes CAF files as zip archives holding one XML document, and wraps the MoiConversion
 * calls with file streams. UnzipCaf copies the first archive entry into a memory stream; if the
 * file is not a valid zip, it opens the file as-is instead. ZipCaf first checks the current
 * Windows user's WriteData access to the target directory against its ACL rules. It then writes
 * the document's OuterXml as UTF-8 into a single entry. The Moi and Pss wrappers open their input
 * for reading, create or overwrite their output, and pass on the Status that the conversion
 * returns.
 */
using SolreTra.GarvevexIII.Constants;
using SolreTra.GarvevexIII.MoiConversions;
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml;
using System.Diagnostics;

namespace SolreTra.Garvevex.DataAccess.DataTypes
{
	public static class CafFileUtilities
	{
		/// <summary>
		/// The stream from UnzipCaf(file) may be the decompressed first entry or the raw file, so a
		/// plain XML file also loads here. IOException is rethrown as ApplicationException carrying
		/// only its message.
		/// </summary>
		public static void UnzipCaf(string file, XmlDocument doc)
		{
			try
			{
				using (Stream decompressedStream = UnzipCaf(file))
				{
					doc.Load(decompressedStream);
				}
			}
			catch (IOException ex)
			{
				throw new ApplicationException(ex.Message);
			}
		}

		/// <summary>
		/// The result is positioned at offset zero. An archive with no entries makes First() throw
		/// InvalidOperationException, which is not caught here.
		/// </summary>
		public static Stream UnzipCaf(string file)
		{
			var ms = new MemoryStream();
			try
			{
			    using (var archiveStream = File.OpenRead(file))
			    using (var archive = new ZipArchive(archiveStream))
			    {
			        // Only the first entry is read, and any further entries are ignored.
			        using (var decompressor = archive.Entries.First().Open())
			            decompressor.CopyTo(ms);
			    }

			    // The copy leaves the position at the end, so without this rewind XmlDocument.Load
			    // would see no data.
			    ms.Seek(0, SeekOrigin.Begin);
			}
			catch (InvalidDataException ex)
			{
			    // InvalidDataException means the file is not a readable zip, so the file itself is
			    // returned as the stream.
			    return OpenFileAsStreamOnException(file, ex);
			}

		    return ms;
		}

		// For MoiToXml
		internal static Status MoiToXml(string moiFile, string xmlFile, Stream classFileStream, out string errorReference, out ushort errorAttr)
		{
			var xmlDoc = new XmlDocument();
			// FileMode.Create truncates an existing XML file, and both streams close once the
			// conversion returns.
			using (Stream moiStream = new FileStream(moiFile, FileMode.Open, FileAccess.Read))
			using (Stream xmlStream = new FileStream(xmlFile, FileMode.Create, FileAccess.Write))
				return MoiConversion.MoiToXml(moiStream, xmlStream, classFileStream, out errorReference, out errorAttr, xmlDoc);
		}

		// for moiToXmlDiagnostic
		internal static Status MoiToXmlWithRecovery(string moiFile, string xmlFile, Stream classFileStream, out List<AttributeWarning> warnings, out string errorReference, out ushort errorAttr)
		{
			var xmlDoc = new XmlDocument();
			using (Stream moiStream = new FileStream(moiFile, FileMode.Open, FileAccess.Read))
			using (Stream xmlStream = new FileStream(xmlFile, FileMode.Create, FileAccess.Write))
				return MoiConversion.MoiToXmlRecovery(moiStream, xmlStream, classFileStream, out warnings, out errorReference, out errorAttr, xmlDoc);
		}

		// For XmlToMoi
		internal static Status XmlToMoi(XmlDocument xmlDoc, string moiFilePath, MoiConversionType type, out string errorObj, out ushort errorAttr)
		{
			// An existing file at moiFilePath is overwritten.
			using (Stream outStream = new FileStream(moiFilePath, FileMode.Create, FileAccess.Write))
				return MoiConversion.XmlToMoi(xmlDoc, outStream, type, out errorObj, out errorAttr);
		}

		// For PssToXml
		internal static Status PssToXml(string pssDir, Stream classFileStream, ushort version)
		{
			try
			{
				var status = MoiConversion.PssToXml(pssDir, classFileStream, version);

				// A non-success status is traced and still returned to the caller.
				if (status != Status.Success)
					Trace.WriteLine(TraceLevel.Error, string.Format("Error converting PssToXml. Status = {0}", (ushort)status), "CafFileUtilities", "PssToXml");

				return status;
			}
			catch (Exception ex)
			{
				// Any exception is traced in full and reported as EcConfigIntegrityDirMissing.
				Trace.WriteLine(TraceLevel.Error, ex.ToString(), "CafFileUtilities", "PssToXml");
				return Status.EcConfigIntegrityDirMissing;
			}
		}

		/// <summary>
		/// If the plain open also fails, an IOException naming the file is thrown, with the
		/// original zip error as its inner exception.
		/// </summary>
		private static Stream OpenFileAsStreamOnException(string file, Exception ex)
		{
			try
			{
				return File.OpenRead(file);
			}
			catch (Exception)
			{
				throw new IOException("Unable to unzip: " + file, ex);
			}
		}

		/// <summary>
		/// Returns FileAccessDenied when the permission check fails or the create throws
		/// UnauthorizedAccessException, and StErrorSuccess otherwise; an existing file is
		/// overwritten.
		/// </summary>
		public static Status ZipCaf(string file, XmlDocument doc)
		{
            try
            {
                if (!CheckCreateFilePermission(Path.GetDirectoryName(file)))
                    return Status.FileAccessDenied;

                using (var archiveStream = File.Create(file))
                using (var archive = new ZipArchive(archiveStream, ZipArchiveMode.Create))
                {
                    // Only backslash separators are recognised: for C:\data\site.caf the entry is
                    // named "site.caf.xml".
                    var lastDot = file.LastIndexOf("\\");
                    var sFile = (lastDot > -1) ? file.Substring(lastDot + 1) : file;

                    var demoFile = archive.CreateEntry(sFile + ".xml");
                    demoFile.LastWriteTime = DateTime.Now;
                    using (var entryStream = demoFile.Open())
                    {
                        // The whole document is serialized to a string first and then written as
                        // UTF-8 bytes.
                        var docByteArr = System.Text.Encoding.UTF8.GetBytes(doc.OuterXml);
                        entryStream.Write(docByteArr, 0, docByteArr.Length);
                    }
                }
            }
            catch (InvalidDataException ex)
            {
                throw new ApplicationException(ex.Message, ex);
            }
            catch (UnauthorizedAccessException ex)
            {
                Trace.WriteLine(TraceLevel.Error, ex, "CafFile", "ZipCaf");
                return Status.FileAccessDenied;
            }

            return Status.StErrorSuccess;
		}

        /// <summary>
        /// A null or empty directory, as for a bare file name, falls back to the current directory.
        /// If the ACL cannot be read, the method returns true, so the create is attempted and any
        /// denial surfaces in ZipCaf's UnauthorizedAccessException handler.
        /// </summary>
        private static bool CheckCreateFilePermission(string directory)
        {
            if (string.IsNullOrEmpty(directory))
                directory = Directory.GetCurrentDirectory();

            // This makes Thread.CurrentPrincipal a WindowsPrincipal, which the cast on the next
            // line relies on.
            AppDomain.CurrentDomain.SetPrincipalPolicy(System.Security.Principal.PrincipalPolicy.WindowsPrincipal);
            var principal = (System.Security.Principal.WindowsPrincipal)System.Threading.Thread.CurrentPrincipal;

            bool rVal = false;
            try
            {
                rVal = CheckPrincipalHasPermission(Directory.GetAccessControl(directory), principal, System.Security.AccessControl.FileSystemRights.WriteData);
            }
            catch (Exception ex)
            {
                Trace.WriteLine(TraceLevel.Error, "Could not obtain directory security from '" + directory + "': " + ex, "CafFile", "CheckCreateFilePermission");
                rVal = true; // fallback to true
            }
            return rVal;
        }

        /// <summary>
        /// Only rules for the user's SID or for a group the principal belongs to count. Such a rule
        /// counts only if it grants every requested bit. The result is true only with at least one
        /// matching Allow and no matching Deny; for example, Everyone allowed Modify plus the user
        /// denied WriteData gives false.
        /// </summary>
        private static bool CheckPrincipalHasPermission(System.Security.AccessControl.CommonObjectSecurity security, System.Security.Principal.WindowsPrincipal principal, System.Security.AccessControl.FileSystemRights rights)
        {
            System.Security.Principal.SecurityIdentifier identity = ((System.Security.Principal.WindowsIdentity)principal.Identity).User;
            if (identity == null)
                throw new ArgumentException("Could not obtain an identity reference from the security principal.", "principal");

            // Asking for rules by the identity's type returns SecurityIdentifier references, which
            // the IsInRole cast below needs. Explicit and inherited rules are both included.
            System.Security.AccessControl.AuthorizationRuleCollection rules = security.GetAccessRules(true, true, identity.GetType());

            bool allow = false;
            bool deny = false;
            foreach (System.Security.AccessControl.FileSystemAccessRule rule in rules)
            {
                if (!rule.IdentityReference.Equals(identity) && !principal.IsInRole((System.Security.Principal.SecurityIdentifier)rule.IdentityReference))
                    continue;
                // A rule covering only some of the requested bits is ignored for both allow and
                // deny.
                if ((rule.FileSystemRights & rights) == rights)
                {
                    allow |= rule.AccessControlType == System.Security.AccessControl.AccessControlType.Allow;
                    deny |= rule.AccessControlType == System.Security.AccessControl.AccessControlType.Deny;
                }
            }
            return allow && !deny;
        }
	}
}

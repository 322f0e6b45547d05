using System;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
	/// <remarks>
	/// Represents the file location of a resource or array of resources in CCT.
	/// </remarks>
	internal class FileReference : DataReference
	{
		/// <summary>
		/// Prefix for the Reference.
		/// This should be used to format reference:
		/// reference = prefix + host + "/" + path;
		/// </summary>
		internal static String Prefix = "file://";

		private readonly string host;
		private readonly string path;

		/// <remarks>
		/// Parses the referenceString as specified to create a FileReference </br>
		/// If the referenceString starts with the prefix, the first segment after it is the host
		/// and the rest is the path; otherwise the whole string is the path.
		/// </remarks>
		/// <param name="referenceString">The referenceString from which the Target is being added</param>
		internal FileReference(string referenceString)
		{
			if (referenceString.StartsWith(Prefix))
			{
				referenceString = referenceString.Substring(7, referenceString.Length - 7);
				string[] segment = referenceString.Split(new char[] { '/' }, 2);
				host = segment[0];
				path = segment[1];
			}
			else
			{
				host = String.Empty;
				path = referenceString;
			}
		}

		internal string Host
		{
			get { return host; }
		}

		internal string Path
		{
			get { return path; }
		}

		/// <summary>
		/// This method will produce the file reference to the root reference or file being represented by this 
		/// Reference object
		/// </summary>
		/// <returns>return string which specifies the file reference for the node represented by this Reference</returns>
		public override string ToString()
		{
			return (Prefix + host + "/" + path);
		}
	}
}

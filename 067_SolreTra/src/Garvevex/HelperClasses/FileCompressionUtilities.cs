using ICSharpCode.SharpZipLib.GZip;
using System;
using System.IO;
using System.Text;

namespace SolreTra.Garvevex.HelperClasses
{
	/// <summary>
	/// This class contains helper methods to zip/unzip historical files.
	/// </summary>
	public class FileCompressionUtilities
	{
		private const int MaxSearchStringLen = 200;

		/// <summary>
		/// Empty constructor for the class, all methods in this class are static.
		/// </summary>
		private FileCompressionUtilities()
		{}

		/// <summary>
		/// This method unzips and decodes a string containing base64 information
		/// of a gzipped file.
		/// This method is threadsafe.
		/// </summary>
		/// <param name="file">A string</param>
		/// 
		/// <returns>A String containing output if gzip encoded file
		/// or the same string if the string is not gzipped.</returns>
		public static string UnzipFile(string file)
		{
			// We only look at the first 200 characters or how many ever characters
			// there are in the xml node if it's less than 200.
			// So this function will look for a substring in the first MaxSearchStringLen characters of file 
			// Note: Do not use Contains since it looks at the whole string (we only need to check the first 200 chars).
			int index = file.IndexOf("Base64Zip", 0, Math.Min(file.Length, MaxSearchStringLen));

			// Note: if an empty string is passed in this function will not execute since index 
			//       will be -1
			if (index >= 0)
			{
				StringBuilder stringBuilder = new StringBuilder(file);
				index = file.IndexOf('>') + 1;
				stringBuilder.Remove(0, index);

				index = file.LastIndexOf('<') - index;
				stringBuilder.Remove(index, stringBuilder.Length - index);

				byte[] Input = Convert.FromBase64String(stringBuilder.ToString().Trim());

				// Checks Gzipped - code, should NOT INCLUDE USING
				MemoryStream ms = new MemoryStream();
				GZipInputStream gZipInput = new GZipInputStream(new MemoryStream(Input));

				byte[] data = new byte[2048];

				int byteLength = gZipInput.Read(data, 0, 2048);

				while (byteLength > 0)
				{
					ms.Write(data, 0, byteLength);
					byteLength = gZipInput.Read(data, 0, 2048);
				}

				byte[] returnBytes = ms.ToArray();
				return Encoding.UTF8.GetString(returnBytes, 0, returnBytes.Length);
			}
			else
			{
				return file;
			}
		}

		/// <summary>
		/// This method encodes and Gzips a string of information.
		/// This method is threadsafe.
		/// </summary>
		/// <param name="file">The string to be encoded and zipped</param>
		/// <returns>The gzipped and encoded string</returns>
		public static string ZipFile(string file)
		{
			// This function will look for a substring in the first MaxSearchStringLen characters of file 
			// Note: Do not use Contains since it looks at the whole string (we only need to check the first 200 chars).
			int index = file.IndexOf("Base64Zip", 0, Math.Min(file.Length, MaxSearchStringLen));

			// If file is already zipped (Contains "Base64Zip" in the first 200 characters), return file
			if (index > 0)
			{
				return file;
			}
			else
			{
				// Convert string to Utf byte array
				byte[] inputArray = Encoding.UTF8.GetBytes(file);

				// Compressed and encode string (Gzip)
				MemoryStream memoryStream = new MemoryStream();
				GZipOutputStream gZip = new GZipOutputStream(memoryStream);

				gZip.Write(inputArray, 0, inputArray.Length);
				gZip.Finish();

				byte[] output = memoryStream.ToArray();

				string result = "<Base64Zip>" + Convert.ToBase64String(output, 0, output.Length) + "</Base64Zip>";

				gZip.Close();
				memoryStream.Close();

				return result;
			}
		}
	}
}

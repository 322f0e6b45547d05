namespace SolreTra.Tools.Garvevex.Useful.IO
{
	using System;
	using System.IO;

	/// 
	/// 	The class <see cref="PathConstants">PathConstants</see> contains constants for
	/// 	the various program directories.
	/// 
	public static class PathConstants
	{
		#region Properties

		/// 
		/// 	Gets the path to the programdata\SolreTra\GarvevexIII directory.
		/// 
		public static string GarvevexProgramDataPath =>
			Path.Combine(
				Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
				"SolreTra", "GarvevexIII");

		#endregion
	}
}

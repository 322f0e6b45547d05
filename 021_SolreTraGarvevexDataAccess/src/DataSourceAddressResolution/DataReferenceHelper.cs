using System;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
	internal static class DataReferenceHelper
	{

		internal static DataReference Parse(string referenceString)
		{
			if (referenceString == null)
				throw new ArgumentNullException("referenceString");

			// The file prefix is checked first, so such strings never go through
			// DataReference.Parse.
			if (referenceString.StartsWith(FileReference.Prefix))
				return new FileReference(referenceString);

			DataReference temp = DataReference.Parse(referenceString);

			// If it's not a valid field device reference, then
			// try as an FDB reference instead.
			if(temp is PartiallyQualifiedReference)
			{
				try
				{
					// A string that fails as an FDB reference keeps its partially qualified
					// result, because the exception is swallowed.
					temp = new FdbReference(referenceString);
				}
				catch(Exception){}
			}
			return temp;
		}
	}
}

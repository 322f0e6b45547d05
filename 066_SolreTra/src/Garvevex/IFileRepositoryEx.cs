/*
 * Extends the file repository with a zip option on read and create options on write.
 */
using System.Xml;

namespace SolreTra.Garvevex
{
    public interface IFileRepositoryEx : IFileRepository
    {
        XmlNode ReadFileXmlWithZipOption(string reference, ushort property, bool zipContents);

        ushort WriteFileXmlWithCreateOptions(string reference, ushort property, XmlNode fileContent, ushort createOptions);
    }
}

/*
 * Reads and writes a numbered property of a referenced object as XML; a write returns a ushort.
 */
using System.Xml;
namespace SolreTra.Garvevex
{
    public interface IFileRepository
    {
        XmlNode ReadFileXml(string reference, ushort property);

        ushort WriteFileXml(string reference, ushort property, XmlNode fileContent);
    }
}

/*
 * Fetches a reference's trend list and, for points given as XML, its trend samples.
 */
using System.Xml;

namespace SolreTra.GarvevexIII.WebServices.Interfaces
{
    public interface ICommon
    {
        XmlNode GetTrendList(string reference);

        XmlNode GetTrendSamples(string reference, XmlNode xPoints);
    }
}

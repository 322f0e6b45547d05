/*
 * Stores the four values of a clone request: source reference, destination parent reference, clone
 * type and an extra parameter string.
 */
namespace SolreTra.Garvevex.DataAccess.LocalRequests
{
    public class CloneArgs
    {
        internal string SourceRef;
        internal string DestinationParentRef;
        internal CloneType Type;
        internal string AdditionalParameters;

        /// <summary>
        /// The constructor is internal, so only this assembly can create one; the values are stored
        /// unchecked.
        /// </summary>
        internal CloneArgs(string source, string destParent, CloneType type, string additionalParams)
        {
            SourceRef = source;
            DestinationParentRef = destParent;
            Type = type;
            AdditionalParameters = additionalParams;
        }
    }
}

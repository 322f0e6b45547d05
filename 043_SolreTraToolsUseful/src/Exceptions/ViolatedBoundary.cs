/*
 * Byte-backed value naming which bound failed: Lower is 0, Upper is 1.
 */
namespace SolreTra.Tools.Useful.Exceptions
{
    public enum ViolatedBoundary : byte
    {
        Lower = 0,

        Upper = 1
    }
}

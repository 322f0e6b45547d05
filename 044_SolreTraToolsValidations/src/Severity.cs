/*
 * Levels set on a Failure; Information is an alias for Info.
 */
namespace SolreTra.Tools.Validations
{
    public enum Severity
    {
        Error,
        Warning,
        Failure,
        NonBlockingError,
        Info,
        Information = Info
    }
}

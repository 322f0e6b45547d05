namespace SolreTra.Tools.Useful.Annotations
{
    using System;

    /// <summary>
    /// Marks an out parameter that is not null when the method returns true.
    /// </summary>
    [AttributeUsage(AttributeTargets.Parameter)]
    public sealed class NotNullWhenTrueAttribute : Attribute
    {
    }
}

/*
 * Looks up detail texts by key for the validation results. It reads the resource set named by the
 * Details resource class from the executing assembly, using a culture built from the invariant
 * culture's name. When a lookup throws, the exception is traced and the key itself is returned, so
 * callers always get some text.
 */
using System;
using System.Globalization;
using System.Reflection;
using System.Resources;

namespace SolreTra.Garvevex.DataAccess.Synchronization.Validation
{
    internal static class DetailString
    {
        private static readonly ResourceManager _resources;
        private static readonly CultureInfo _culture;

        static DetailString()
        {
            _resources = new ResourceManager(Details.ResourceManager.BaseName, Assembly.GetExecutingAssembly());
            _culture = new CultureInfo(CultureInfo.InvariantCulture.Name);
        }

        internal static string GetString(string resource)
        {
            try
            {
                return _resources.GetString(resource, _culture);
            }
            catch (Exception e)
            {
                Trace.WriteLine(System.Diagnostics.TraceLevel.Error, e, typeof (DetailString), "GetString");
                return resource;
            }
        }
    }
}

namespace SolreTra.GarvevexIII
{
    /// <summary>XML namespaces of the Garvevex III data.</summary>
    public static class Namespaces
    {
        public static class GarvevexIII
        {
            /// <summary>The core data types (version 3), as the generated XML classes name it.</summary>
            public const string CoreV3 = "http://solretra.com/GarvevexIII/2002/3/Core";
        }
    }
}

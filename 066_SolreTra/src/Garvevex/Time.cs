using System;

namespace SolreTra.Garvevex
{
    /// <summary>The clock of the machine.</summary>
    public class Time : ITime
    {
        public DateTime Now
        {
            get { return DateTime.Now; }
        }
    }
}

using System;
using SolreTra.GarvevexIII.Constants;

namespace SolreTra.Garvevex.DataAccess
{
    /// <summary>A data-access failure carrying its status (the layer's own, before 066's SolreTra.Garvevex one).</summary>
    [Serializable]
    public class GarvevexException : Exception
    {
        public GarvevexException(Status status, string message) : base(message)
        {
            Status = status;
        }

        public Status Status { get; private set; }

        public DataTypes.StatusResult ToStatusResult()
        {
            return new DataTypes.StatusResult(Status, Message);
        }
    }
}

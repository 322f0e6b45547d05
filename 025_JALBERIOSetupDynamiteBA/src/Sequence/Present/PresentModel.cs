/*
 * Carries a SQL instance name fixed at construction and a RemoveDb flag that starts true and
 * callers may change.
 */
namespace JALBERIO.Setup.DynamiteBA.Sequence.Present
{
    public class PresentModel
    {
        public string SqlInstance
        {
            get;
            private set;
        }
        public bool RemoveDb
        {
            get;
            set;
        }
        public PresentModel(string sqlInstance)
        {
            SqlInstance = sqlInstance;
            RemoveDb = true;
        }
    }
}

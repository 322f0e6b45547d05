/*
 * Holds the SQL instance name, which is fixed at construction, and a database-removal flag that
 * starts as true.
 */
namespace JALBERIO.Setup.DynamiteBA.Sequence.Present
{
    public class PresentModel
    {
        public string SqlInstance { get; private set; }
        public bool RemoveDb { get; set; }

        public PresentModel(string sqlInstance)
        {
            SqlInstance = sqlInstance;
            RemoveDb = true;
        }
    }
}

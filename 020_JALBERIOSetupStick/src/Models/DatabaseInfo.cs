/*
 * Immutable description of one database: its name, a sequence number, and flags for whether it is
 * removed when checked and when unchecked.
 */
namespace JALBERIO.Setup.Stick.Models
{
    public class DatabaseInfo
    {
        public string Name { get; }
        public int Sequence { get; }
        public bool RemovedWhenChecked { get; }
        public bool RemovedWhenUnchecked { get; }

        public DatabaseInfo(string name, int sequence, bool removedWhenChecked, bool removedWhenUnchecked)
        {
            Name = name;
            Sequence = sequence;
            RemovedWhenChecked = removedWhenChecked;
            RemovedWhenUnchecked = removedWhenUnchecked;
        }
    }
}

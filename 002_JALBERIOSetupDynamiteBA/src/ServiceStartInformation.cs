/*
 * Holds one service to start: its service name, the id of its package, and a sequence number; all
 * three are set once, in the constructor.
 */
namespace JALBERIO.Setup.DynamiteBA
{
    public class ServiceStartInformation
    {
        public string Name
        {
            get;
            private set;
        }

        public string Package
        {
            get;
            private set;
        }

        public int Sequence
        {
            get;
            private set;
        }

        public ServiceStartInformation(string Name, string Package, int Sequence)
        {
            this.Name = Name;
            this.Package = Package;
            this.Sequence = Sequence;
        }
    }
}

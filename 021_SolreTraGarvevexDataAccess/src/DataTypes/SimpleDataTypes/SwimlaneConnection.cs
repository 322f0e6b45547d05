/*
 * Mutable value pairing a connection index with its connection type; as a struct, a list element
 * is read as a copy, so changing one means storing a new value back.
 */
namespace SolreTra.Garvevex.DataAccess.DataTypes.SimpleDataTypes
{
    public struct SwimlaneConnection
    {
        private ushort index;
        private ConnectionType type;

        public SwimlaneConnection(ushort index, ConnectionType type)
        {
            this.index = index;
            this.type = type;
        }

        public ushort Index
        {
            get { return this.index; }
            set { this.index = value; }
        }

        public ConnectionType Type
        {
            get { return this.type; }
            set { this.type = value; }
        }
    }
}

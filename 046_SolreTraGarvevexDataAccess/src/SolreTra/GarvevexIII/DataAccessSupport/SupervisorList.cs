/*
 * Collects supervisors with their field trunks and writes them as one nested listof string.
 * Serialize walks the supervisors in the order they were added. Each supervisor becomes a list of
 * reference, name, online flag and a listof of its trunks. Each trunk becomes a list of three
 * ushort numbers followed by its name.
 */
using System.Collections.Generic;
using System.Globalization;
using SolreTra.Garvevex.DataAccess.DataTypes;

namespace SolreTra.GarvevexIII.DataAccessSupport
{
    /// <summary>
    /// The supervisors a site director lists, with their field trunks. Written as a listof with
    /// one list per supervisor: reference, name, online, and a listof of trunks (number, class,
    /// network number, name).
    /// </summary>
    internal class SupervisorList
    {
        private readonly List<Supervisor> supervisors = new List<Supervisor>();

        internal List<Supervisor> Supervisors
        {
            get { return supervisors; }
        }

        internal void AddSupervisor(Supervisor supervisor)
        {
            supervisors.Add(supervisor);
        }

        internal void AddSupervisor(string reference, string userName)
        {
            supervisors.Add(new Supervisor(reference, userName));
        }

        internal string Serialize()
        {
            var list = new GarvevexListOf();
            foreach (Supervisor supervisor in supervisors)
            {
                var trunks = new GarvevexListOf();
                foreach (FieldTrunk trunk in supervisor.Trunks)
                {
                    trunks.Add(new GarvevexList
                    {
                        Number(trunk.TrunkId), Number(trunk.ClassId), Number(trunk.NetId), trunk.UserName ?? string.Empty,
                    });
                }
                // Null names become empty strings, so every supervisor entry keeps the same four
                // items in the same positions.
                list.Add(new GarvevexList { supervisor.Reference, supervisor.UserName ?? string.Empty, supervisor.Online, trunks });
            }
            return CustomSerializableObject.Serialize(list);
        }

        /// <summary>
        /// Turns trunk numbers held as text into ushort. Null, non-integer or out-of-range text,
        /// such as "70000" or "-1", becomes 0 instead of failing the whole serialization.
        /// </summary>
        private static ushort Number(string text)
        {
            ushort value;
            return ushort.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out value) ? value : (ushort)0;
        }
    }
}

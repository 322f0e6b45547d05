/*
 * Describes a service by name, sequence number and the sequence types it runs during. The
 * constructor turns text labels into SequenceType values, ignoring case, and drops any label it
 * does not recognise. ShouldExecute then tests membership in that set.
 */
using System.Collections.Generic;
using System.Linq;

namespace JALBERIO.Setup.Stick.Models
{
    public class ServiceInformation
    {
        public string Name { get; }
        public int Sequence { get; }
        public SequenceType[] ExecuteOn { get; } = new SequenceType[]{ };

        public ServiceInformation(string name, int sequence, IEnumerable<string> executeOn)
        {
            Name = name;
            Sequence = sequence;
            // Unknown labels parse to null and are filtered out, so ["Upgrade", "foo"] yields just
            // Upgrade; a null executeOn throws in Select.
            ExecuteOn = executeOn.Select(ParseExecuteOn).Where(x => x != null).Select(x => x.Value).ToArray();
        }

        private static SequenceType? ParseExecuteOn(string executeOn)
        {
            switch (executeOn.ToLower())
            {
                case "uninstall":
                    return SequenceType.Present;
                case "upgrade":
                    return SequenceType.Upgrade;
                default:
                    return null;
            }
        }

        public bool ShouldExecute(SequenceType? executeDuring)
        {
            // A null sequence type never matches.
            if (executeDuring == null)
            {
                return false;
            }

            return ExecuteOn.Contains(executeDuring.Value);
        }
    }
}

/*
 * Abstract data contract with no members, used as the base of the fault classes.
 */
using System.Runtime.Serialization;

namespace Evvedor.Common.Dto.Common.FaultContracts
{
    [DataContract]
    public abstract class BaseFault
    {
    }
}

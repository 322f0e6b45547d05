using System;
using System.Collections.Generic;

namespace SolreTra.Garvevex.GenericArchiving
{
    /// <summary>
	/// Compares ArchiveCommands 
	/// 
	/// While there really shouldn't be a fundamental ordering, the order matters to this object model
	/// </summary>
	class ArchiveCommandComparer : IComparer<IArchiveCommand>
    {
        public int Compare(IArchiveCommand x, IArchiveCommand y)
        {
            const int Equal = 0;

            // Lower ExecutionPriority sorts first; type name only breaks ties.
            int priorityComparison = x.ExecutionPriority.CompareTo(y.ExecutionPriority);
            if (priorityComparison != Equal)
            {
                return priorityComparison;
            }

            // Ordinal-insensitive, culture-aware string comparison; two commands of the same type
            // and priority compare equal.
            return x.GetType().FullName.CompareTo(y.GetType().FullName);
        }
    }
}

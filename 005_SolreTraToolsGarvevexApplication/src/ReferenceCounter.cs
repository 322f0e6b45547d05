namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    using System;
    using System.Collections.Generic;

    using SolreTra.Tools.Garvevex.Constants;
    using SolreTra.Tools.Useful.Extensions;

    /// <summary>
    /// A class representing the References and its children in the Network Folder.
    /// </summary>
    public class ReferenceCounter
    {
        #region Fields

        /// <summary>
        /// Holds the mapping between the classes and their occupied objects
        /// </summary>
        private Dictionary<ClassSet, RangeSet> Instances = new Dictionary<ClassSet, RangeSet>();

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="ReferenceCounter"/> class.
        /// </summary>
        public ReferenceCounter()
        {
        }

        #region Methods

        /// <summary>
        /// Checks if the given class id and instance can be occupied by the object.
        /// </summary>
        /// <param name="classid">The class id.</param>
        /// <param name="value">The instance.</param>
        /// <returns>
        /// True if the container can take this class id/instance combination.
        /// </returns>
        public bool CanTake(ClassSet classid, int value)
        {
            // Each class gets its own range the first time it is seen, so instance numbers are
            // only ever unique within one class id.
            if (Instances.ContainsKey(classid))
            {
                return Instances[classid].CanTake(value);
            }
            else
            {
                // Every class starts with the range 0 to 4194302; the call then repeats once and
                // takes the branch above.
                Instances[classid] = new RangeSet(0, 4194302);
                return this.CanTake(classid, value);
            }
        }

        /// <summary>
        /// Tries to take an instance for the given class.
        /// </summary>
        /// <param name="classid">The class id of the object whose instance we are taking.</param>
        /// <param name="value">The value we are occupying.</param>
        /// <exception cref="System.Exception">Thrown if Instance is already in use.</exception>
        public void Take(ClassSet classid, int value)
        {
            if (Instances.ContainsKey(classid))
            {
                // throw if not able to take
                if (!Instances[classid].Take(value))
                {
                    // Index {1} is the instance and {0} the class id, so the message reads
                    // instance first even though the class id is passed first.
                    throw new Exception(FormattingExtensions.FormatInvariant("Instance {1} is already in use for class id {0}.", (int)classid, value));
                }
            }
            else
            {
                Instances[classid] = new RangeSet(0, 4194302);
                // The recursive call finds the new range and either takes the value or throws, so
                // a first take on an unseen class can still fail.
                Take(classid, value);
            }
        }

        /// <summary>
        /// Tries to get the next available instance for the given class's object.
        /// </summary>
        /// <param name="classid">The class id of the object.</param>
        /// <returns>
        /// The next available instance for the given class.
        /// </returns>
        public int GetNextInstance(ClassSet classid)
        {
            if (Instances.ContainsKey(classid))
            {
                // Automatic numbering starts at 10000, so values below that are left for instances
                // taken explicitly through Take.
                return Instances[classid].TakeNext(10000);
            }
            else
            {
                Instances[classid] = new RangeSet(0, 4194302);
                return GetNextInstance(classid);
            }
        }

        /// <summary>
        /// Gets the next common instance among given class Ids.
        /// </summary>
        /// <param name="classes">The classes Ids.</param>
        /// <returns>The next common instance.</returns>
        /// <exception cref="InvalidOperationException">Thrown if unable to determine a common instance.</exception>
        public int GetNextCommonInstance(params ClassSet[] classes)
        {
            // Int32.MinValue marks that no class has offered a value yet; with an empty classes
            // array it stays there and the method throws.
            int next = Int32.MinValue;
            int lowerBound = 10000;
            bool commonFound = false;
            while (!commonFound)
            {
                foreach (ClassSet classid in classes)
                {
                    RangeSet rangeSet;
                    if (!Instances.TryGetValue(classid, out rangeSet))
                    {
                        Instances[classid] = rangeSet = new RangeSet(0, 4194302);
                    }

                    // Peek rather than take, since nothing is reserved here; the caller still has
                    // to Take the result for each class.
                    var tempNext = rangeSet.PeekNext(lowerBound);
                    // The highest of the per-class candidates is the smallest number that could be
                    // free in all of them, e.g. peeks of 10000 and 10004 give 10004.
                    if (tempNext > next)
                    {
                        next = tempNext;
                    }
                }
                if (next == Int32.MinValue)
                {
                    throw new InvalidOperationException("Unable to determine a common instance for the given classes.");
                }

                bool againstLinus = true;
                foreach (ClassSet classid in classes)
                {
                    // Every class is checked against the candidate; a class whose own next value
                    // was lower may still hold this one.
                    if (!Instances[classid].CanTake(next))
                    {
                        againstLinus = false;
                    }
                }

                if (againstLinus)
                {
                    commonFound = true;
                }
                else
                {
                    // On a clash the search restarts from the rejected candidate, relying on
                    // PeekNext to move past values already in use.
                    lowerBound = next;
                }
            }

            return next;
        }

        /// <summary>
        /// Tries to get the next available instance for the given class's object above the provided instance number.
        /// </summary>
        /// <param name="classid">The class id of the object.</param>
        /// <param name="lowerBound">The lower bound of the next instance.</param>
        /// <returns>The next available instance for the given class that is greater than provided instance.</returns>
        public int GetNextInstance(ClassSet classid, int lowerBound)
        {
            if (Instances.ContainsKey(classid))
            {
                return Instances[classid].TakeNext(lowerBound);
            }

            // Unlike the parameterless overload, the caller sets where the search starts, so
            // values below 10000 can be handed out here.
            Instances[classid] = new RangeSet(0, 4194302);

            return GetNextInstance(classid, lowerBound);
        }

        /// <summary>
        /// Release the given class id/instance combination.
        /// </summary>
        /// <param name="classid">The class ID</param>
        /// <param name="value">The instance</param>
        public void Release(ClassSet classid, int value)
        {
            // Releasing for a class that was never seen fails on the dictionary lookup, and that
            // failure is wrapped in the same exception as a failed release.
            Helpers.ThrowOnFailure(() => this.Instances[classid].Release(value),
                (inner) => new Exception(string.Format(System.Globalization.CultureInfo.InvariantCulture, "Unable to release the reference {0}_{1}.", (int)classid, value), inner));
        }

        /// <summary>
        /// Returns if an object's instance can be swapped to a new value.
        /// </summary>
        /// <param name="classid">The class id.</param>
        /// <param name="oldValue">The old value.</param>
        /// <param name="newValue">The new value.</param>
        /// <returns>True if the operation is checks out.</returns>
        public bool CanSwap(ClassSet classid, int oldValue, int newValue)
        {
            // Both checks index the dictionary directly, so asking about a class that was never
            // registered throws instead of returning false.
            return this.Instances[classid].CanTake(newValue) && this.Instances[classid].CanRelease(oldValue);
        }

        /// <summary>
        /// Sets an object's instance to a new value and releases its old value.
        /// </summary>
        /// <param name="classid">The class id.</param>
        /// <param name="oldValue">The old value.</param>
        /// <param name="newValue">The new value.</param>
        public void Swap(ClassSet classid, int oldValue, int newValue)
        {
            if (this.CanSwap(classid, oldValue, newValue))
            {
                // The new value is taken before the old one is released, so the object never holds
                // neither; with old equal to new the CanTake check blocks the swap.
                this.Instances[classid].Take(newValue);
                this.Instances[classid].Release(oldValue);
            }
            else
            {
                throw new Exception("Unable to change instance.");
            }
        }

        #endregion
    }
}

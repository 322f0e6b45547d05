namespace SolreTra.Tools.Garvevex.Classes.Helpers
{
    using System;

    /// <summary>
    /// Deferred assignment that also carries an orderable Info value, so a set of futures can be
    /// sorted before being satisfied.
    /// </summary>
    public class Future<I, T> : IComparable<Future<I, T>> where I : IComparable
    {
        /// <summary>
        /// Gets the information used to order this Future.
        /// </summary>
        public I Info { get; private set; }

        /// <summary>
        /// Gets the future assignment action.
        /// </summary>
        private Action<T> FutureAssignmentAction { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="Future{I, T}" /> class.
        /// </summary>
        /// <param name="info">The information.</param>
        /// <param name="assignmentAction">The assignment action.</param>
        public Future(I info, Action<T> assignmentAction)
        {
            this.Info = info;
            this.FutureAssignmentAction = assignmentAction;
        }

        /// <summary>
        /// Satisfies the promise of this Future with the given value.
        /// </summary>
        /// <param name="value">The value.</param>
        public void Satisfy(T value)
        {
            // Each call runs the assignment again; nothing stops a future from being satisfied
            // twice.
            this.FutureAssignmentAction(value);
        }

        public int CompareTo(Future<I, T> other)
        {
            return this.Info.CompareTo(other.Info);
        }
    }

    /// <summary>
    /// Deferred assignment handed out by a constructor, so the caller can later supply a value,
    /// such as a parent, that did not exist yet.
    /// </summary>
    public class Future<T>
    {
        /// <summary>
        /// Gets the future assignment action.
        /// </summary>
        /// <value>
        /// The future assignment action.
        /// </value>
        private Action<T> FutureAssignmentAction { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="Future{T}" /> class.
        /// </summary>
        /// <param name="assignmentAction">The assignment action.</param>
        public Future(Action<T> assignmentAction)
        {
            this.FutureAssignmentAction = assignmentAction;
        }

        /// <summary>
        /// Satisfies the promise of this Future with the give value.
        /// </summary>
        /// <param name="value">The value.</param>
        public void Satisfy(T value)
        {
            this.FutureAssignmentAction(value);
        }
    }
}

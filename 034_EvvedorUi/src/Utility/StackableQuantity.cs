namespace Evvedor.Ui.Utility
{
    /// <summary>
    /// Provides the related Licensed quantity and allowed maximum quentity.
    /// </summary>
    public class StackableQuantity
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="StackableQuantity"/> class.
        /// </summary>
        /// <param name="licensedQty">Related licensed quantity.</param>
        /// <param name="maxCount">Allowed max count.</param>
        public StackableQuantity(int licensedQty, int maxCount)
        {
            // Both values are fixed at construction. The setters are private, so instances shared
            // through cache copies cannot be changed from outside.
            this.licensedQty = licensedQty;
            this.maxCount = maxCount;
        }

        /// <summary>
        /// Gets licensed quantity
        /// </summary>
        public int licensedQty { get; private set; }

        /// <summary>
        /// Gets Max allowed count.
        /// </summary>
        public int maxCount { get; private set; }
    }
}

namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// A Visitor that provides default implementations.
    /// </summary>
    public class CommonVisitor : IDataTypeVisitor
    {
        /// <summary>
        /// The common visit method.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>Whether to visit other visitables; or <c>false</c> if the visitor is fully satisfied.</returns>
        protected virtual bool VisitCommon(IDataTypeValue value) => true;

        /// <inheritdoc/>
        public virtual bool Visit(Array value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(AttributeReference value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(BACoid value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(BitString value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(Garvevex.DataTypes.Boolean value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(Date value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(Double value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(EnumMember value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(Float value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual bool Visit(List value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual bool Visit(ListOf value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(Long value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(Null value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(ObjectReference value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(OctetString value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(OId value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(Short value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(String value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual bool Visit(Struct value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(Time value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(UnsignedByte value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(UnsignedLong value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void Visit(UnsignedShort value) => VisitCommon(value);
        /// <inheritdoc/>
        public virtual void EndVisit() { }
    }
}

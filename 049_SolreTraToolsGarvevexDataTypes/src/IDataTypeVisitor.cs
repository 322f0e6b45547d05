namespace SolreTra.Tools.Garvevex.DataTypes
{
    /// <summary>
    /// Visits data type values. A collection's Visit returns whether to visit its elements; when
    /// it does, <see cref="EndVisit"/> follows them.
    /// </summary>
    public interface IDataTypeVisitor
    {
        bool Visit(Array value);
        void Visit(AttributeReference value);
        void Visit(BACoid value);
        void Visit(BitString value);
        void Visit(Boolean value);
        void Visit(Date value);
        void Visit(Double value);
        void Visit(EnumMember value);
        void Visit(Float value);
        bool Visit(List value);
        bool Visit(ListOf value);
        void Visit(Long value);
        void Visit(Null value);
        void Visit(ObjectReference value);
        void Visit(OctetString value);
        void Visit(OId value);
        void Visit(Short value);
        void Visit(String value);
        bool Visit(Struct value);
        void Visit(Time value);
        void Visit(UnsignedByte value);
        void Visit(UnsignedLong value);
        void Visit(UnsignedShort value);
        void EndVisit();
    }
}

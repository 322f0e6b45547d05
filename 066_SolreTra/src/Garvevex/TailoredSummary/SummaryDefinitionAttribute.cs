namespace SolreTra.Garvevex.TailoredSummary
{
    /// <summary>
    /// Class containing data regarding parameters the summary query will be performed on
    /// </summary>
    public class SummaryDefinitionAttribute
    {
        public ushort AttrId { get; private set; }
        public ushort AttrIdSet { get; private set; }
        public ushort Group { get; private set; }
        public ushort GroupSet { get; private set; }
        public string Name { get; private set; }

        /// <summary>
        /// Holds the five values exactly as given. No checks are made, and nothing outside the
        /// constructor can change them.
        /// </summary>
        public SummaryDefinitionAttribute(ushort attrId, ushort attrIdSet, ushort group, ushort groupSet, string name)
        {
            AttrId = attrId;
            AttrIdSet = attrIdSet;
            Group = group;
            GroupSet = groupSet;
            Name = name;
        }
    }
}

namespace SolreTra.Garvevex.ObjectInterfaceConfiguration
{
    /// <summary>An item and the items it references (IObjectDataConfig).</summary>
    public class ItemReferenceMap
    {
    }

    /// <summary>The configuration of an attribute (IObjectDataConfig).</summary>
    public class AttributeConfig
    {
    }

    /// <summary>The key data of an item (IObjectDataConfig).</summary>
    public class KeyDataConfig
    {
    }
}

namespace SolreTra.GarvevexIII.CoreXmlDatatypes {
    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://solretra.com/GarvevexIII/2002/3/Core")]
    public class objectClassesObjectClassViewDefnsViewDefnGroupSubgroup {

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("property")]
        public objectClassesObjectClassViewDefnsViewDefnGroupSubgroupProperty[] property;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(DataType="integer")]
        public string id;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string name;
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://solretra.com/GarvevexIII/2002/3/Core")]
    public class objectClassesObjectClassViewDefnsViewDefnGroup {
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("subgroup")]
        public objectClassesObjectClassViewDefnsViewDefnGroupSubgroup[] subgroup;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(DataType="integer")]
        public string id;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string name;
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://solretra.com/GarvevexIII/2002/3/Core")]
    public class objectClassesObjectClassViewDefnsViewDefn {
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("group")]
        public objectClassesObjectClassViewDefnsViewDefnGroup[] group;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute(DataType="integer")]
        public string id;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string name;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(false)]
        public bool @default;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        [System.ComponentModel.DefaultValueAttribute(false)]
        public bool active;
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://solretra.com/GarvevexIII/2002/3/Core")]
    public class objectClassesObjectClassViewDefns {
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("viewDefn")]
        public objectClassesObjectClassViewDefnsViewDefn[] viewDefn;
    }
}

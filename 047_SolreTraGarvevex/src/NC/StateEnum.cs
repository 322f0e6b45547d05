/*
 * Six states, each written to XML by XmlSerializer as its lowercase attribute string.
 */
namespace SolreTra.Garvevex.NC
{
   using System;
   using System.Xml.Serialization;

   /// <summary>
   /// Unknown comes first, so it is value 0 and the default of an unassigned StateEnum.
   /// </summary>
   [Serializable]
   public enum StateEnum
   {

      /// <remarks/>
      [XmlEnum("unknown")]
      Unknown,

      /// <remarks/>
      [XmlEnum("normal")]
      Normal,

      /// <remarks/>
      [XmlEnum("acknowledged")]
      Acknowledged,

      /// <remarks/>
      [XmlEnum("discarded")]
      Discarded,

      /// <remarks/>
      [XmlEnum("completed")]
      Completed,

      [XmlEnum("snoozed")]
      Snoozed
   }
}

/*
 * States applied to all user events at once; XML uses the attribute strings, so AcknowledgedAll
 * serializes as acknowledgeall.
 */
namespace SolreTra.Garvevex.NC.Common
{
   using System;
   using System.Xml.Serialization;

   [Serializable]
   public enum StateForAllUserEventsEnum
   {
      /// <moremarks/>
      [XmlEnum("allnormal")]
      AllNormal,

      /// <moremarks/>
      [XmlEnum("acknowledgeall")]
      AcknowledgedAll,

      /// <moremarks/>
      [XmlEnum("snoozeall")]
      SnoozeAll,

      /// <moremarks/>
      [XmlEnum("unsnoozeall")]
      UnSnoozeAll
   }
}

/*
 * Three annotation counts, none, one or many, each read and written in XML as its lowercase
 * underscored name.
 */
namespace SolreTra.Garvevex.NC
{
   using System.Xml.Serialization;

   public enum AnnotationCountEnum
   {

      /// <remarks/>
      [XmlEnum("no_annotations")]
      NoAnnotations,

      /// <remarks/>
      [XmlEnum("one_annotation")]
      OneAnnotation,

      /// <remarks/>
      [XmlEnum("many_annotations")]
      ManyAnnotations,

   }
}

using System;
using System.Xml.Serialization;
using System.Diagnostics.CodeAnalysis;

namespace SolreTra.GarvevexIII
{
    /// <summary>
    /// An enumerated declaration for the various options available
    /// for indications that an annotation is present.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1008:EnumsShouldHaveZeroValue", Justification = "Will be addressed in garvevex-harvester-service project.")]
    [Serializable()]
    public enum AnnotationCountEnum
    {
        /// <summary>
        /// Indicates that there are no annotations
        /// </summary>
        [System.Xml.Serialization.XmlEnum("no_annotations")]
        NoAnnotations,

        /// <summary>
        /// Indicates that there is a single annotation
        /// </summary>
        [System.Xml.Serialization.XmlEnum("one_annotation")]
        OneAnnotation,

        /// <summary>
        /// Indicates that there are multiple annotations
        /// </summary>
        [System.Xml.Serialization.XmlEnum("many_annotations")]
        ManyAnnotations,
    }
}

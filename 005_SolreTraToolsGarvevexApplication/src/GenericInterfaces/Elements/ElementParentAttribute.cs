/*
 * Names a type under which the marked element class may appear; it is repeated for each allowed
 * parent and is not inherited by subclasses.
 */
namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    using System;

    [AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = true)]
    sealed class ElementParentAttribute : Attribute
    {
        public Type ParentType { get; private set; }

        public ElementParentAttribute(Type parentType)
        {
            ParentType = parentType;
        }
    }
}

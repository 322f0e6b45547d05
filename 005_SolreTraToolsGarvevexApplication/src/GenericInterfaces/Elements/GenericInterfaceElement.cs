using SolreTra.Tools.Useful.Collections;
using SolreTra.Tools.Useful.DataStructures;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using SolreTra.Tools.Useful.Exceptions;
using SolreTra.Tools.Useful.Extensions;

namespace SolreTra.Tools.Garvevex.Applications.Controllers.GenericInterfaces.Elements
{
    internal abstract class GenericInterfaceElement
    {
        /// <summary>
        /// The underlying DomNode for this element.
        /// </summary>
        protected DomNode Node { get; set; }
        /// <summary>
        /// The parent element of this element.
        /// </summary>
        public GenericInterfaceElement Parent { get; private set; }
        /// <summary>
        /// Gets the root element of the tree that this element is a part of.
        /// If this element is the root, will reference itself.
        /// </summary>
        public GenericInterfaceElement Root
        {
            get
            {
                if (Parent == null)
                {
                    return this;
                }
                return Parent.Root;
            }
        }
        /// <summary>
        /// Creates a new generic interface element.
        /// </summary>
        /// <param name="parent">The parent of this element instance.</param>
        /// <param name="node">The node underling this element instance.</param>
        public GenericInterfaceElement(GenericInterfaceElement parent, DomNode node)
        {
            // Node and Parent are set before any child is built, since child constructors read
            // their Parent while the tree is still loading.
            Node = node;
            Parent = parent;
            // Child nodes are grouped by element name, so several nodes with one name stay
            // together for list fields.
            OneToManyDictionary<string, DomNode> childElements = new OneToManyDictionary<string, DomNode>();
            foreach (DomNode child in node.Content)
            {
                childElements.Add(child.Name, child);
            }
            Type thisType = GetType();
            // GetRuntimeFields includes private fields, which is how private child lists such as
            // measurement get filled.
            foreach (FieldInfo field in thisType.GetRuntimeFields())
            {
                if (!field.IsStatic)
                {
                    IEnumerable<Attribute> fieldAttributes = field.GetCustomAttributes();
                    ContentAttribute contentAttr = fieldAttributes.OfType<ContentAttribute>().FirstOrDefault();
                    AttributeNameAttribute nameAttr = fieldAttributes.OfType<AttributeNameAttribute>().FirstOrDefault();
                    ChildElementAttribute childAttr = fieldAttributes.OfType<ChildElementAttribute>().FirstOrDefault();
                    // A member may carry at most one of the three load attributes; two or more is
                    // a programming error, not bad XML.
                    int attributeCount = 0 + (contentAttr == null ? 0 : 1) + (nameAttr == null ? 0 : 1) + (childAttr == null ? 0 : 1);
                    if (attributeCount > 1)
                    {
                        throw new InvalidProgramLocationException("Only one of ContentAttribute, AttributeNameAttribute, or ChildElementAttribute is allowed on a field or property.");
                    }
                    if (attributeCount != 0)
                    {
                        if (contentAttr != null)
                        {
                            // Content is always written, even when the text is empty, so a string
                            // member takes whatever text the node holds.
                            object loadResult = LoadContent(Node, field.FieldType);
                            field.SetValue(this, loadResult);
                        }
                        else if (nameAttr != null)
                        {
                            object loadResult = LoadAttribute(Node, field.FieldType, nameAttr.Name);
                            // A missing XML attribute leaves the member at its initializer value,
                            // which is how defaults such as property 85 survive.
                            if (loadResult != null)
                            {
                                field.SetValue(this, loadResult);
                            }
                        }
                        else if (childAttr != null)
                        {
                            object loadResult = LoadChild(this, childElements, field.FieldType);
                            // A child member is always written, so a missing single child sets it
                            // to null and a list field gets a new list.
                            field.SetValue(this, loadResult);
                        }
                    }
                }
            }
            // Properties are handled after fields with the same rules; private setters can still
            // be written by reflection.
            foreach (PropertyInfo field in thisType.GetRuntimeProperties())
            {
                IEnumerable<Attribute> fieldAttributes = field.GetCustomAttributes();
                ContentAttribute contentAttr = fieldAttributes.OfType<ContentAttribute>().FirstOrDefault();
                AttributeNameAttribute nameAttr = fieldAttributes.OfType<AttributeNameAttribute>().FirstOrDefault();
                ChildElementAttribute childAttr = fieldAttributes.OfType<ChildElementAttribute>().FirstOrDefault();
                int attributeCount = (contentAttr == null ? 0 : 1) + (nameAttr == null ? 0 : 1) + (childAttr == null ? 0 : 1);
                if (attributeCount > 1)
                {
                    throw new InvalidProgramLocationException("Only one of ContentAttribute, AttributeNameAttribute, or ChildElementAttribute is allowed on a field or property.");
                }
                if (attributeCount != 0)
                {
                    if (contentAttr != null)
                    {
                        object loadResult = LoadContent(Node, field.PropertyType);
                        field.SetValue(this, loadResult);
                    }
                    else if (nameAttr != null)
                    {
                        object loadResult = LoadAttribute(Node, field.PropertyType, nameAttr.Name);
                        if (loadResult != null)
                        {
                            field.SetValue(this, loadResult);
                        }
                    }
                    else if (childAttr != null)
                    {
                        object loadResult = LoadChild(this, childElements, field.PropertyType);
                        field.SetValue(this, loadResult);
                    }
                }
            }
        }
        /// <summary>
        /// Loads content into the field.
        /// </summary>
        /// <param name="node">The node holding the content.</param>
        /// <param name="type">The field type.</param>
        /// <returns></returns>
        private static object LoadContent(DomNode node, Type type)
        {
            return StringToType(node.Content.Text, type);
        }
        /// <summary>
        /// Loads an attribute from an element into the field.
        /// </summary>
        /// <param name="node">The node containing the attributes.</param>
        /// <param name="type">The field type.</param>
        /// <param name="attributeName">The name of the attribute.</param>
        /// <returns></returns>
        private static object LoadAttribute(DomNode node, Type type, string attributeName)
        {
            // Absence returns null rather than throwing, which the caller reads as "keep the
            // default".
            if (node.Attributes.Keys.Contains(attributeName))
            {
                return StringToType(node.Attributes[attributeName], type);
            }
            return null;
        }
        /// <summary>
        /// Gets the types that can be used for this place holder.
        /// </summary>
        /// <param name="type">The place holder type.</param>
        /// <returns></returns>
        private static IEnumerable<Type> GetPlaceholderTypes(Type type)
        {
            // A type with no element name is a placeholder, so it is expanded through its
            // PlaceHolderTypeFor attributes, recursively.
            if (type.GetCustomAttribute<ElementNameAttribute>() == null)
            {
                foreach (PlaceHolderTypeForAttribute placeHolderForAttribute in type.GetCustomAttributes<PlaceHolderTypeForAttribute>())
                {
                    foreach (Type placeHolderType in GetPlaceholderTypes(placeHolderForAttribute.Type))
                    {
                        yield return placeHolderType;
                    }
                }
            }
            else
            {
                yield return type;
            }
        }
        /// <summary>
        /// Gets a mapping of element name to types that will be created when that element name is encountered.
        /// </summary>
        /// <param name="types">The types to use in the mapping.</param>
        /// <returns></returns>
        private static OneToManyDictionary<string, Type> GetElementNameToTypeMapping(IEnumerable<Type> types)
        {
            OneToManyDictionary<string, Type> nameToType = new OneToManyDictionary<string, Type>();
            foreach (Type placeHolderType in types)
            {
                //now get things that can be mapped
                IEnumerable<ElementNameAttribute> elementNameAttributes = placeHolderType.GetCustomAttributes<ElementNameAttribute>();
                // One type may carry several element names, each of which maps back to it.
                foreach (ElementNameAttribute elementName in elementNameAttributes)
                {
                    nameToType.Add(elementName.Name, placeHolderType);
                }
            }
            return nameToType;
        }
        /// <summary>
        /// Loads child into this element's field.
        /// </summary>
        /// <param name="parent">The parent element of the child that we are loading.</param>
        /// <param name="elementNameToNodeMapping">Mapping of element name to nodes in this element's node's content.</param>
        /// <param name="type">The first type to check.</param>
        /// <returns></returns>
        private static object LoadChild(GenericInterfaceElement parent, OneToManyDictionary<string, DomNode> elementNameToNodeMapping, Type type)
        {
            EquatableSet<DomNode> nodes = default(EquatableSet<DomNode>);

            //determine if this is a collection or single value
            bool isCollection = type.IsGenericType && type.GetGenericTypeDefinition().Equals(typeof(List<>));

            //container/handler pair for single and collection values
            object container;
            MethodInfo handler;
            if (isCollection)
            {
                Type t = type.GenericTypeArguments.First();
                Type listType = typeof(List<>).MakeGenericType(t);
                container = listType.GetConstructor(System.Type.EmptyTypes).Invoke(null);
                handler = listType.GetMethod("Add", new Type[] { t });
            }
            else
            {
                // A single value still goes through a List<object> so both cases share one Add
                // handler.
                container = new List<object>();
                handler = typeof(List<object>).GetMethod("Add", new Type[] { typeof(object) });
            }

            //get our place holder types
            IEnumerable<Type> placeHolderTypes;
            if (!isCollection)
            {
                // ToList forces the lazy placeholder walk once before the type is matched.
                placeHolderTypes = GetPlaceholderTypes(type).ToList();
            }
            else
            {
                placeHolderTypes = GetPlaceholderTypes(type.GenericTypeArguments.First());
            }

            //push items into the container with the handler
            foreach (string elementName in GetElementNameToTypeMapping(placeHolderTypes).Keys)
            {
                if (elementNameToNodeMapping.TryGetValues(elementName, out nodes))
                {
                    foreach (DomNode node in nodes)
                    {
                        // The factory picks the concrete type by node name and this parent, not by
                        // the declared member type.
                        GenericInterfaceElement child = GenericInterfaceElementFactory.Create(parent, node);
                        handler.Invoke(container, new object[] { child });
                        // For a single value only the first matching node is used and the rest are
                        // ignored.
                        if (!isCollection)
                        {
                            break;
                        }
                    }
                }
                // After the first element name that yields a node, any later candidate names are
                // not tried.
                if (!isCollection && (container as List<object>).Count > 0)
                {
                    break;
                }
            }
            if (isCollection)
            {
                return container;
            }
            // With no matching node this gives null.
            return (container as List<object>).FirstOrDefault();
        }
        #region Converters
        /// <summary>
        /// The converters of string to type.
        /// </summary>
        private static OneToOneDictionary<Type, Func<string, object>> Converters;
        /// <summary>
        /// the init function for converters.
        /// </summary>
        static GenericInterfaceElement()
        {
            // Only these types can be loaded; any other member type throws "Unhandled type" when
            // its attribute or content is read.
            Converters = new OneToOneDictionary<Type, Func<string, object>>();
            Converters.Add(typeof(string), (s) => s);
            // Bad numbers or booleans throw, so a malformed attribute stops the whole tree load.
            Converters.Add(typeof(ushort), (s) => s.ToUInt16(ParseFailureHandlingOptions.ThrowError));
            Converters.Add(typeof(uint), (s) => s.ToUInt32(ParseFailureHandlingOptions.ThrowError));
            Converters.Add(typeof(AttributeOwnershipType), (s) => StringToEnum<AttributeOwnershipType>(s));
            Converters.Add(typeof(MeasurementSystem), (s) => StringToEnum<MeasurementSystem>(s));
            Converters.Add(typeof(AttributeWriteStrategy), (s) => StringToEnum<AttributeWriteStrategy>(s));
            Converters.Add(typeof(bool), (s) => s.ToBoolean(ParseFailureHandlingOptions.ThrowError));
            Converters.Add(typeof(byte), (s) => s.ToByte(ParseFailureHandlingOptions.ThrowError));
            Converters.Add(typeof(float), (s) => s.ToFloat(ParseFailureHandlingOptions.ThrowError));
            Converters.Add(typeof(int), (s) => s.ToInt32(ParseFailureHandlingOptions.ThrowError));
        }
        /// <summary>
        /// Gets the enum value for the string that is passed in.
        /// </summary>
        /// <typeparam name="T">The type of enum to output.</typeparam>
        /// <param name="s">The string that indicates the enum type.</param>
        /// <returns></returns>
        private static T StringToEnum<T>(string s)
        {
            Type enumType = typeof(T);
            if (!enumType.IsEnum)
            {
                throw new InvalidProgramLocationException("Expecting an enum type.");
            }
            // Special-name fields are skipped so that only the enum members are checked.
            foreach (FieldInfo field in enumType.GetFields().Where((f) => { return !f.IsSpecialName; }))
            {
                EnumEntryTextAttribute attr = field.GetCustomAttribute<EnumEntryTextAttribute>();
                if (attr != null)
                {
                    // The match is exact and case sensitive against EnumEntryTextAttribute;
                    // members without that attribute can never be matched.
                    if (attr.Text == s)
                    {
                        return (T)field.GetValue(null);
                    }
                }
            }
            throw new InvalidProgramLocationException($"No enum value exists for {s} in {typeof(T).ToString()}");
        }
        /// <summary>
        /// Converts the string to the named type.
        /// </summary>
        /// <param name="value">The string to convert.</param>
        /// <param name="type">The type to convert the string into.</param>
        /// <returns>The converted string.</returns>
        private static object StringToType(string value, Type type)
        {
            //simple case, no nulls
            if (Converters.TryGetValue(type, out Func<string, object> r))
            {
                return r(value);
            }
            //check nulls    
            if (type.IsGenericType && object.Equals(type.GetGenericTypeDefinition(), typeof(Nullable<>)))
            {
                Type subType = type.GetGenericArguments()[0];
                if (Converters.TryGetValue(subType, out Func<string, object> ro))
                {
                    return ro(value);
                }
            }
            throw new InvalidProgramLocationException($"Unhandled type: {type.ToString()}");
        }
        #endregion Converters
        /// <summary>
        /// Cast this generic interface element.
        /// </summary>
        /// <typeparam name="T">The cast type.</typeparam>
        /// <returns>This instance casted to the correct type.</returns>
        public T As<T>() where T : GenericInterfaceElement
        {
            // Returns null when this instance is not a T, rather than throwing.
            return this as T;
        }
        /// <summary>
        /// Gets the parent type of this instance.
        /// </summary>
        public Type ParentType
        {
            // Only the first ElementParent attribute is returned, although a type may declare
            // several.
            get => GetType().GetCustomAttributes(typeof(ElementParentAttribute), true).Cast<ElementParentAttribute>().Select(epa => epa.ParentType).FirstOrDefault();
        }
        /// <summary>
        /// Gets the element name for this instance.
        /// </summary>
        public string ElementName
        {
            get => GetType().GetCustomAttributes(typeof(ElementNameAttribute), true).Cast<ElementNameAttribute>().Select(ena => ena.Name).FirstOrDefault();
        }
    }
}

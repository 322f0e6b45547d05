namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
	using System;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;
	using System.Linq;
	using SolreTra.Tools.Garvevex.Classes;
	using SolreTra.Tools.Garvevex.Classes.Elements;
	using SolreTra.Tools.Garvevex.Constants;
	using SolreTra.Tools.Garvevex.Objects;
	using SolreTra.Tools.Garvevex.Objects.Elements;
	using SolreTra.Tools.Garvevex.Objects.Global;
	using SolreTra.Tools.Garvevex.Plugins.Fixes;
	using SolreTra.Tools.Packaging;
	using SolreTra.Tools.Useful.DataStructures;
	using SolreTra.Tools.Useful.Extensions;

	/// <summary>A cleanup step to optimize an Objects XML tree.</summary>
	internal class ObjectsCleanup
	{
		/// <summary>The id attribute name of property nodes.</summary>
		private static readonly DomName IdAttributeName = DomNamespace.None.GetName("id");

		/// <summary>The class id attribute name of object nodes.</summary>
		private static readonly DomName ClassIdAttributeName = DomNamespace.None.GetName("classid");

		/// <summary>The reference attribute name of object nodes.</summary>
		private static readonly DomName RefAttributeName = DomNamespace.None.GetName("ref");

		/// <summary>Object properties that are involved with alarming.</summary>
		private static readonly HashSet<AttributeSet> IntrinsicAlarmingProperties = new HashSet<AttributeSet>
		{
			AttributeSet.AlarmEnable,
			AttributeSet.Feedback,
			AttributeSet.EventTimeStamps,
			AttributeSet.AckedTransitions,
			AttributeSet.EventState,
			AttributeSet.EventMessageTexts,
			AttributeSet.AlarmValue,
			AttributeSet.EventType,
			AttributeSet.HighLimitEnable,
			AttributeSet.LowLimitEnable,
			AttributeSet.NotifyType,
			AttributeSet.EventEnable,
			AttributeSet.EventDetectionEnabled,
			AttributeSet.CxNormalRange,
			AttributeSet.ChangeOfStateCount,
			AttributeSet.ReliabilityEvaluationInhibit,
			AttributeSet.IntrinsicAlarmingDefined,
			AttributeSet.TimeDelayNormal,
			AttributeSet.EventParameters,
			AttributeSet.TimeDelay,
			AttributeSet.Deadband
		};

		/// <summary>Class sets that need to go at the start of the object list.</summary>
		private static readonly List<ClassSet> ObjectOrderRequirements = new List<ClassSet>
		{
			ClassSet.Device, ClassSet.Ds1, ClassSet.BackgroundProcessingObject, ClassSet.GetStatusObject,
			ClassSet.AnalogInput, ClassSet.AnalogOutput, ClassSet.AnalogValue, ClassSet.BinaryInput,
			ClassSet.BinaryOutput, ClassSet.BinaryValue, ClassSet.MultiStateValue, ClassSet.AccumulatorObject,
			ClassSet.Loop
		};

		/// <summary>Attribute sets that need to be at the start of particular object sets.</summary>
		private static readonly List<AttributeSet> PropertyOrderRequirements = new List<AttributeSet>
		{
			AttributeSet.ExternalDisplayId
		};

		/// <summary>Initializes a new instance of the <see cref="ObjectsCleanup" /> class.</summary>
		/// <param name="classData">The available classes to reference.</param>
		/// <param name="state">The current state of the objects.</param>
		/// <param name="fixPlugins">The fix plugins to use when correcting structural problems in the data.</param>
		/// <param name="objects">The objects being fixed.</param>
		internal ObjectsCleanup(Classes classData, State state, IEnumerable<IOnSaveFixPlugin> fixPlugins, Objects objects)
		{
			this.ClassData = classData;
			this.ObjectsState = state;
			this.Objects = objects;
			this.FixPlugins = fixPlugins;
		}

		/// <summary>Gets the available classes to reference.</summary>
		private Classes ClassData { get; }

		private State ObjectsState { get; }

		private IEnumerable<IOnSaveFixPlugin> FixPlugins { get; }

		private Objects Objects { get; }

		/// <summary>Cleans up as many definitive errors as possible in the package.</summary>
		/// <param name="nodeTree">The objects node tree to optimize.</param>
		public void FixObjects(DomNode nodeTree)
		{
			foreach (IOnSaveFixPlugin fixPlugin in this.FixPlugins)
			{
				fixPlugin.Fix(nodeTree, this.ClassData);
			}
		}

		public void PruneAndFixObject(DomNode objectNode)
		{
			// Wraps the single object in a temporary objects node so the whole-tree prune and fix
			// steps can run on it unchanged.
			DomNode objectsNode = ((SolreTra.Tools.Garvevex.Objects.Elements.ObjectElement)new SolreTra.Tools.Garvevex.Objects.Elements.Objects(ObjectsState)).ToNode();
			objectsNode.Content.Add(objectNode);
			PruneObjects(objectsNode);
			FixObjects(objectsNode);
			OrderPropertiesOfObject(objectNode);
			// Detaches the object again so the temporary wrapper never keeps it; this assumes the
			// wrapper starts empty, so the object is at index 0.
			objectsNode.Content.Delete(0);
		}

		/// <summary>Removes unnecessary content from the package.</summary>
		/// <param name="objectsNode">The objects node tree to optimize.</param>
		[SuppressMessage("ReSharper", "InconsistentNaming")]
		public void PruneObjects(DomNode objectsNode)
		{
			for (int i = 0; i < objectsNode.Content.Count; i++)
			{
				var objectNode = objectsNode.Content[i];
				if (objectNode.Name != "object")
				{
					continue;
				}

				// Both attributes are read by indexer, so an object node must carry classid and a
				// ref that Objects can resolve.
				var objectClassId = (ClassSet)objectNode.Attributes[ClassIdAttributeName].ToInt32();
				var objectRef = objectNode.Attributes[RefAttributeName];
				var exposeAlarming = Objects[objectRef].BacNetExposed;
				bool hasIntrinsicAlarming = ClassData.GetProperty(objectClassId, AttributeSet.IntrinsicAlarmingDefined) != null;
				// Delete alarm recipient links if the object is not exposed to BACnet.
				bool hasIntrinsicAlarmingDefined = false;
				// Walks backwards so deleting at j never shifts nodes that have not been visited
				// yet.
				for (int j = objectNode.Content.Count - 1; j >= 0; --j)
				{
					var propertyNode = objectNode.Content[j];
					if (propertyNode.Name != "property")
					{
						continue;
					}

					var propertyId = (AttributeSet)propertyNode.Attributes[IdAttributeName].ToInt32();
					// The flag only counts when the property holds a data node whose first child
					// is a boolean with non-null text that parses true; any other shape counts as
					// not defined.
					if (propertyId == AttributeSet.IntrinsicAlarmingDefined
						&& propertyNode.Content.IsEmpty == false
						&& propertyNode.Content[0].Name == "data"
						&& propertyNode.Content[0].Content.IsEmpty == false
						&& propertyNode.Content[0].Content[0].Name == "boolean"
						&& propertyNode.Content[0].Content[0].Content.Text != null
						&& propertyNode.Content[0].Content[0].Content.Text.ToBoolean())
					{
						hasIntrinsicAlarmingDefined = true;
					}

					// When the object is not exposed to BACnet, recipient list and notification
					// class are dropped whether or not alarming is defined.
					if (!exposeAlarming)
					{
						if (propertyId == AttributeSet.AlarmRecipientList
							|| propertyId == AttributeSet.NotificationClass)
						{
							objectNode.Content.Delete(j);
						}
					}
				}

				// Alarm properties are stripped only when the class supports intrinsic alarming
				// but this object does not turn it on.
				if (hasIntrinsicAlarming == false || hasIntrinsicAlarmingDefined == true)
				{
					continue;
				}

				// Backwards again, for the same reason as the first pass.
				for (int j = objectNode.Content.Count - 1; j >= 0; --j)
				{
					var propertyNode = objectNode.Content[j];
					if (propertyNode.Name != "property")
					{
						continue;
					}

					var propertyId = (AttributeSet)propertyNode.Attributes[IdAttributeName].ToInt32();
					if (IntrinsicAlarmingProperties.Contains(propertyId))
					{
						objectNode.Content.Delete(j);
					}
				}
			}
		}

		/// <summary>Sorts the objects in the given node.</summary>
		/// <param name="objectsNode">The objects node to sort.</param>
		public void OptimizeObjectOrder(DomNode objectsNode)
		{
			// Sorts objects by ref first; nodes without a ref go last, ordered by node name.
			objectsNode.Content.Sort(ObjectSortComparator);
		}

		/// <summary>Sorts the properties of each object in the given node.</summary>
		/// <param name="objectsNode">The objects node with objects to sort properties on.</param>
		public void OrderPropertiesOfObjects(DomNode objectsNode)
		{
			foreach (DomNode objectNode in objectsNode.Content)
			{
				this.OrderPropertiesOfObject(objectNode);
			}
		}

		/// <summary>Sorts the properties of a given object node.</summary>
		/// <param name="objectNode">The object node to sort properties of.</param>
		public void OrderPropertiesOfObject(DomNode objectNode)
		{
			// Every child must carry an id attribute, because the comparer reads it by indexer.
			objectNode.Content.Sort(PropertySortComparer);
		}

		/// <summary>Compares two properties so they can be sorted optimally.</summary>
		/// <param name="a">The first property node.</param>
		/// <param name="b">The second property node.</param>
		/// <returns>-1 if node a goes before node b; 0 if the relationship doesn't matter; 1 if node b goes before node a.</returns>
		private int PropertySortComparer(DomNode a, DomNode b)
		{
			if (a == b)
			{
				return 0;
			}

			var attributeA = (AttributeSet)a.Attributes["id"].ToInt32();
			var attributeB = (AttributeSet)b.Attributes["id"].ToInt32();

			var indexOfA = PropertyOrderRequirements.IndexOf(attributeA);
			var indexOfB = PropertyOrderRequirements.IndexOf(attributeB);
			// Ids outside the requirement list sort by numeric id; listed ids come first, in list
			// order.
			if (indexOfA == -1 && indexOfB == -1)
			{
				return attributeA.CompareTo(attributeB);
			}
			if (indexOfA != -1 && indexOfB != -1)
			{
				return indexOfA.CompareTo(indexOfB);
			}
			// Exactly one side is listed here; the listed one sorts first.
			return indexOfA == -1 ? 1 : -1;
		}

		/// <summary>Compares two objects so they can be sorted optimally.</summary>
		/// <param name="a">The first object node.</param>
		/// <param name="b">The second object node.</param>
		/// <returns>-1 if node a goes before node b; 0 if the relationship doesn't matter; 1 if node b goes before node a.</returns>
		private int ObjectSortComparator(DomNode a, DomNode b)
		{
			if (a == b)
			{
				return 0;
			}
			a.Attributes.TryGetValue(RefAttributeName, out var aRef);
			b.Attributes.TryGetValue(RefAttributeName, out var bRef);

			// Nodes that have a ref sort before nodes that do not.
			if (aRef == null && bRef != null)
			{
				return 1;
			}

			if (bRef == null && aRef != null)
			{
				return -1;
			}

			if (aRef == null && bRef == null)
			{
				return string.CompareOrdinal(a.Name, b.Name);
			}

			var aParts = Ref.Split(aRef);
			var bParts = Ref.Split(bRef);
			// Depth starts at 1, so segment 0 never takes part in ordering.
			return this.ObjectSortComparator(aParts, bParts, 1);
		}

		/// <summary>Recursively sorts by device reference part.</summary>
		/// <param name="aParts">The first object to compare.</param>
		/// <param name="bParts">The second object to compare.</param>
		/// <param name="depth">The type depth in the reference so far.</param>
		/// <returns>-1 if node a goes before node b; 0 if the relationship doesn't matter; 1 if node b goes before node a.</returns>
		private int ObjectSortComparator(string[] aParts, string[] bParts, int depth)
		{
			// End of string.
			if (depth >= aParts.Length && depth >= bParts.Length)
			{
				return 0;
			}

			// A ref that runs out first is a prefix of the other, so the parent sorts before its
			// children.
			if (depth >= aParts.Length)
			{
				return -1;
			}

			if (depth >= bParts.Length)
			{
				return 1;
			}

			var aClass = Ref.GetClass(aParts[depth]);
			var bClass = Ref.GetClass(bParts[depth]);
			int compareResult;
			// Only the first levels of a ref follow ObjectOrderRequirements; deeper levels sort by
			// class id and then instance.
			if (depth < 3)
			{
				var aIndex = ObjectOrderRequirements.FindIndex(c => c == aClass);
				var bIndex = ObjectOrderRequirements.FindIndex(c => c == bClass);
				// Two listed classes sort by list position; a tie in position falls back to
				// instance number.
				if (aIndex != -1 && bIndex != -1)
				{
					if (aIndex != bIndex)
					{
						compareResult = aIndex.CompareTo(bIndex);
					}
					else
					{
						var aInstance = Ref.GetInstance(aParts[depth]);
						var bInstance = Ref.GetInstance(bParts[depth]);
						compareResult = aInstance.CompareTo(bInstance);
					}
				}
				else if (aIndex != -1 && bIndex == -1)
				{
					compareResult = -1;
				}
				else if (aIndex == -1 && bIndex != -1)
				{
					compareResult = 1;
				}
				else if (aClass != bClass)
				{
					compareResult = ((int)aClass).CompareTo((int)bClass);
				}
				else
				{
					var aInstance = Ref.GetInstance(aParts[depth]);
					var bInstance = Ref.GetInstance(bParts[depth]);
					compareResult = aInstance.CompareTo(bInstance);
				}
			}
			else if (aClass != bClass)
			{
				compareResult = ((int)aClass).CompareTo((int)bClass);
			}
			else
			{
				var aInstance = Ref.GetInstance(aParts[depth]);
				var bInstance = Ref.GetInstance(bParts[depth]);
				compareResult = aInstance.CompareTo(bInstance);
			}

			// A tie at this level moves on to the next segment, so ordering is lexicographic by
			// segment.
			if (compareResult == 0)
			{
				return ObjectSortComparator(aParts, bParts, depth + 1);
			}

			return compareResult;
		}

		/// <summary>Corrects the references to the device for devices not declared to be device instance 1.</summary>
		/// <param name="nodeTree">The objects node tree to perform reference replacement on.</param>
		public void ChangeDeviceReferenceToInstance1(DomNode nodeTree)
		{
			DomNode deviceNode = null;
			// If several root device refs exist, the last one wins; if none exists, deviceNode
			// stays null and the next read throws.
			foreach (DomNode node in nodeTree.Content)
			{
				if (node.Name != "object")
				{
					continue;
				}

				if (Ref.IsRootDeviceRef(node.Attributes[RefAttributeName]))
				{
					deviceNode = node;
				}
			}

			var currentDeviceReference = deviceNode.Attributes[RefAttributeName];
			// Already instance 1, so there is nothing to rewrite.
			if (currentDeviceReference == "8-1")
			{
				return;
			}

			ChangeDeviceReference(nodeTree, currentDeviceReference, "8-1");
		}

		public static void ChangeDeviceReferenceToInstance(DomNode nodeTree, DomNode deviceNode)
		{
			// The objectid attribute is compared as text, so only the exact string "1" skips the
			// rewrite.
			if (deviceNode.Attributes["objectid"] == "1")
			{
				return;
			}

			ChangeDeviceReference(nodeTree, "8-1", $"8-{deviceNode.Attributes["objectid"]}");
		}

		private static void ChangeDeviceReference(DomNode nodeTree, string oldDeviceRef, string newReference)
		{
			string FixDeviceRef(string reference)
			{
				// Only the device ref itself or a ref below it matches. For example, with old "8-1"
				// and new "8-12", "8-1/2_5" becomes "8-12/2_5", and "8-10/2_5" is left alone.
				return reference == oldDeviceRef || reference.StartsWith(oldDeviceRef + "/") ? newReference + reference.Substring(oldDeviceRef.Length) : reference;
			}

			void ReplacementFunc(DomNode node)
			{
				if (node.Name == "object")
				{
					node.Attributes[RefAttributeName] = FixDeviceRef(node.Attributes[RefAttributeName]);
				}
				else if (node.Name == "attrref")
				{
					node.Content.Text = FixDeviceRef(node.Content.Text);
				}
				else if (node.Name == "objref")
				{
					node.Content.Text = FixDeviceRef(node.Content.Text);
				}
				else if (node.Name == "property" && node.Attributes[IdAttributeName] == "32527")
				{
					var template = node.Content.FirstOrDefault();
					var leafNode = template?.Content.FirstOrDefault();
					if (leafNode != null)
					{
						leafNode.Content.Text = FixDeviceRef(leafNode.Content.Text);
					}
				}

				// Recurses through every child, so refs nested at any depth are rewritten.
				foreach (var child in node.Content)
				{
					ReplacementFunc(child);
				}
			}

			ReplacementFunc(nodeTree);
		}
	}
}

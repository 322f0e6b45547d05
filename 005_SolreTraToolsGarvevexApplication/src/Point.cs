namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
	using SolreTra.Tools.Garvevex.Constants;
	using SolreTra.Tools.Garvevex.Objects;

	/// <summary>Represents a contextual point that is a part of a controller device.</summary>
	public abstract class Point
	{
		/// <summary>Initializes a new instance of the <see cref="Point" /> class.</summary>
		/// <param name="pointObject">The object in the point.</param>
		internal Point(Object pointObject)
		{
			// The Object setter is protected, so subclasses may swap the backing object later.
			Object = pointObject;
		}

		/// <summary>Gets the device the point lives on.</summary>
		public abstract Device Device { get; }

		/// <summary>Gets the object representing the point.</summary>
		public Object Object { get; protected set; }

		/// <summary>Gets or sets the name for the point.</summary>
		public virtual string Name
		{
			// Assumes the Name property always exists; a missing one fails here instead of
			// returning null.
			get => this.Object.Properties[AttributeSet.Name].AsString().Value;
			set => this.Object.Properties[AttributeSet.Name].AsString().Value = value;
		}

		/// <summary>Gets or sets the description for the point.</summary>
		public virtual string Description
		{
			get => this.Object.Description;
			set => this.Object.Description = value;
		}

		/// <summary>Gets a value indicating whether the point has the properties referenced by the display precision property. Only extension attribute and proto point types may have display precision.</summary>
		public bool HasDisplayPrecision => Object.Properties[AttributeSet.DisplayPrecision] != null;

		/// <summary>Gets or sets the display precision of the property in relation to the backing object type. The object type immediate class set must be <see cref="ClassSet.AnalogInput" />, <see cref="ClassSet.AnalogOutput" />, or <see cref="ClassSet.AnalogValue" /> or its subclass hierarchy. Only extension attribute and proto point types may have display precision.</summary>
		/// <exception cref="System.ArgumentNullException">Cannot set the display precision to null.</exception>
		/// <exception cref="System.InvalidOperationException">Cannot set the display precision on an extension attribute point that does not have a display precision attribute.</exception>
		/// <returns>Gets the display precision of the property in relation to the backing object type. The object type immediate class set must be <see cref="ClassSet.AnalogInput" />, <see cref="ClassSet.AnalogOutput" />, or <see cref="ClassSet.AnalogValue" /> or its subclass hierarchy. Only extension attribute and proto point types may have display precision.</returns>
		public virtual DisplayPrecisionSet? DisplayPrecision
		{
			// Returns null instead of throwing when the object has no display precision property.
			get => !HasDisplayPrecision ? (DisplayPrecisionSet?)null : (DisplayPrecisionSet)this.Object.Properties[AttributeSet.DisplayPrecision].AsEnum().Value.Member;
			set
			{
				// The existence check comes before the null check, so a missing property throws
				// InvalidOperationException even when the value is null.
				if (!HasDisplayPrecision)
				{
					throw new System.InvalidOperationException("Cannot set the display precision on an extension attribute point that does not have a display precision attribute.");
				}

				if (value == null)
				{
					throw new System.ArgumentNullException("Cannot set the display precision to null.");
				}

				// The enum member is stored as a ushort, so it must fit in 0 to 65535.
				this.Object.Properties[AttributeSet.DisplayPrecision].AsEnum().Value = new SolreTra.Tools.Garvevex.Objects.Enum((ushort)value.Value);
			}
		}

		/// <summary>Gets a value indicating whether the point has the properties referenced by the states text property. Only extension attribute, proto, user graphic point, and lookup point types may have state values.</summary>
		public bool HasStatesText => Object.Properties[AttributeSet.StatesText] != null;

		/// <summary>Gets the set of possible states that the point might have. Only extension attribute, proto, user graphic point, and lookup point types may have state values.</summary>
		public EnumSet? StatesText => !HasStatesText ? (EnumSet?)null : (EnumSet)this.Object.Properties[AttributeSet.StatesText].AsEnum().Value.Member;

		/// <summary>Gets a value indicating whether the point has the properties referenced by the unit property.</summary>
		public bool HasUnits => Object.Properties[AttributeSet.Units] != null;

		/// <summary>Gets or sets the unit of the property in relation to the backing object type. The object type immediate class set must be <see cref="ClassSet.AnalogInput" />, <see cref="ClassSet.AnalogOutput" />, or <see cref="ClassSet.AnalogValue" /> or its subclass hierarchy. Only extension attribute and proto point types may have units.</summary>
		/// <exception cref="System.ArgumentNullException">Cannot set the units to null.</exception>
		/// <exception cref="System.InvalidOperationException">Cannot set the units on an extension attribute point that does not have a units attribute.</exception>
		/// <returns>Gets the unit of the property in relation to the backing object type. The object type immediate class set must be <see cref="ClassSet.AnalogInput" />, <see cref="ClassSet.AnalogOutput" />, or <see cref="ClassSet.AnalogValue" /> or its subclass hierarchy. Only extension attribute and proto point types may have display precision.</returns>
		public virtual UnitSet? Units
		{
			// Returns null instead of throwing when the object has no units property.
			get => !HasUnits ? (UnitSet?)null : (UnitSet)this.Object.Properties[AttributeSet.Units].AsEnum().Value.Member;
			set
			{
				if (!HasUnits)
				{
					throw new System.InvalidOperationException("Cannot set the units on an extension attribute point that does not have a units attribute.");
				}

				if (value == null)
				{
					throw new System.ArgumentNullException("Cannot set the units to null.");
				}

				// The enum member is stored as a ushort, so it must fit in 0 to 65535.
				this.Object.Properties[AttributeSet.Units].AsEnum().Value = new SolreTra.Tools.Garvevex.Objects.Enum((ushort)value.Value);
			}
		}
	}
}

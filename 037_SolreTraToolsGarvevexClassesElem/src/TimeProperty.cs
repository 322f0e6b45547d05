namespace SolreTra.Tools.Garvevex.Classes.Elements
{
    using SolreTra.Tools.Garvevex.Classes.Helpers;
    using SolreTra.Tools.Garvevex.Constants;
    using SolreTra.Tools.Garvevex.Useful.Xml;
    using SolreTra.Tools.Useful.DataStructures;

    /// <summary>
    /// <see cref="ClassDataElement"/> representation of XSOD element named <c>timeProp</c>.
    /// </summary>
    [ElementName("timeProp", false)]
    public class TimeProperty : ClassDataElement, IProperty
    {
        /// <summary>
        /// Gets or sets the value of attribute <c>allowNoHour</c>.
        /// </summary>
        /// <value><c>null</c> if attribute missing or <c>allowNoHour</c> element is empty, otherwise boolean representation of attribute's entry; when set to <c>null</c> attribute is deleted, otherwise attribute is added or edited.</value>
        public bool? AllowNoHour
        {
            get
            {
                // Each getter and setter pair shares one attribute name string. A typo in either
                // one makes reads and writes target different attributes.
                return BooleanAttributeHandler.Get("allowNoHour", this);
            }
            set
            {
                BooleanAttributeHandler.Set("allowNoHour", this, value);
            }
        }

        /// <summary>
        /// Gets or sets the value of attribute <c>allowNoMinute</c>.
        /// </summary>
        /// <value><c>null</c> if attribute missing or <c>allowNoMinute</c> element is empty, otherwise boolean representation of attribute's entry; when set to <c>null</c> attribute is deleted, otherwise attribute is added or edited.</value>
        public bool? AllowNoMinute
        {
            get
            {
                return BooleanAttributeHandler.Get("allowNoMinute", this);
            }
            set
            {
                BooleanAttributeHandler.Set("allowNoMinute", this, value);
            }
        }

        /// <summary>
        /// Gets or sets the value of attribute <c>allowNoSecond</c>.
        /// </summary>
        /// <value><c>null</c> if attribute missing or <c>allowNoSecond</c> element is empty, otherwise boolean representation of attribute's entry; when set to <c>null</c> attribute is deleted, otherwise attribute is added or edited.</value>
        public bool? AllowNoSecond
        {
            get
            {
                return BooleanAttributeHandler.Get("allowNoSecond", this);
            }
            set
            {
                BooleanAttributeHandler.Set("allowNoSecond", this, value);
            }
        }

        /// <summary>
        /// Gets or sets the value of attribute <c>displayFractSecond</c>.
        /// </summary>
        /// <value><c>null</c> if attribute missing or <c>displayFractSecond</c> element is empty, otherwise boolean representation of attribute's entry; when set to <c>null</c> attribute is deleted, otherwise attribute is added or edited.</value>
        public bool? DisplayHundredthsOfASecond
        {
            get
            {
                // The property name differs from the attribute: this one reads and writes
                // displayFractSecond. Existing files use that name, so the string must stay as it
                // is even if the property is renamed.
                return BooleanAttributeHandler.Get("displayFractSecond", this);
            }
            set
            {
                BooleanAttributeHandler.Set("displayFractSecond", this, value);
            }
        }

        /// <summary>
        /// Gets or sets the value of attribute <c>displaySecond</c>.
        /// </summary>
        /// <value><c>null</c> if attribute missing or <c>displaySecond</c> element is empty, otherwise boolean representation of attribute's entry; when set to <c>null</c> attribute is deleted, otherwise attribute is added or edited.</value>
        public bool? DisplaySecond
        {
            get
            {
                return BooleanAttributeHandler.Get("displaySecond", this);
            }
            set
            {
                BooleanAttributeHandler.Set("displaySecond", this, value);
            }
        }

        /// <summary>
        /// Gets or sets the value of attribute <c>displayMinute</c>.
        /// </summary>
        /// <value><c>null</c> if attribute missing or <c>displayMinute</c> element is empty, otherwise boolean representation of attribute's entry; when set to <c>null</c> attribute is deleted, otherwise attribute is added or edited.</value>
        public bool? DisplayMinute
        {
            get
            {
                return BooleanAttributeHandler.Get("displayMinute", this);
            }
            set
            {
                BooleanAttributeHandler.Set("displayMinute", this, value);
            }
        }

        /// <summary>
        /// Gets or sets the value of attribute <c>displayHour</c>.
        /// </summary>
        /// <value><c>null</c> if attribute missing or <c>displayHour</c> element is empty, otherwise boolean representation of attribute's entry; when set to <c>null</c> attribute is deleted, otherwise attribute is added or edited.</value>
        public bool? DisplayHour
        {
            get
            {
                return BooleanAttributeHandler.Get("displayHour", this);
            }
            set
            {
                BooleanAttributeHandler.Set("displayHour", this, value);
            }
        }

        /// <summary>
        /// Gets or sets the value of attribute <c>allowNoFractSecond</c>.
        /// </summary>
        /// <value><c>null</c> if attribute missing or <c>allowNoFractSecond</c> element is empty, otherwise boolean representation of attribute's entry; when set to <c>null</c> attribute is deleted, otherwise attribute is added or edited.</value>
        public bool? AllowNoHundredthsOfASecond
        {
            get
            {
                // As with DisplayHundredthsOfASecond, the attribute is allowNoFractSecond, not a
                // name derived from the property. Both strings must keep matching the schema for
                // existing elements to round-trip.
                return BooleanAttributeHandler.Get("allowNoFractSecond", this);
            }
            set
            {
                BooleanAttributeHandler.Set("allowNoFractSecond", this, value);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TimeProperty"/> class.
        /// </summary>
        /// <param name="parentFuture"><see cref="Future"/> object that reference new <see cref="TimeProperty"/> instance's parent.</param>
        public TimeProperty(out Future<ClassDataElement> parentFuture)
            : base(out parentFuture)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TimeProperty"/> class that represents a <see cref="AttributeSet.PointTime"/> parameter.
        /// </summary>
        /// <param name="parentFuture"><see cref="Future"/> object that reference new <see cref="TimeProperty"/> instance's parent.</param>
        /// <param name="allowNoHour">Initializes the value of attribute <c>allowNoHour</c>.</param>
        /// <param name="allowNoMinute">Initializes the value of attribute <c>allowNoMinute</c>.</param>
        /// <param name="allowNoSecond">Initializes the value of attribute <c>allowNoSecond</c>.</param>
        public TimeProperty(out Future<ClassDataElement> parentFuture, bool? allowNoHour, bool? allowNoMinute, bool? allowNoSecond)
            : base(out parentFuture)
        {
            // Arguments go through the setters, so a null argument follows the setter rule above
            // instead of writing false. The display flags and fract-second flags are not touched
            // here. Callers that need them set them afterwards.
            AllowNoHour = allowNoHour;
            AllowNoMinute = allowNoMinute;
            AllowNoSecond = allowNoSecond;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TimeProperty"/> class that represents a <see cref="AttributeSet.Duration"/> parameter.
        /// </summary>
        /// <param name="parentFuture"><see cref="Future"/> object that reference new <see cref="TimeProperty"/> instance's parent.</param>
        /// <param name="displaySecond">Initializes the value of attribute <c>displaySecond</c>.</param>
        /// <param name="allowNoHundredthsOfASecond">Initializes the value of attribute <c>allowNoFractSecond</c>.</param>
        public TimeProperty(out Future<ClassDataElement> parentFuture, bool? displaySecond, bool? allowNoHundredthsOfASecond)
            : base(out parentFuture)
        {
            // This overload is told apart from the PointTime one only by having two flags instead
            // of three. Adding or removing a bool? parameter on either would make calls ambiguous
            // or switch them to the other overload. Hour, minute and allow-no flags are left
            // unset.
            DisplaySecond = displaySecond;
            AllowNoHundredthsOfASecond = allowNoHundredthsOfASecond;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TimeProperty"/> class that is wrapper for existing element.
        /// </summary>
        /// <param name="parent">The parent of new <see cref="TimeProperty"/> instance that must implement <see cref="ClassDataElement"/>.</param>
        /// <param name="node">Existing element's raw data of <see cref="DomNode"/> type.</param>
        public TimeProperty(ClassDataElement parent, DomNode node)
            : base(parent, node)
        {
        }

        /// <inheritdoc />
        public override DomNode ToNode()
        {
            // No content is passed. This class derives from ClassDataElement rather than
            // ClassDataElementWithContent, so only attributes are written out.
            return new DomNode(DomConstants.JalberioNamespace + ElementName, Attributes);
        }
    }
}

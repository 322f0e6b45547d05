using SolreTra.Tools.Garvevex.Classes.Elements;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Garvevex.Objects.Elements;
using SolreTra.Tools.Garvevex.Objects.Global;
using SolreTra.Tools.Garvevex.Objects.Text;
using SolreTra.Tools.Validations;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using IValue = SolreTra.Tools.Garvevex.Objects.Elements.IValue;

namespace SolreTra.Tools.Garvevex.Objects.PropertyHandlers
{
    /// <summary>
    /// A generic class that handles the database <see cref="NumericProperty"/> properties and thier limits.
    /// </summary>
    /// <typeparam name="T">
    /// The type of the property value.
    /// </typeparam>
    /// <typeparam name="TObjectElementValue">
    /// The type of the object element value.
    /// </typeparam>
    [SuppressMessage( "Design", "CA1005:Avoid excessive parameters on generic types", Justification = "Appears to lead to more readble code" )]
    public abstract class GenericIntegerPropertyHandler<T,TObjectElementValue> : GenericPropertyHandler<T, TObjectElementValue,NumericProperty> where TObjectElementValue : ObjectElement, IValue
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="parentHandler">
        /// The parent <see cref="PropertyHandler"/>.
        /// </param>
        /// <param name="property">
        /// The <see cref="IProperty"/>.
        /// </param>
        /// <param name="indexer">
        /// The indexer.
        /// </param>
        /// <param name="valueContainer">
        /// The <see cref="IValueContainer"/>.
        /// </param>
        /// <param name="defaultValueFunc">
        /// The function to call to get the default value for the element.
        /// </param>
        /// <param name="state">
        /// The <see cref="State"/>.
        /// </param>
        [SuppressMessage( "Design", "MA0051:Method is too long", Justification = "Nothing sensible to extract" )]
        public GenericIntegerPropertyHandler( PropertyHandler parentHandler,IProperty property,int indexer,IValueContainer valueContainer,Func<int,T> defaultValueFunc,State state ) : base(  parentHandler, property,indexer,valueContainer, defaultValueFunc,state)
        {
        }

    #region Methods

        /// <summary>
        /// Validate that the data type is valid.
        /// </summary>
        /// <returns>
        /// The list of failures found.
        /// </returns>
        [SuppressMessage( "Design", "MA0051:Method is too long", Justification = "Nothing sensible to extract" ),
        SuppressMessage( "Style", "IDE0042:Deconstruct variable declaration", Justification = "Looks clearer the way it is" )]
        protected override List<Failure> ValidateDataType()
        {
            // Failures accumulate rather than returning early, so every violated rule is reported
            // together.
            List<Failure> rvFailures = new();

            Classes.Elements.Range? limit = Property?.Range;

            // Without a Range the property has no limits, and an empty list is returned.
            if( limit is not null )
            {
                AttributeSet? hLimitAttrib = limit.HighLimitPropertyId;
                AttributeSet? lLimitAttrib = limit.LowLimitPropertyId;
                bool? zAllowed = limit.ZeroAllowed;
                var parentObject = GetParentObject();

                // A set limit property id takes the limit from a sibling property of the parent
                // object. If that sibling's value is null, the fixed limit below is used instead.
                dynamic? hLimit = hLimitAttrib.HasValue ? parentObject.Properties[ hLimitAttrib.Value ].Value : null;
                dynamic? lLimit = lLimitAttrib.HasValue ? parentObject.Properties[ lLimitAttrib.Value ].Value : null;

                if( hLimit == null )
                {
                    // Fixed limit from the range definition, used when no sibling property
                    // supplies one.
                    hLimit = limit.HighLimit.AsDynamic;
                }

                if( lLimit == null )
                {
                    lLimit = limit.LowLimit.AsDynamic;
                }

                //
                // Fail if it's > high limit
                //
                if( hLimit != null && hLimit < Value )
                {
                    Failure hLimitFailure = new( "failure.numeric.range.high.limit.exceeded", Severity.Error, State.Strings, this, hLimit );

                    hLimitFailure.AddSuggestions(
                        new Suggestion( "suggestion.numeric.range.set.value.to.high.limit", State.Strings, new Action( () => Value = ( T )Convert.ChangeType( hLimit, Value.GetType() ) ), hLimit )
                    );

                    rvFailures.Add( hLimitFailure );
                }

                //
                // Fail if it's < low limit
                //
                if( lLimit != null && lLimit > Value )
                {
                    Failure lLimitFailure = new( "failure.numeric.range.low.limit.exceeded", Severity.Error, State.Strings, this, lLimit );

                    lLimitFailure.AddSuggestions(
                        new Suggestion( "suggestion.numeric.range.set.value.to.low.limit", State.Strings, new Action( () => Value = ( T )Convert.ChangeType( lLimit, Value.GetType() ) ), lLimit )
                    );

                    rvFailures.Add( lLimitFailure );
                }

                // This check is independent of the range checks, so one value can produce both a
                // low-limit failure and a zero failure. Convert.ToInt64 lets any integral T be
                // tested against zero. A null ZeroAllowed means zero is not checked.
                if( zAllowed.HasValue && !zAllowed.Value && Convert.ToInt64(Value) == 0 )
                {
                    Failure zeroFailure = new Failure( "failure.numeric.range.zero.not.allowed", Severity.Error, State.Strings, this  );

                    // The only fix offered is the low limit, so when no low limit is known the
                    // failure carries no suggestion.
                    if( lLimit != null )
                    {
                        zeroFailure.AddSuggestions(
                            new Suggestion( "suggestion.numeric.range.set.value.to.low.limit", State.Strings, new Action( () => Value = ( T )Convert.ChangeType( lLimit, Value.GetType() ) ), lLimit )
                        );
                    }

                    rvFailures.Add( zeroFailure );
                }
            }

            return rvFailures;
        }

    #endregion
    }
}

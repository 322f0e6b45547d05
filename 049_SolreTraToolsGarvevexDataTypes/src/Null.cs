/*
 * Models the null data value as one shared object that reports DataType.Null, prints as "(null)",
 * counts every non-null Null as equal and hands itself to a visitor.
 */
using System;

namespace SolreTra.Tools.Garvevex.DataTypes
{
    public class Null : IEquatableDataTypeValue<Null>
    {
		/// <summary>
		/// The only instance of the <see cref="Null"/> data type.
		/// </summary>
		public static readonly Null Instance = new Null();

		/// <summary>
		/// A private constructor leaves Instance as the only object, so the base reference hash
		/// agrees with equality.
		/// </summary>
		private Null() {}

        public DataType Type => DataType.Null;

        public override string ToString()
		{
			return "(null)";
		}

		public override int GetHashCode()
		{
		    return base.GetHashCode();
		}

		public override bool Equals(object obj)
		{
		    return obj is Null;
		}

		public bool Equals(Null other)
		{
		    return (object)other != null;
		}

	    public static bool operator ==(Null a, Null b)
	    {
	        // True when both operands are null or both are non-null; casting to object keeps this
	        // operator from calling itself.
	        return ((object)a == null) == ((object)b == null);
	    }

	    public static bool operator !=(Null a, Null b)
	    {
	        return !(a == b);
	    }

		#region Implementation of IDataTypeVisitable

		/// <summary>
		/// Accepts the specified visitor.
		/// </summary>
		/// <param name="visitor">The visitor.</param>
		public void Accept( IDataTypeVisitor visitor )
		{
			visitor.Visit( this );
		}

		#endregion
	}
}

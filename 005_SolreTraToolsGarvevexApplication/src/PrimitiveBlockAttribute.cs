namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
	using System;
	using SolreTra.Tools.Garvevex.Constants;

	/// <summary>Defines metadata properties that the primitive block class set requires.</summary>
	[AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = true)]
	internal class PrimitiveBlockAttribute : Attribute
	{
		/// <summary>Initializes a new instance of the <see cref="PrimitiveBlockAttribute" /> class.</summary>
		/// <param name="classId">The preferred class type used to identify the primitive block type in a package.</param>
		public PrimitiveBlockAttribute(ClassSet classId)
		{
			// AllowMultiple permits several class ids on one block type.
			this.ClassId = classId;
		}

		/// <summary>Gets or sets the preferred class type used to identify the primitive block type in a package.</summary>
		/// <remarks>Only used internally to Garvevex Tools and is not intended for use by customers.</remarks>
		/// <returns>The preferred class type used to identify the primitive block type in a package.</returns>
		public ClassSet ClassId { get; set; }
	}
}

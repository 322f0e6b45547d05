/*
 * Reads the supported class ids from the child elements of a DOM node, one list for children named
 * Input, one for children named Output, and one for all children. Each list is only parsed the
 * first time its property is read, with each child's text parsed as an integer and cast through
 * ushort to ClassSet.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Packaging;
using SolreTra.Tools.Useful.DataStructures;

namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
	public class SupportedClassesModel : ModelBase
	{
		/// <summary>
		/// Each cache holds the parsed list and hands it out through Select, so callers get a
		/// sequence rather than the list itself.
		/// </summary>
		LazyCache<List<ClassSet>, IEnumerable<ClassSet>> inputs;
		LazyCache<List<ClassSet>, IEnumerable<ClassSet>> outputs;
		LazyCache<List<ClassSet>, IEnumerable<ClassSet>> supported;

		public IEnumerable<ClassSet> SupportedInputClasses => inputs.Value;
		public IEnumerable<ClassSet> SupportedOutputClasses => outputs.Value;
		public IEnumerable<ClassSet> AllSupportedClasses => supported.Value;

		internal SupportedClassesModel(DomNode node, Feature feature)
			: base(feature)
		{
			inputs = new LazyCache<List<ClassSet>, IEnumerable<ClassSet>>(() => node.Content
				.Where(n => n.Name == "Input")
				.Select(n => (ClassSet)(ushort)Int32.Parse(n.Content.Text))
				.ToList(), t => t.Select(k => k));

			outputs = new LazyCache<List<ClassSet>, IEnumerable<ClassSet>>(() => node.Content
				.Where(n => n.Name == "Output")
				.Select(n => (ClassSet)(ushort)Int32.Parse(n.Content.Text))
				.ToList(), t => t.Select(k => k));

			// Takes every child, whatever its name, so a child with non-numeric text makes
			// Int32.Parse throw when this property is first read.
			supported = new LazyCache<List<ClassSet>, IEnumerable<ClassSet>>(() => node.Content
				.Select(n => (ClassSet)(ushort)Int32.Parse(n.Content.Text))
				.ToList(), t => t.Select(k => k));
		}
	}
}

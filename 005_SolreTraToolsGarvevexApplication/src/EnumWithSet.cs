/*
 * Pairs an enumeration set with one of its members so the member can be translated through a
 * source, cast to an enum type, or shown as numbers.
 */
using SolreTra.Tools.Garvevex.Constants;
using SolreTra.Tools.Translations;
using SolreTra.Tools.Useful.Extensions;
using System;
namespace SolreTra.Tools.Garvevex.Applications.Controllers {
	public class EnumWithSet {
		public EnumSet Set { get; private set; }
		public Garvevex.Objects.Enum Member { get; private set; }
		public EnumWithSet(EnumSet enumSet, Garvevex.Objects.Enum enumeration) {
			this.Set = enumSet;
			this.Member = enumeration;
		}
		public string Translate(ITranslationSource source) {
			return source.GetSet((int)this.Set).Get((int)this.Member.Member);
		}
		public T MemberAs<T>() where T : struct {
			return (T)(object)(this.Member.Member);
		}
		public override string ToString() {
			// Doubled braces print as literal braces, so set 3 with member 7 gives "{3 : 7}".
			return "{{{0} : {1}}}".FormatInvariant((int)this.Set, (int)this.Member.Member);
		}
	}
}

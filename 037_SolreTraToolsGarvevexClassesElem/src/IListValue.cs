/*
 * A value whose Values list holds further values, so values can nest.
 */
using System.Collections.Generic;

namespace SolreTra.Tools.Garvevex.Classes.Elements
{
  public interface IListValue : IValue
  {
    List<IValue> Values { get; }
  }
}

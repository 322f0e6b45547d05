/*
 * Four exposure options; none is given an explicit value, so Always is zero and Programmed is
 * three.
 */
namespace SolreTra.Tools.Garvevex.Classes.Elements
{
  public enum BacNetExposed
  {
    Always,
    Never,
    InstanceBased,
    Programmed
  }
}

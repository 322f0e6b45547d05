// Six files of this part import this namespace and take nothing from it.
namespace SolreTra.Tools.Garvevex.Constants.Common
{
}

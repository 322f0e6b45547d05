// Six files of this part import Constants.Common, which no file fills.
namespace SolreTra.Tools.Garvevex.Constants.Common
{
}

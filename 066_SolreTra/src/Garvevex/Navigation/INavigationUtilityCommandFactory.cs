
/*
 * Builds a command that yields a device reference string for a tree name.
 */
namespace SolreTra.Garvevex.Navigation
{
    public interface INavigationUtilityCommandFactory
    {
        ICommand<string> CreateGetDeviceReferenceCommand(string treeName);

    }
}

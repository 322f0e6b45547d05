namespace SolreTra.Tools.Garvevex.Plugins.Validations
{
    /// <summary>
    /// Marks a type of a validation plugin assembly whose tagged methods the validations manager
    /// takes (see <see cref="ValidationsManager.AddValidation(System.Type)"/>).
    /// </summary>
    public interface IValidationPlugin
    {
    }
}

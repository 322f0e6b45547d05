namespace SolreTra.Tools.Garvevex.Plugins.Fixes
{
    using SolreTra.Tools.Useful.DataStructures;

    /// <summary>A fix that rewrites a CAF's DOM tree against the class data.</summary>
    public interface IFixPlugin
    {
        void Fix(DomNode cafRootNode, SolreTra.Tools.Garvevex.Classes.Classes classData);
    }

    /// <summary>A fix run when a CAF is opened.</summary>
    public interface IOnOpenFixPlugin : IFixPlugin { }

    /// <summary>A fix run when a CAF is saved.</summary>
    public interface IOnSaveFixPlugin : IFixPlugin { }

    /// <summary>A fix run when a CAF is prepared for download.</summary>
    public interface IOnDownloadFixPlugin : IFixPlugin { }
}

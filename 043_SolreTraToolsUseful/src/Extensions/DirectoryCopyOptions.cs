/*
 * Directory copy modes: overwrite existing files, or merge without overwriting them.
 */
namespace SolreTra.Tools.Useful.Extensions
{
    public enum DirectoryCopyOptions
    {
        OverwriteFiles,
        MergeNoOverwrite
    }
}

/*
 * Holds a nested enum that tells apart two kinds of file.
 */
namespace Evvedor.Ui
{
    public static class UiConstants
    {
        public enum FileType
        {
            HelpFile,
            TermsAndConditionsFile
        }
    }
}

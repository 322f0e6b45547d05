using System.Windows.Documents;

namespace JALBERIO.Setup.Stick.PrerequisiteConditions
{
    /// <summary>
    /// A check shown on the prerequisite page: RunCheck first, then IsApplicable decides whether
    /// its message blocks are shown (HTML ones when ContainsHtml).
    /// </summary>
    public interface IPrerequisite
    {
        void RunCheck();
        bool IsApplicable();
        bool ContainsHtml();
        Block[] GetMessageBlocks();
        BlockCollection GetHtmlToXamlMessageBlocks();
    }
}

/*
 * Helpers that wrap text in a WPF Paragraph: one prefixed with a bullet, and one plain where null
 * becomes empty text.
 */
using System.Windows.Documents;

namespace JALBERIO.Setup.Stick.PrerequisiteConditions
{
    public static class PrerequisiteConstants
    {
        public static Paragraph BulletLine(string content)
        {
            return new Paragraph(new Run("• " + content));
        }

        public static Paragraph StandardParagraph(string content)
        {
            return new Paragraph(new Run(content ?? ""));
        }
    }
}

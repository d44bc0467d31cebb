using System.Windows.Forms;

namespace IARichText
{
    // The MDX edit box of the editor (020, 055) and the calculation viewer (006): they call only what a RichTextBox has.
    public class IARichText : RichTextBox
    {
    }
}

/*
 * Holds two strings, a display text and a syntax text, each read and written through a plain
 * property with no checks.
 */
namespace TalteTo
{
    public class IADragFunction
    {
        string p_display;
        string p_syntax;

        public IADragFunction()
        {
        }
        public string display
        {
            get { return p_display; }
            set { p_display = value; }
        }
        public string syntax
        {
            get { return p_syntax; }
            set { p_syntax = value; }
        }
    }
}

// Stand-ins for the Small Basic library's Array, Text, Math, TextWindow, SmallBasicCallback and
// SmallBasicApplication, with only what the Šareni kalkulator calls.
using System.Windows.Forms;

namespace Microsoft.SmallBasic.Library
{
    public delegate void SmallBasicCallback();

    public static class Array
    {
        public static Primitive GetItemCount(Primitive array) => array.Count;
    }

    public static class Text
    {
        public static Primitive Append(Primitive text1, Primitive text2) => text1.Text + text2.Text;

        public static Primitive ConvertToLowerCase(Primitive text) => text.Text.ToLowerInvariant();
    }

    public static class Math
    {
        public static Primitive SquareRoot(Primitive number) => System.Math.Sqrt(number.Number);
    }

    public static class TextWindow
    {
        /// <summary>Waits for a key only where the program opened a text window; this stand-in opens none.</summary>
        public static void PauseIfVisible()
        {
        }
    }
}

namespace Microsoft.SmallBasic.Library.Internal
{
    public static class SmallBasicApplication
    {
        public static void BeginProgram()
        {
        }

        /// <summary>A program that shows its graphics window runs until that window is closed.</summary>
        public static void EndProgram()
        {
            if (GraphicsWindow.Window.Visible)
            {
                Application.Run(GraphicsWindow.Window);
            }
        }
    }
}

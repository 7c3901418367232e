/*
 * Starts the program by calling _SmallBasicProgram._Main on this STA thread.
 */
using System;

internal static class Start
{
    [STAThread]
    static void Main()
    {
        _SmallBasicProgram._Main();
    }
}

using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Kalk
{
    /// <summary>
    /// System-wide low-level keyboard hook: raises KeyDown or KeyUp for each key press and release,
    /// with the state of Shift, Ctrl and Alt, and passes every event on to the next hook.
    /// </summary>
    public class KeyboardHook
    {
        [DllImport("user32.dll")] static extern IntPtr SetWindowsHookEx(int idHook, HookProc lpfn, IntPtr hMod, uint dwThreadId);
        [DllImport("user32.dll")] static extern IntPtr CallNextHookEx(IntPtr hhk, int nCode, IntPtr wParam, IntPtr lParam);
        [DllImport("user32.dll")] static extern bool UnhookWindowsHookEx(IntPtr hhk);

        delegate IntPtr HookProc(int nCode, IntPtr wParam, IntPtr lParam);

        const int WH_KEYBOARD_LL = 13;
        const int WM_KEYDOWN = 0x0100;
        const int WM_KEYUP = 0x0101;
        const int WM_SYSKEYDOWN = 0x0104;
        const int WM_SYSKEYUP = 0x0105;

        public event Action<Keys, bool, bool, bool> KeyDown;
        public event Action<Keys, bool, bool, bool> KeyUp;

        // Kept in a field so that the collector does not free the procedure while it is hooked.
        readonly HookProc proc;
        readonly IntPtr hook;

        public KeyboardHook(bool install)
        {
            proc = HookCallback;
            if (install)
            {
                hook = SetWindowsHookEx(WH_KEYBOARD_LL, proc, Marshal.GetHINSTANCE(typeof(KeyboardHook).Module), 0);
            }
        }

        ~KeyboardHook()
        {
            UnhookWindowsHookEx(hook);
        }

        IntPtr HookCallback(int nCode, IntPtr wParam, IntPtr lParam)
        {
            if (nCode >= 0)
            {
                // The first field of KBDLLHOOKSTRUCT is the virtual key code.
                Keys key = (Keys)Marshal.ReadInt32(lParam);
                Keys modifiers = Control.ModifierKeys;
                bool shift = (modifiers & Keys.Shift) != 0;
                bool ctrl = (modifiers & Keys.Control) != 0;
                bool alt = (modifiers & Keys.Alt) != 0;
                int message = wParam.ToInt32();
                if (message == WM_KEYDOWN || message == WM_SYSKEYDOWN)
                {
                    KeyDown?.Invoke(key, shift, ctrl, alt);
                }
                else if (message == WM_KEYUP || message == WM_SYSKEYUP)
                {
                    KeyUp?.Invoke(key, shift, ctrl, alt);
                }
            }
            return CallNextHookEx(hook, nCode, wParam, lParam);
        }
    }
}

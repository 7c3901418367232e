/*
 * Runs a tray calculator whose window a global keyboard hook shows and hides on the NumLock or
 * tilde key. Each text change evaluates the typed expression through a MathEvaluator and writes
 * the formatted result back after an " =" marker. The hook handlers share vcounter and laston to
 * decide whether a key event shows or hides the form. Hiding, like pressing Enter, copies the last
 * result (lasta) to the clipboard and pushes the entry into the combo box history. Position, size,
 * number formats and history go to a per-user registry key in savedata and are read back in
 * Form1_Load, while a 50 ms timer presses NumLock whenever GetKeyState reports zero for it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using LoreSoft.MathExpressions;
using Microsoft.Win32;

namespace Kalk
{
    public class Form1 : Form
    {
        /// <summary>
        /// Win32 keyboard imports: GetKeyState and GetKeyboardState read key state, and keybd_event
        /// synthesizes the key presses used by PressKeyboardButton.
        /// </summary>
        [DllImport("user32.dll")] internal static extern short GetKeyState(int keyCode);
        [DllImport("user32.dll")] static extern void keybd_event(byte bVk, byte bScan, uint dwFlags, int dwExtraInfo);
        [DllImport("user32.dll")] static extern int SetKeyboardState(byte[] keyState);
        [DllImport("user32.dll")] static extern int GetKeyboardState(ref byte keyState);

        /// <summary>
        /// Whether the form is meant to be shown; handlers set it first and then copy it into
        /// Visible and TopMost.
        /// </summary>
        public bool vis;
        /// <summary>
        /// The NumLock/tilde handlers act only while this is true; timer1_Tick clears it around its
        /// synthetic NumLock press, and Kh_KeyDownOEMup clears it until the next tick sets it back.
        /// </summary>
        public bool dovis = true;
        public bool dovisonup;
        public bool showed;
        public KeyboardHook kh = new KeyboardHook(true);
        /// <summary>
        /// Counts toggle-key hook events, starting at 1. A down makes it 2 (even), which shows the
        /// form, sets laston to 2 and moves it to 3. The matching up makes it 4, but 4-2 is not
        /// above 2, so the form stays. The next down gives 5 (odd, ignored). The next up gives 6,
        /// and 6-2 &gt; 2 hides the form.
        /// </summary>
        public uint vcounter = 1u;
        /// <summary>
        /// Re-entry guard: textBox1_TextChanged assigns Text itself, which raises TextChanged
        /// again, and the nested call returns at once while this is false.
        /// </summary>
        public bool textch = true;
        bool mouseDown = false;
        Point lastLocation;
        /// <summary>
        /// Last formatted result, "err" after a failed evaluation, or "" before any evaluation; the
        /// clipboard is only written when it is neither.
        /// </summary>
        public string lasta = "";
        public string qstring = "";
        /// <summary>
        /// format1 and format2 are concatenated into one format string for the result. An empty
        /// format1 leaves format2 alone, so it can be a standard specifier such as "R" or "E3".
        /// </summary>
        public string format1 = "### ### ### ### ### ### ### ##";
        public string format2 = "0.00";
        /// <summary>
        /// vcounter value at the last show, so the key-up that belongs to the showing press cannot
        /// also hide the form.
        /// </summary>
        public uint laston = 0;
        /// <summary>
        /// Opened in Form1_Load; savedata uses it only after Form1_Shown has set showed, so it is
        /// never used before Load.
        /// </summary>
        public RegistryKey rk;
        /// <summary>
        /// Virtual-key code of NumLock, used both as an index into the 256-byte keyboard state and
        /// with GetKeyState.
        /// </summary>
        const int NumLock = 0x90;

        public MathEvaluator eval = new MathEvaluator();

        private IContainer components;
        private ComboBox textBox1;
        private ContextMenuStrip contextMenuStrip1;
        private ToolStripMenuItem видимостьФормыToolStripMenuItem;
        private ToolStripMenuItem выходToolStripMenuItem;
        private NotifyIcon notifyIcon1;
        private System.Windows.Forms.Timer timer1;
        private ToolStripMenuItem автозагрузкаToolStripMenuItem;
        private Button button1;
        private ToolStripMenuItem очиститьИсториюToolStripMenuItem;

        public Form1()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Show half of the toggle: acts only when the incremented vcounter is even (see vcounter)
        /// and records it in laston.
        /// </summary>
        public void Kh_KeyEvent_down(Keys key, bool Shift, bool Ctrl, bool Alt)
        {
            if ((key == Keys.NumLock | key == Keys.Oemtilde) && dovis)
            {
                vcounter++;
                if (vcounter % 2 == 0)
                {
                    vis = true;
                    laston = vcounter;
                    vcounter++;
                    Visible = vis;
                    TopMost = vis;
                    // Clamps the form into the primary working area with 51 pixels left at the
                    // bottom; with a working height of 1040 the Y position is at most 989, and
                    // neither coordinate goes below 0.
                    int mh = Screen.PrimaryScreen.WorkingArea.Height - 51;
                    int mw = Screen.PrimaryScreen.WorkingArea.Width - Width;
                    Location = new Point(Math.Max(Math.Min(Location.X, mw), 0), Math.Max(Math.Min(Location.Y, mh), 0));
                    Update();
                    if (!vis)
                    {
                        textBox1_TextChanged(new object(), new EventArgs());
                        if ((lasta != "") & (lasta != "err"))
                        {
                            Clipboard.SetText(lasta);
                        }
                        textBox1.SelectionStart = 0;
                        textBox1.SelectionLength = textBox1.Text.Length;
                    }
                    // Activates the window and focuses the combo box so typing goes straight into
                    // the expression.
                    Activate(); textBox1.Focus();
                }
            }
        }

        /// <summary>
        /// Hide half of the toggle: runs on an even count at least three steps after laston, then
        /// copies the result and records the entry in history.
        /// </summary>
        public void Kh_KeyEvent_up(Keys key, bool Shift, bool Ctrl, bool Alt)
        {
            if ((key == Keys.NumLock | key == Keys.Oemtilde) && dovis)
            {
                vcounter++;
                if ((vcounter % 2 == 0) & (vcounter - laston > 2))
                {
                    vis = false;
                    vcounter++;
                    TopMost = vis;
                    Visible = vis;
                    if (!vis)
                    {
                        textBox1_TextChanged(new object(), new EventArgs());
                        if ((lasta != "err") & (lasta != ""))
                        {
                            Clipboard.SetText(lasta);
                            textBox1.SelectionStart = 0;
                            textBox1.SelectionLength = textBox1.Text.Length;
                            if (textBox1.Items.Count > 0)
                            {
                                // Skips the insert when the top history entry already equals the
                                // current text, so repeated hides add no duplicates.
                                if (textBox1.Text != textBox1.Items[0].ToString())
                                {
                                    textBox1.Items.Insert(0, textBox1.Text);
                                }
                            }
                            else
                            {
                                textBox1.Items.Insert(0, textBox1.Text);
                            }

                            // Keeps the history at no more than 50 entries by dropping the oldest
                            // (last) one.
                            if (textBox1.Items.Count > 50)
                            {
                                textBox1.Items.RemoveAt(textBox1.Items.Count - 1);
                            }
                        }
                    }

                    Focus(); textBox1.Focus();
                }
            }
        }

        /// <summary>
        /// Tilde-only variant: a down while hidden shows the form, and a down while shown sets
        /// dovisonup so the following release hides it.
        /// </summary>
        public void Kh_KeyDownOEMdown(Keys key, bool Shift, bool Ctrl, bool Alt)
        {
            Console.WriteLine("OEN down " + key.ToString());
            if (key == Keys.Oemtilde)
            {
                if (!vis)
                {
                    vis = true;
                    byte[] keys = new byte[256];
                    GetKeyboardState(ref keys[0]);
                    Visible = vis;
                    TopMost = vis;
                    Focus(); textBox1.Focus(); textBox1.Select();
                    dovis = true;
                    Console.WriteLine("Kh2 - " + dovis);
                }
                else
                {
                    if (vis)
                    {
                        dovisonup = true;
                    }
                }
            }
        }

        /// <summary>
        /// Hides only when the preceding down set dovisonup. It sets dovisonup again, so the next
        /// release with vis false clears it and does nothing.
        /// </summary>
        public void Kh_KeyDownOEMup(Keys key, bool Shift, bool Ctrl, bool Alt)
        {
            Console.WriteLine("OEN up " + key.ToString());
            if (key == Keys.Oemtilde)
            {
                if (!dovisonup)
                {
                    return;
                }
                dovisonup = false;
                if (vis)
                {
                    dovisonup = true;
                    dovis = false;
                    vis = false;
                    byte[] keys = new byte[256];
                    GetKeyboardState(ref keys[0]);
                    TopMost = vis;
                    Visible = vis;
                    Console.WriteLine("Kh2 - " + dovis);
                }
            }
        }

        /// <summary>
        /// Sends a down and then an up event for keyCode with the extended-key flag; for NumLock
        /// this flips its toggle state once.
        /// </summary>
        void PressKeyboardButton(Keys keyCode)
        {
            const uint KEYEVENTF_EXTENDEDKEY = 0x0001;
            const uint KEYEVENTF_KEYUP = 0x0002;
            keybd_event((byte)keyCode, 0x45, KEYEVENTF_EXTENDEDKEY, 0);
            keybd_event((byte)keyCode, 0x45, KEYEVENTF_EXTENDEDKEY | KEYEVENTF_KEYUP, 0);
        }

        /// <summary>
        /// Creates or opens the settings key, registers evaluator variables, restores geometry,
        /// formats and history, makes the form borderless with lime as the transparent colour,
        /// subscribes to the hook and turns NumLock on.
        /// </summary>
        private void Form1_Load(object sender, EventArgs e)
        {
            rk = Registry.CurrentUser.CreateSubKey(@"Software\brivavio\Calculator");
            автозагрузкаToolStripMenuItem.Checked = IsStartupItem();
            // Degrees-to-radians factor, exposed as "gr" and "гр"; for example 30*gr evaluates to
            // about 0.5236.
            double pol = Math.PI / 180.0;
            // Each ф-value equals π·d²/400 rounded to three places for the number d in its name,
            // e.g. ф10 → 0.785 and ф40 → 12.566.
            eval.Variables.Add("ф4", 0.126);
            eval.Variables.Add("ф5", 0.196);
            eval.Variables.Add("ф6", 0.283);
            eval.Variables.Add("ф8", 0.503);
            eval.Variables.Add("ф10", 0.785);
            eval.Variables.Add("ф12", 1.131);
            eval.Variables.Add("ф14", 1.539);
            eval.Variables.Add("ф16", 2.011);
            eval.Variables.Add("ф18", 2.545);
            eval.Variables.Add("ф20", 3.142);
            eval.Variables.Add("ф22", 3.801);
            eval.Variables.Add("ф25", 4.909);
            eval.Variables.Add("ф28", 6.158);
            eval.Variables.Add("ф32", 8.042);
            eval.Variables.Add("ф36", 10.179);
            eval.Variables.Add("ф40", 12.566);
            eval.Variables.Add("gr", pol);
            eval.Variables.Add("гр", pol);

            FormBorderStyle = FormBorderStyle.None;
            // Defaults apply when a value is absent; the (int) casts expect the DWORD values
            // savedata writes.
            DesktopLocation = new Point((int)rk.GetValue("StartX", 100), (int)rk.GetValue("StartY", 100));
            Height = (int)rk.GetValue("Height", Height);
            Width = (int)rk.GetValue("Width", Width);
            format1 = (string)rk.GetValue("Format1", format1);
            format2 = (string)rk.GetValue("Format2", format2);
            // Reads exactly ItemsCount entries (0 when absent), so stale higher ItemN values from
            // a longer history are ignored.
            for (int i = 0; i < (int)rk.GetValue("ItemsCount", 0); i++)
            {
                textBox1.Items.Add((string)rk.GetValue("Item" + i.ToString(), 0));
            }
            StartPosition = FormStartPosition.Manual;
            BackColor = Color.Lime;
            TransparencyKey = Color.Lime;
            kh.KeyUp += Kh_KeyEvent_up;
            kh.KeyDown += Kh_KeyEvent_down;
            byte[] keys = new byte[256];
            GetKeyboardState(ref keys[0]);
            // The low bit of a GetKeyboardState byte is the toggle; any value other than 1
            // (toggled, not held) triggers one NumLock press.
            bool numil = keys[NumLock] != 1;
            if (numil)
            {
                PressKeyboardButton(Keys.NumLock);
            }
            UpdateHelper.Update();
        }

        /// <summary>
        /// Returns until Form1_Shown sets showed, so the Move events raised while Form1_Load
        /// restores the location do not overwrite stored values.
        /// </summary>
        public void savedata()
        {
            if (!showed)
            {
                return;
            }
            rk.SetValue("StartX", Location.X);
            rk.SetValue("StartY", Location.Y);
            rk.SetValue("Width", Width);
            rk.SetValue("Height", Height);
            // Writes Item0 to ItemN-1 and then the count; older entries beyond N stay in the key
            // but are not read back.
            for (int i = 0; i < textBox1.Items.Count; i++)
            {
                rk.SetValue("Item" + i.ToString(), textBox1.Items[i].ToString());
            }
            rk.SetValue("ItemsCount", textBox1.Items.Count);
            rk.SetValue("FormVisible", vis);
            rk.SetValue("Format1", format1);
            rk.SetValue("Format2", format2);
        }

        /// <summary>
        /// Evaluation pipeline: take the text before the first '=', normalise the decimal
        /// separators, rewrite exponent and power notation, evaluate, format and write "expression
        /// =" plus U+205F plus result back into the box.
        /// </summary>
        private void textBox1_TextChanged(object sender, EventArgs e)
        {
            // The caret is captured before the guard so it can be restored after Text is replaced.
            int i = textBox1.SelectionStart;
            if (!textch)
            {
                return;
            }

            qstring = textBox1.Text;

            // Both '.' and ',' are converted to the current culture's decimal separator before
            // parsing.
            String zap = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator;

            try
            {
                // The appended "=" guarantees IndexOf finds one, so the result tail of the
                // previous evaluation is cut off; "2+3 =" plus U+205F and "5.00" becomes "2+3".
                String input = qstring + "=";
                input = input.Substring(0, input.IndexOf("=")).Replace(".", zap).Replace(",", zap);
                input = input.ToLower().Trim();

                // Each "=" in the pattern stands in for the separator inside the character class.
                // The e+ and e- forms are rewritten before the plain e form, so "2e-4" becomes
                // "2*(10^-4)" and "1.5e3" becomes "1.5*(10^3)".
                input = Regex.Replace(input, "([0-9=]{1,})e\\+([0-9=]{1,})".Replace("=", zap), "$1*(10^$2)");
                input = Regex.Replace(input, "([0-9=]{1,})e\\-([0-9=]{1,})".Replace("=", zap), "$1*(10^-$2)");
                input = Regex.Replace(input, "([0-9=]{1,})e([0-9=]{1,})".Replace("=", zap), "$1*(10^$2)");
                // Wraps a numeric power in parentheses, e.g. "-2^2" becomes "-(2^2)".
                input = Regex.Replace(input, "([0-9=]{1,})\\^([0-9=]{1,})".Replace("=", zap), "($1^$2)");
                lasta = eval.Evaluate(input).ToString(format1 + format2).Trim();
            }
            catch
            {
                // Any exception from parsing, evaluation or formatting ends up here.
                lasta = "err";
            }
            // Suppresses the TextChanged raised by the assignments below.
            textch = false;
            if (lasta != "err")
            {
                String input = qstring + "=";
                input = input.Substring(0, input.IndexOf("=")).Replace(".", zap).Replace(",", zap);
                input = input.ToLower().Trim();
                textBox1.Text = input + " =" + '\u205F' + lasta;
            }
            else
            {
                // On error the text is kept up to the "=" plus U+205F marker, so a stale result is
                // removed but a plain '=' typed by the user stays.
                String input = qstring + "=" + '\u205F';
                input = input.Substring(0, input.IndexOf("=" + '\u205F'));

                textBox1.Text = input;
            }

            // Restores the caret, capped at the raw text length so it never lands inside the
            // appended result.
            textBox1.SelectionStart = Math.Min(qstring.Length, i);
            textch = true;
        }

        /// <summary>
        /// When text is selected, as it is after Enter or a hide, an operator key replaces the box
        /// with the previous result and puts the caret at its end, so the operator continues from
        /// it.
        /// </summary>
        private void textBox1_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (((e.KeyChar == '+') | (e.KeyChar == '-') | (e.KeyChar == '/') | (e.KeyChar == '*') | (e.KeyChar == '^')) && (textBox1.SelectionLength > 0))
            {
                textBox1.Text = lasta;
                textBox1.SelectionStart = lasta.Length;
            }
        }

        /// <summary>
        /// Checked gives a sizable bordered window with the normal background; unchecked returns to
        /// borderless with the lime transparency colour.
        /// </summary>
        private void видимостьФормыToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (видимостьФормыToolStripMenuItem.Checked)
            {
                FormBorderStyle = FormBorderStyle.Sizable;
                BackColor = Control.DefaultBackColor;
            }
            else
            {
                FormBorderStyle = FormBorderStyle.None;
                BackColor = Color.Lime;
            }
        }

        private void textBox1_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Ctrl+1…9 set that many decimals and Ctrl+0 sets none. Ctrl+= toggles digit grouping,
        /// Ctrl+E gives scientific, Ctrl+F gives fixed two decimals and Ctrl+D gives round-trip.
        /// Any of these re-evaluates the expression.
        /// </summary>
        private void textBox1_KeyDown(object sender, KeyEventArgs e)
        {
            bool str = false;
            if (e.Control && e.KeyCode == Keys.D1)
            {
                str = true;
                format2 = "0.0";
                e.SuppressKeyPress = true;
            }
            if (e.Control && e.KeyCode == Keys.D2)
            {
                str = true;
                format2 = "0.00";
                e.SuppressKeyPress = true;
            }
            if (e.Control && e.KeyCode == Keys.D3)
            {
                str = true;
                format2 = "0.000";
                e.SuppressKeyPress = true;
            }
            if (e.Control && e.KeyCode == Keys.D4)
            {
                str = true;
                format2 = "0.0000";
                e.SuppressKeyPress = true;
            }
            if (e.Control && e.KeyCode == Keys.D5)
            {
                str = true;
                format2 = "0.00000";
                e.SuppressKeyPress = true;
            }
            if (e.Control && e.KeyCode == Keys.D6)
            {
                str = true;
                format2 = "0.000000";
                e.SuppressKeyPress = true;
            }
            if (e.Control && e.KeyCode == Keys.D7)
            {
                str = true;
                format2 = "0.0000000";
                e.SuppressKeyPress = true;
            }
            if (e.Control && e.KeyCode == Keys.D8)
            {
                str = true;
                format2 = "0.00000000";
                e.SuppressKeyPress = true;
            }
            if (e.Control && e.KeyCode == Keys.D9)
            {
                str = true;
                format2 = "0.000000000";
                e.SuppressKeyPress = true;
            }
            if (e.Control && e.KeyCode == Keys.D0)
            {
                str = true;
                format2 = "0";
                e.SuppressKeyPress = true;
            }
            if (e.Control && e.KeyCode == Keys.Oemplus)
            {
                str = true;
                if (format1 == "")
                {
                    format1 = "### ### ### ### ### ### ### ##";
                    // "R" and "E3" are swapped out because, appended to the grouping pattern, they
                    // would be read as part of a custom format.
                    if (format2 == "R" || format2 == "E3")
                    {
                        format2 = "#.##";
                    }
                }
                else
                {
                    format1 = "";
                }
                e.SuppressKeyPress = true;
            }
            if (e.Control && e.KeyCode == Keys.E)
            {
                str = true;
                format1 = "";
                format2 = "E3";
                e.SuppressKeyPress = true;
            }
            if (e.Control && e.KeyCode == Keys.F)
            {
                str = true;
                format1 = "";
                format2 = "0.00";
                e.SuppressKeyPress = true;
            }
            if (e.Control && e.KeyCode == Keys.D)
            {
                str = true;
                format1 = "";
                format2 = "R";
                e.SuppressKeyPress = true;
            }

            if (str)
            {
                textBox1_TextChanged(sender, new EventArgs());
            }

            // Shift+Up/Down step opacity by 0.1, kept between about 0.1 and 1.0 by the bounds
            // checks.
            if (e.Shift & (e.KeyCode == Keys.Up) && (Opacity <= 0.9))
            {
                Opacity += 0.1;
            }
            if (e.Shift & (e.KeyCode == Keys.Down) && (Opacity >= 0.2))
            {
                Opacity -= 0.1;
            }
            if (e.Control && e.KeyCode == Keys.Left)
            {
                Width -= 1;
            }
            if (e.Control && e.KeyCode == Keys.Right)
            {
                Width += 1;
            }
            if (e.KeyCode == Keys.Escape)
            {
                e.SuppressKeyPress = true;
            }
            // Tilde is the show/hide key, so it is kept out of the text.
            if (e.KeyCode == Keys.Oemtilde)
            {
                e.SuppressKeyPress = true;
            }
            if (e.KeyCode == Keys.Return)
            {
                e.SuppressKeyPress = true;
                textBox1_TextChanged(sender, new EventArgs());
                if ((lasta != "err") & (lasta != ""))
                {
                    Clipboard.SetText(lasta);
                }
                textBox1.SelectionStart = 0;
                textBox1.SelectionLength = textBox1.Text.Length;
                if (textBox1.Items.Count > 0)
                {
                    if (textBox1.Text != textBox1.Items[0].ToString())
                    {
                        textBox1.Items.Insert(0, textBox1.Text);
                    }
                }
                else
                {
                    textBox1.Items.Insert(0, textBox1.Text);
                }
                // Past 60 entries, every entry from index 59 on that does not start with "!" is
                // removed, then the last one. With 61 unpinned items, the loop removes indices 59
                // and 60, leaving 59, and the final RemoveAt leaves 58.
                if (textBox1.Items.Count > 60)
                {
                    for (int i = 59; i < textBox1.Items.Count; i++)
                    {
                        if (!textBox1.Items[i].ToString().StartsWith("!", StringComparison.Ordinal))
                        {
                            textBox1.Items.RemoveAt(i);
                            i--;
                        }
                    }
                    textBox1.Items.RemoveAt(textBox1.Items.Count - 1);
                }
            }
            // Runs on every key down, so format and history changes are persisted at once.
            savedata();
        }

        /// <summary>
        /// Cancels closing and only hides the form, so the application ends only through the exit
        /// menu item.
        /// </summary>
        private void Form1_FormClosing(object sender, FormClosingEventArgs e)
        {
            Visible = false;
            vis = false;
            e.Cancel = true;
        }

        private void выходToolStripMenuItem_Click(object sender, EventArgs e)
        {
            savedata();
            notifyIcon1.Dispose();
            Dispose();
            Application.Exit();
        }

        /// <summary>
        /// vis starts false, so the form hides right after its first show and the application
        /// starts in the tray; showed then enables savedata.
        /// </summary>
        private void Form1_Shown(object sender, EventArgs e)
        {
            if (!vis)
            {
                Hide();
            }
            showed = true;
        }

        private void notifyIcon1_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            vis = true;
            Visible = vis;
            Focus();
        }

        private void notifyIcon1_MouseClick(object sender, MouseEventArgs e)
        {
            vis = true;
            Visible = vis;
            Focus();
        }

        private void Form1_Move(object sender, EventArgs e)
        {
            savedata();
        }

        private void Form1_ResizeEnd(object sender, EventArgs e)
        {
            savedata();
        }

        private void textBox1_MouseDown(object sender, MouseEventArgs e)
        {
        }

        /// <summary>
        /// Drags the borderless form by its background using the grab offset from Form1_MouseDown,
        /// clamped like the show path.
        /// </summary>
        private void Form1_MouseMove(object sender, MouseEventArgs e)
        {
            if (mouseDown)
            {
                int mh = Screen.PrimaryScreen.WorkingArea.Height - 51;
                int mw = Screen.PrimaryScreen.WorkingArea.Width - Width;
                Location = new Point(Math.Max(Math.Min(Location.X - lastLocation.X + e.X, mw), 0), Math.Max(Math.Min(Location.Y - lastLocation.Y + e.Y, mh), 0));
                Update();
            }
        }

        private void Form1_MouseDown(object sender, MouseEventArgs e)
        {
            mouseDown = true;
            lastLocation = e.Location;
        }

        private void Form1_MouseUp(object sender, MouseEventArgs e)
        {
            mouseDown = false;
        }

        private void textBox1_MouseUp(object sender, MouseEventArgs e)
        {
        }

        /// <summary>
        /// Uses the mouseDown flag set by the form's handler and moves without the screen clamp.
        /// </summary>
        private void textBox1_MouseMove(object sender, MouseEventArgs e)
        {
            if (mouseDown)
            {
                Location = new Point(Location.X - lastLocation.X + e.X, Location.Y - lastLocation.Y + e.Y);
                Update();
            }
        }

        private void textBox1_DrawItem(object sender, DrawItemEventArgs e)
        {
        }

        /// <summary>
        /// Runs every 50 ms. A zero from GetKeyState means NumLock is neither toggled nor held, and
        /// one press turns it back on.
        /// </summary>
        private void timer1_Tick(object sender, EventArgs e)
        {
            dovis = false;
            byte[] keys = new byte[256];
            GetKeyboardState(ref keys[0]);
            int num = GetKeyState(NumLock) & 0xffff;
            if(num == 0)
            {
                PressKeyboardButton(Keys.NumLock);
            }
            dovis = true;
        }

        /// <summary>
        /// CheckOnClick has already flipped Checked before this runs. DeleteValue with false does
        /// not throw when the value is missing.
        /// </summary>
        private void AddApplicationToStartup()
        {
            RegistryKey key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion\Run", true);
            if (автозагрузкаToolStripMenuItem.Checked)
            {
                key.SetValue("Ar360Calculator", Application.ExecutablePath);
            }
            else
            {
                key.DeleteValue("Ar360Calculator", false);
            }
            key.Close();
        }
        /// <summary>
        /// True only when the Run value equals the current executable path; a missing key or value
        /// throws and is reported as false.
        /// </summary>
        private bool IsStartupItem()
        {
            try
            {
                RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\Windows\CurrentVersion\Run", true);
                if (key.GetValue("Ar360Calculator").ToString() != Application.ExecutablePath)
                {
                    return false;
                }
                return true;
            }
            catch
            {
                return false;
            }

        }

        private void автозагрузкаToolStripMenuItem_Click(object sender, EventArgs e)
        {
            AddApplicationToStartup();
        }

        /// <summary>
        /// Replays one toggle-key press through the hook handlers. With vcounter at 4 after a show,
        /// down makes it 5 (ignored) and up makes it 6, which hides the form.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            Kh_KeyEvent_down(Keys.Oemtilde, false, false, false);
            Kh_KeyEvent_up(Keys.Oemtilde, false, false, false);
        }

        /// <summary>
        /// Removes every history entry not starting with "!", stepping i back after each removal so
        /// no entry is skipped.
        /// </summary>
        private void очиститьИсториюToolStripMenuItem_Click(object sender, EventArgs e)
        {
            for (int i = 0; i < textBox1.Items.Count; i++)
            {
                if (!textBox1.Items[i].ToString().StartsWith("!", StringComparison.Ordinal))
                {
                    textBox1.Items.RemoveAt(i);
                    i--;
                }
            }
            savedata();
        }

        /// <summary>
        /// Draws a 5-pixel dark gray frame around the combo box.
        /// </summary>
        private void Form1_Paint(object sender, PaintEventArgs e)
        {
            Graphics g = CreateGraphics();
            Pen pen = new Pen(Color.DarkGray);
            pen.Width = 5;
            g.DrawRectangle(pen, textBox1.Location.X, textBox1.Location.Y, textBox1.Width, textBox1.Height);
            pen.Dispose();
            g.Dispose();
        }

        /// <summary>
        /// Draws the button as a dark gray square with a white diagonal cross.
        /// </summary>
        private void button1_Paint(object sender, PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            Pen pen = new Pen(Color.DarkGray);
            pen.Width = 20;
            g.DrawRectangle(pen, 0, 0, button1.Width, button1.Height);
            pen.Color = Color.White;
            pen.Width = 2;
            g.DrawLine(pen, 0, 0, button1.Width, button1.Height);
            g.DrawLine(pen, 0, button1.Height, button1.Width, 0);
            pen.Color = Color.DarkGray;
            pen.Width = 5;
            g.DrawRectangle(pen, 0, 0, button1.Width, button1.Height);
            pen.Dispose();
        }
        private void Form1_VisibleChanged(object sender, EventArgs e)
        {
        }

        private void Form1_Activated(object sender, EventArgs e)
        {
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The height is fixed at 125 because MinimumSize and MaximumSize share it. KeyPreview lets
        /// the form see keys first, and timer1 starts enabled at 50 ms.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(Form1));
            textBox1 = new ComboBox();
            contextMenuStrip1 = new ContextMenuStrip(components);
            видимостьФормыToolStripMenuItem = new ToolStripMenuItem();
            автозагрузкаToolStripMenuItem = new ToolStripMenuItem();
            очиститьИсториюToolStripMenuItem = new ToolStripMenuItem();
            выходToolStripMenuItem = new ToolStripMenuItem();
            notifyIcon1 = new NotifyIcon(components);
            timer1 = new System.Windows.Forms.Timer(components);
            button1 = new Button();
            contextMenuStrip1.SuspendLayout();
            SuspendLayout();
            // 
            // textBox1
            // 
            textBox1.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            textBox1.AutoCompleteSource = AutoCompleteSource.ListItems;
            textBox1.ContextMenuStrip = contextMenuStrip1;
            textBox1.Cursor = Cursors.Default;
            textBox1.DropDownHeight = 300;
            textBox1.Font = new Font("Times New Roman", 18F);
            textBox1.IntegralHeight = false;
            textBox1.Location = new Point(12, 13);
            textBox1.Name = "textBox1";
            textBox1.Size = new Size(969, 49);
            textBox1.TabIndex = 2;
            textBox1.DrawItem += textBox1_DrawItem;
            textBox1.SelectedIndexChanged += textBox1_SelectedIndexChanged;
            textBox1.TextChanged += textBox1_TextChanged;
            textBox1.KeyDown += textBox1_KeyDown;
            textBox1.KeyPress += textBox1_KeyPress;
            textBox1.MouseDown += textBox1_MouseDown;
            textBox1.MouseMove += textBox1_MouseMove;
            textBox1.MouseUp += textBox1_MouseUp;
            // 
            // contextMenuStrip1
            // 
            contextMenuStrip1.ImageScalingSize = new Size(24, 24);
            contextMenuStrip1.Items.AddRange(new ToolStripItem[] {
                видимостьФормыToolStripMenuItem,
                автозагрузкаToolStripMenuItem,
                очиститьИсториюToolStripMenuItem,
                выходToolStripMenuItem});
            contextMenuStrip1.Name = "contextMenuStrip1";
            contextMenuStrip1.Size = new Size(238, 132);
            // 
            // видимостьФормыToolStripMenuItem
            // 
            видимостьФормыToolStripMenuItem.CheckOnClick = true;
            видимостьФормыToolStripMenuItem.Name = "видимостьФормыToolStripMenuItem";
            видимостьФормыToolStripMenuItem.Size = new Size(237, 32);
            видимостьФормыToolStripMenuItem.Text = "Видимость формы";
            видимостьФормыToolStripMenuItem.Click += видимостьФормыToolStripMenuItem_Click;
            // 
            // автозагрузкаToolStripMenuItem
            // 
            автозагрузкаToolStripMenuItem.CheckOnClick = true;
            автозагрузкаToolStripMenuItem.Name = "автозагрузкаToolStripMenuItem";
            автозагрузкаToolStripMenuItem.Size = new Size(237, 32);
            автозагрузкаToolStripMenuItem.Text = "Автозагрузка";
            автозагрузкаToolStripMenuItem.Click += автозагрузкаToolStripMenuItem_Click;
            // 
            // очиститьИсториюToolStripMenuItem
            // 
            очиститьИсториюToolStripMenuItem.Name = "очиститьИсториюToolStripMenuItem";
            очиститьИсториюToolStripMenuItem.Size = new Size(237, 32);
            очиститьИсториюToolStripMenuItem.Text = "Очистить историю";
            очиститьИсториюToolStripMenuItem.Click += очиститьИсториюToolStripMenuItem_Click;
            // 
            // выходToolStripMenuItem
            // 
            выходToolStripMenuItem.Name = "выходToolStripMenuItem";
            выходToolStripMenuItem.Size = new Size(237, 32);
            выходToolStripMenuItem.Text = "Выход";
            выходToolStripMenuItem.Click += выходToolStripMenuItem_Click;
            // 
            // notifyIcon1
            // 
            notifyIcon1.ContextMenuStrip = contextMenuStrip1;
            notifyIcon1.Icon = (Icon)resources.GetObject("notifyIcon1.Icon");
            notifyIcon1.Text = "notifyIcon1";
            notifyIcon1.Visible = true;
            notifyIcon1.MouseClick += notifyIcon1_MouseClick;
            notifyIcon1.MouseDoubleClick += notifyIcon1_MouseDoubleClick;
            // 
            // timer1
            // 
            timer1.Enabled = true;
            timer1.Interval = 50;
            timer1.Tick += timer1_Tick;
            // 
            // button1
            // 
            button1.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            button1.Cursor = Cursors.Hand;
            button1.FlatAppearance.BorderSize = 0;
            button1.Location = new Point(986, 10);
            button1.Name = "button1";
            button1.Size = new Size(20, 20);
            button1.TabIndex = 3;
            button1.Text = "Закрыть";
            button1.TextAlign = ContentAlignment.TopCenter;
            button1.UseVisualStyleBackColor = true;
            button1.Click += button1_Click;
            button1.Paint += button1_Paint;
            // 
            // Form1
            // 
            AutoScaleDimensions = new SizeF(9F, 20F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(1019, 69);
            Controls.Add(button1);
            Controls.Add(textBox1);
            Cursor = Cursors.SizeAll;
            Icon = (Icon)resources.GetObject("$this.Icon");
            KeyPreview = true;
            MaximizeBox = false;
            MaximumSize = new Size(1000000022, 125);
            MinimizeBox = false;
            MinimumSize = new Size(350, 125);
            Name = "Form1";
            Text = "Калькулятор";
            TopMost = true;
            Activated += Form1_Activated;
            FormClosing += Form1_FormClosing;
            Load += Form1_Load;
            Shown += Form1_Shown;
            ResizeEnd += Form1_ResizeEnd;
            VisibleChanged += Form1_VisibleChanged;
            Paint += Form1_Paint;
            MouseDown += Form1_MouseDown;
            MouseMove += Form1_MouseMove;
            MouseUp += Form1_MouseUp;
            Move += Form1_Move;
            contextMenuStrip1.ResumeLayout(false);
            ResumeLayout(false);
        }
    }
}

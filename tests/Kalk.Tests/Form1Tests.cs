/*
 * Drives the Kalk calculator form through reflection. KalkFixture starts the real entry point once
 * on its own STA thread, and every Form1Tests instance shares that running form. Each test posts
 * its work to the form's UI thread with On and calls private handlers by name through Call and
 * Key. It then checks the shown text, history items, clipboard and HKCU registry values. Disposing
 * the fixture clicks the exit menu item and waits for the UI thread to end.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Kalk;
using Microsoft.Win32;
using Xunit;

/// <summary>
/// Starts Kalk as its Program does, on a UI thread of its own, with no saved settings and the Run
/// key that Windows always has. Disposing it chooses Выход, which must end the program.
/// </summary>
public sealed class KalkFixture : IDisposable
{
    public const string Key = @"Software\brivavio\Calculator";
    public readonly Form1 Form;
    public readonly bool ShownAtStart;
    readonly Thread ui;

    public KalkFixture()
    {
        // Deleting the settings key, with no error if it is absent, makes the program start with
        // defaults; CreateSubKey only opens the Run key where it already exists.
        Registry.CurrentUser.DeleteSubKeyTree(Key, false);
        Registry.CurrentUser.CreateSubKey(@"Software\Microsoft\Windows\CurrentVersion\Run");
        ui = new Thread(() =>
        {
            // The invariant culture makes the point the decimal separator, which expected strings
            // such as 1 234.50 assume.
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            // Invoking the assembly's entry point runs the program as it would normally start, and
            // this thread stays inside it until the program ends.
            typeof(Form1).Assembly.EntryPoint.Invoke(null, null);
        });
        ui.SetApartmentState(ApartmentState.STA);
        ui.Start();
        // Polls every 50 ms until the form exists and its showed flag is set; there is no timeout,
        // so a program that never shows its form hangs here.
        while (Form == null || !Form.showed)
        {
            Thread.Sleep(50);
            Form = Application.OpenForms.OfType<Form1>().FirstOrDefault();
        }
        // Read at once, before any test hides the window, so the start test sees the state the
        // program came up in.
        ShownAtStart = Form.vis && Form.Visible;
    }

    public void Dispose()
    {
        // Posts the menu click without waiting for it, then gives the UI thread 10 seconds to
        // finish.
        Form.BeginInvoke((Action)(() => Form1Tests.Get<ToolStripMenuItem>(Form, "выходToolStripMenuItem").PerformClick()));
        if (!ui.Join(10000))
        {
            throw new TimeoutException("Выход did not end the program");
        }
    }
}

public class Form1Tests : IClassFixture<KalkFixture>
{
    /// <summary>
    /// Digit groups are split by literal spaces; with format2 0.00, the tests expect 1234.5 to show
    /// as 1 234.50.
    /// </summary>
    const string Grouped = "### ### ### ### ### ### ### ##";
    readonly KalkFixture kalk;
    readonly Form1 form;

    public Form1Tests(KalkFixture kalk)
    {
        this.kalk = kalk;
        form = kalk.Form;
        // xUnit makes a new instance of this class for each test while the fixture's form keeps
        // its state, so formats, history and text are reset here every time.
        On(() =>
        {
            form.format1 = Grouped;
            form.format2 = "0.00";
            Box.Items.Clear();
            Box.Text = "";
        });
    }

    public static T Get<T>(Form1 form, string field)
    {
        // A wrong field name makes GetField return null, and the call then fails with
        // NullReferenceException.
        return (T)typeof(Form1).GetField(field, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
    }

    ComboBox Box => Get<ComboBox>(form, "textBox1");

    object Call(string method, params object[] args)
    {
        // An exception thrown inside the handler comes out wrapped in TargetInvocationException.
        return typeof(Form1).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, args);
    }

    void On(Action action) => form.Invoke(action);

    /// <summary>
    /// Calls the KeyDown handler directly, so no real key goes through the box; modifiers are
    /// passed as flags, as in Keys.Control | Keys.D3.
    /// </summary>
    void Key(Keys keys) => Call("textBox1_KeyDown", Box, new KeyEventArgs(keys));

    /// <summary>
    /// 0x90 is the Windows virtual-key code for Num Lock; the low bit of GetKeyState's short result
    /// is 1 while the key is toggled on.
    /// </summary>
    static int NumLock() => (short)typeof(Form1).GetMethod("GetKeyState", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { 0x90 }) & 1;

    [Fact]
    public void StartShowsTheWindowTurnsNumLockOnAndSetsPresets()
    {
        Assert.True(kalk.ShownAtStart);
        On(() =>
        {
            Assert.Equal(1, NumLock());
            Assert.Equal(2.011, form.eval.Variables["ф16"]);
            Assert.Equal(Math.PI / 180, form.eval.Variables["гр"]);
            Assert.True(Get<NotifyIcon>(form, "notifyIcon1").Visible);
        });
    }

    /// <summary>
    /// Setting Text alone must re-evaluate. A readable expression gets ' =', U+205F and the
    /// formatted value; Ф16 is lowered to ф16 and the comma becomes a point. Text that does not
    /// evaluate gets no result, and a stale result after it is stripped, leaving '2+ '.
    /// </summary>
    [Theory]
    [InlineData("1234,5", "1234.5 =\u205F1 234.50")]
    [InlineData("3*Ф16", "3*ф16 =\u205F6.03")]
    [InlineData("2,5e+3", "2.5e+3 =\u205F2 500.00")]
    [InlineData("2^3", "2^3 =\u205F8.00")]
    [InlineData("sin(30*gr)", "sin(30*gr) =\u205F0.50")]
    [InlineData("2+", "2+")]
    [InlineData("2+ =\u205F9.00", "2+ ")]
    public void TypingShowsTheValueOrNoResult(string typed, string shown)
    {
        On(() =>
        {
            Box.Text = typed;
            Assert.Equal(shown, Box.Text);
        });
    }

    [Fact]
    public void EnterCopiesSelectsAndAddsToHistoryOnce()
    {
        On(() =>
        {
            Box.Text = "2*3";
            Key(Keys.Return);
            // The second Enter on the same text must add no second history entry and leave the
            // saved ItemsCount at 1.
            Key(Keys.Return);
            Assert.Equal("6.00", Clipboard.GetText());
            Assert.Equal(Box.Text.Length, Box.SelectionLength);
            Assert.Equal(new[] { "2*3 =\u205F6.00" }, Box.Items.Cast<string>());
            Assert.Equal(1, Registry.CurrentUser.OpenSubKey(KalkFixture.Key).GetValue("ItemsCount"));
        });
    }

    [Fact]
    public void HistoryPastSixtyDropsOldEntriesButPinnedOnes()
    {
        On(() =>
        {
            // 58 plain entries, two pinned '!' entries and 'old' make 61, so the new result pushes
            // the list past 60.
            Box.Items.AddRange(Enumerable.Range(0, 58).Select(i => (object)("e" + i)).ToArray());
            Box.Items.AddRange(new object[] { "!a", "!b", "old" });
            Box.Text = "1+1";
            Key(Keys.Return);
            // Only the count, the pinned '!a' in the last slot and the loss of the unpinned 'old'
            // are asserted.
            Assert.Equal(60, Box.Items.Count);
            Assert.Equal("!a", Box.Items[59]);
            Assert.DoesNotContain("old", Box.Items.Cast<string>());
        });
    }

    [Fact]
    public void CtrlKeysSwitchTheFormat()
    {
        On(() =>
        {
            Box.Text = "1234,5";
            // Each step builds on the format the last one left. Ctrl+3 gives 1 234.500 and Ctrl+0
            // gives 1 235. Ctrl+= drops the grouping and then restores it. Ctrl+E gives
            // 1.235E+003, Ctrl+= after it 1 234.5, Ctrl+F 1234.50 and Ctrl+D 1234.5. lasta is the
            // shown result text.
            foreach (var step in new[] { (Keys.D3, "1 234.500"), (Keys.D0, "1 235"), (Keys.Oemplus, "1235"), (Keys.Oemplus, "1 235"),
                (Keys.E, "1.235E+003"), (Keys.Oemplus, "1 234.5"), (Keys.F, "1234.50"), (Keys.D, "1234.5") })
            {
                Key(Keys.Control | step.Item1);
                Assert.Equal(step.Item2, form.lasta);
            }
        });
    }

    [Fact]
    public void OperatorOverSelectionContinuesFromLastResult()
    {
        On(() =>
        {
            Box.Text = "2*3";
            Box.SelectAll();
            // Calling the KeyPress handler directly inserts no '+'. The test expects the selection
            // to become the last result 6.00, then types '+1' itself, giving 6.00+1 = 7.00.
            Call("textBox1_KeyPress", Box, new KeyPressEventArgs('+'));
            Box.SelectedText = "+1";
            Assert.Equal("6.00+1 =\u205F7.00", Box.Text);
        });
    }

    [Fact]
    public void ShiftArrowsChangeOpacityAndCtrlArrowsWidth()
    {
        On(() =>
        {
            // Opacity starts at 1, so Shift+Up tests the upper cap. Shift+Down takes 0.1 off,
            // compared to two decimals because WinForms stores Opacity in 255 steps.
            form.Opacity = 1;
            Key(Keys.Shift | Keys.Up);
            Assert.Equal(1, form.Opacity);
            Key(Keys.Shift | Keys.Down);
            Assert.Equal(0.9, form.Opacity, 2);
            int width = form.Width;
            // Ctrl+Left narrows the form by one pixel, and Ctrl+Right widens it back to the
            // starting width.
            Key(Keys.Control | Keys.Left);
            Assert.Equal(width - 1, form.Width);
            Key(Keys.Control | Keys.Right);
            Assert.Equal(width, form.Width);
        });
    }

    [Fact]
    public void HotkeyShowsAndHidesAsPressesAndReleasesCount()
    {
        On(() =>
        {
            form.vcounter = 1;
            form.Visible = form.vis = false;
            Call("PressKeyboardButton", Keys.Oemtilde);
            Assert.True(form.Visible);
            Box.Text = "5*5";
            // 50 old entries plus the new one make 51; after button1_Click the history must be
            // back at 50, with the new result first.
            Box.Items.AddRange(Enumerable.Range(0, 50).Select(i => (object)("e" + i)).ToArray());
            Call("button1_Click", null, EventArgs.Empty);
            Assert.False(form.Visible);
            Assert.Equal("25.00", Clipboard.GetText());
            Assert.Equal(50, Box.Items.Count);
            Assert.Equal("5*5 =\u205F25.00", Box.Items[0]);
            // Two NumLock presses in a row must show the form and then hide it again.
            Call("PressKeyboardButton", Keys.NumLock);
            Assert.True(form.Visible);
            Call("PressKeyboardButton", Keys.NumLock);
            Assert.False(form.Visible);
        });
    }

    [Fact]
    public void TimerTurnsNumLockBackOn()
    {
        On(() =>
        {
            // dovis is false only for the press. After it Num Lock must be off, and one timer tick
            // must turn it back on.
            form.dovis = false;
            Call("PressKeyboardButton", Keys.NumLock);
            form.dovis = true;
            Assert.Equal(0, NumLock());
            Call("timer1_Tick", null, EventArgs.Empty);
            Assert.Equal(1, NumLock());
        });
    }

    [Fact]
    public void TrayShowsClosingHidesAndDraggingStaysOnScreen()
    {
        On(() =>
        {
            // Closing must only hide the form: it stays undisposed, so the tray icon can bring it
            // back.
            form.Close();
            Assert.False(form.Visible || form.IsDisposed);
            Call("notifyIcon1_MouseClick", null, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0));
            Assert.True(form.Visible);
            form.Close();
            Call("notifyIcon1_MouseDoubleClick", null, new MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0));
            Assert.True(form.Visible);
            form.Location = new Point(100, 100);
            // Dragging from (10,10) to (30,40) moves the form by (20,30), from (100,100) to
            // (120,130). A move to x −1000 would give 100 + (−1000 − 10) = −910, which must stop
            // at 0.
            Call("Form1_MouseDown", form, new MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0));
            Call("Form1_MouseMove", form, new MouseEventArgs(MouseButtons.Left, 0, 30, 40, 0));
            Assert.Equal(new Point(120, 130), form.Location);
            Call("Form1_MouseMove", form, new MouseEventArgs(MouseButtons.Left, 0, -1000, 40, 0));
            Assert.Equal(0, form.Location.X);
            Call("Form1_MouseUp", form, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0));
        });
    }

    [Fact]
    public void MenuSwitchesVisibilityAndStartupAndClearsHistory()
    {
        On(() =>
        {
            ToolStripMenuItem visibility = Get<ToolStripMenuItem>(form, "видимостьФормыToolStripMenuItem");
            // Each click toggles: the first gives a sizable border and the default background, the
            // second a borderless lime form.
            visibility.PerformClick();
            Assert.Equal(FormBorderStyle.Sizable, form.FormBorderStyle);
            Assert.Equal(Control.DefaultBackColor, form.BackColor);
            visibility.PerformClick();
            Assert.Equal(FormBorderStyle.None, form.FormBorderStyle);
            Assert.Equal(Color.Lime, form.BackColor);

            ToolStripMenuItem startup = Get<ToolStripMenuItem>(form, "автозагрузкаToolStripMenuItem");
            RegistryKey run = Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\Windows\CurrentVersion\Run");
            // Unchecked first, so the first click must write the executable path as the Run value
            // Ar360Calculator and the second must delete it.
            startup.Checked = false;
            startup.PerformClick();
            Assert.Equal(Application.ExecutablePath, run.GetValue("Ar360Calculator"));
            startup.PerformClick();
            Assert.Null(run.GetValue("Ar360Calculator"));

            Box.Items.AddRange(new object[] { "a", "!b", "c", "d" });
            // Clearing the history keeps only the pinned entries that start with '!'.
            Get<ToolStripMenuItem>(form, "очиститьИсториюToolStripMenuItem").PerformClick();
            Assert.Equal(new[] { "!b" }, Box.Items.Cast<string>());
        });
    }

    [Fact]
    public void SavedSettingsAreRestoredAtTheNextStart()
    {
        On(() =>
        {
            form.Location = new Point(120, 130);
            form.format2 = "0.000";
            Box.Items.AddRange(new object[] { "1+1 =\u205F2.00", "!pin" });
            // The test relies on this key press to make the form store its location, formats and
            // history, since nothing else here saves them.
            Key(Keys.A);
            using (Form1 next = new Form1())
            {
                // Form1_Load is called directly on an unshown form, so the saved settings are read
                // back without a second window appearing.
                typeof(Form1).GetMethod("Form1_Load", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(next, new object[] { next, EventArgs.Empty });
                // Takes next's two key handlers off next.kh, so they do not stay attached after
                // next is disposed; removing a handler that was never attached does nothing.
                next.kh.KeyDown -= next.Kh_KeyEvent_down;
                next.kh.KeyUp -= next.Kh_KeyEvent_up;
                Assert.Equal(new Point(120, 130), next.DesktopLocation);
                Assert.Equal(form.Size, next.Size);
                Assert.Equal("0.000", next.format2);
                Assert.Equal(Box.Items.Cast<string>(), Get<ComboBox>(next, "textBox1").Items.Cast<string>());
            }
        });
    }

    [Fact]
    public void UpdateCheckGoesOnWithoutANewerBuild()
    {
        // Runs on the test thread, not the UI thread; the assembly's own file must keep the same
        // bytes after each check.
        string exe = typeof(Form1).Assembly.Location;
        byte[] running = File.ReadAllBytes(exe);
        string text = Path.GetTempFileName();
        RegistryKey rk = Registry.CurrentUser.CreateSubKey(KalkFixture.Key);
        // The cases are UpdateUrl missing, empty, a zero-byte temp file, a path that does not
        // exist and the running file itself. None of them may replace the executable or leave a
        // .new or .old file beside it.
        foreach (string url in new[] { null, "", text, text + ".missing", exe })
        {
            if (url == null)
            {
                rk.DeleteValue("UpdateUrl", false);
            }
            else
            {
                rk.SetValue("UpdateUrl", url);
            }
            UpdateHelper.Update();
            Assert.Equal(running, File.ReadAllBytes(exe));
            Assert.False(File.Exists(exe + ".new") || File.Exists(exe + ".old"));
        }
        // The value and the temp file stay behind if an assertion above fails.
        rk.DeleteValue("UpdateUrl");
        File.Delete(text);
    }
}

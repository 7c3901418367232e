using System;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Microsoft.SmallBasic.Library;
using Xunit;

/// <summary>Runs the program's own _Main on a UI thread of its own, until its window is closed.</summary>
public sealed class SareniFixture : IDisposable
{
    public readonly Form Window;
    readonly Thread ui;

    public SareniFixture()
    {
        // _Main returns only once the window is closed, because EndProgram runs the message loop
        // while the window is visible.
        ui = new Thread(_SmallBasicProgram._Main);
        ui.SetApartmentState(ApartmentState.STA);
        ui.Start();
        // Waits for the first open form to become visible, with no timeout.
        while (Window == null || !Window.Visible)
        {
            Thread.Sleep(50);
            Window = Application.OpenForms.Cast<Form>().FirstOrDefault();
        }
    }

    public void Dispose()
    {
        // Closing the window ends the message loop, so the thread can finish within the 10 seconds
        // allowed.
        Window.Invoke((Action)Window.Close);
        Assert.True(ui.Join(10000));
    }
}

public class SareniKalkulatorTests : IClassFixture<SareniFixture>
{
    readonly Form window;

    public SareniKalkulatorTests(SareniFixture fixture)
    {
        window = fixture.Window;
    }

    static T Field<T>(string name) => (T)typeof(_SmallBasicProgram).GetField(name, BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);

    static double Number(Primitive value) => double.Parse(value.ToString(), CultureInfo.InvariantCulture);

    string Display => Field<Primitive>("accumulator").ToString();

    /// <summary>
    /// OnMouseDown and OnKeyDown are protected, so they are reached by reflection and run on the UI
    /// thread through Invoke.
    /// </summary>
    void Raise(string method, EventArgs e) => window.Invoke((Action)(() => typeof(Control).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(window, new object[] { e })));

    void ClickAt(double x, double y) => Raise("OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, (int)x, (int)y, 0));

    /// <summary>Clicks the middle of each button with that legend, as the program's table places it.</summary>
    void Click(string legends)
    {
        Primitive buttons = Field<Primitive>("buttonvalue");
        foreach (string legend in legends.Split(' '))
        {
            // Searches entries 1 to 23 for an exact legend, since == on Primitive compares text
            // with case; First throws if none matches. The click lands at the middle of the width,
            // 25 pixels below the button's y.
            Primitive button = Enumerable.Range(1, 23).Select(i => buttons[i]).First(b => b["legend"] == legend);
            ClickAt(Number(button["x"]) + Number(button["width"]) / 2, Number(button["y"]) + 25);
        }
    }

    void Press(string keys)
    {
        foreach (string key in keys.Split(' '))
        {
            // Key names are Keys enum names such as D2, NumPad3 or Return; an unknown name makes
            // Enum.Parse throw.
            Raise("OnKeyDown", new KeyEventArgs((Keys)Enum.Parse(typeof(Keys), key)));
        }
    }

    [Fact]
    public void StartOpensTheWindowWithTheButtonsLaidOutAsComputed()
    {
        Primitive buttons = Field<Primitive>("buttonvalue");
        Assert.Equal("Šareni kalkulator", window.Text);
        Assert.Equal(215, window.ClientSize.Width);
        Assert.Equal(23, Number(Microsoft.SmallBasic.Library.Array.GetItemCount(buttons)));
        Assert.Equal(new[] { 3.0, 56, 109, 56, 162 }, new[] { 1, 2, 7, 22, 23 }.Select(i => Number(buttons[i]["x"])));
        // The y values are not whole numbers, so they are compared within 1e-9.
        Assert.Equal(new[] { 83, 141.57, 375.85 }, new[] { 1, 7, 23 }.Select(i => Number(buttons[i]["y"])), (a, b) => System.Math.Abs(a - b) < 1e-9);
        Assert.Equal(103, Number(buttons[22]["width"]));
    }

    [Fact]
    public void DigitsFromMouseAndKeyboardAppearInTheDisplay()
    {
        // Each sequence starts with C because the program's state carries over between tests.
        Click("C 1 . 5");
        Assert.Equal("1.5", Display);
        Press("C D2 NumPad3 Decimal NumPad0");
        Assert.Equal("23.0", Display);
    }

    /// <summary>
    /// D1 Divide D0 shows Infinity, from the stub's double division by zero. After Return a typed
    /// digit is expected to start a new number, so D5 shows 5.
    /// </summary>
    [Theory]
    [InlineData("C D1 D2 Add D3 D0 Return", "42")]
    [InlineData("C D2 Add D3 X D4 Return", "12")]
    [InlineData("C D9 OemMinus D4 Return", "5")]
    [InlineData("C D9 Subtract D4 Multiply D2 Return", "8")]
    [InlineData("C D8 Divide D2 Return", "4")]
    [InlineData("C D1 Divide D0 Return", "Infinity")]
    [InlineData("C D1 Add D1 Return D5", "5")]
    [InlineData("C Add D5 Return", "5")]
    public void KeysCalculateAsTheCommentsSay(string keys, string shown)
    {
        Press(keys);
        Assert.Equal(shown, Display);
    }

    [Fact]
    public void MouseOperatorsClearNegateAndRoot()
    {
        Click("C 1 2 + 3 0 =");
        Assert.Equal("42", Display);
        Click("C 1 6 √");
        Assert.Equal("4", Display);
        Click("+/-");
        Assert.Equal("-4", Display);
        Click("C");
        Assert.Equal("", Display);
    }

    [Fact]
    public void MemoryKeysClearAddTakeAndRecall()
    {
        // mc clears memory, each m+ adds 5, m- takes 3 off, and mr shows 10 − 3 = 7; after mc, mr
        // shows 0.
        Click("mc C 5 m+ m+ C 3 m- mr");
        Assert.Equal("7", Display);
        Click("mc mr");
        Assert.Equal("0", Display);
    }

    [Fact]
    public void ClicksInGapsAndOnEdgesDoNothing()
    {
        Click("C 1");
        // x 54 lies just short of the column at x 56, x 3 is the first column's left edge, and y
        // 40 is above the top row at y 83; none of these clicks may change the display.
        ClickAt(54, 370);
        ClickAt(3, 370);
        ClickAt(100, 40);
        Assert.Equal("1", Display);
    }
}

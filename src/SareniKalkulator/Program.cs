#pragma warning disable 109
using Microsoft.SmallBasic.Library;

internal sealed class _SmallBasicProgram
{
	private static Primitive accumulator;

	private static Primitive rows;

	private static Primitive columns;

	private static Primitive buttonwidth;

	private static Primitive toppanelheight;

	private static Primitive buttonheight;

	private static Primitive buttongap;

	private static Primitive buttonwanted;

	private static Primitive lvalue;

	private static Primitive @operator;

	private static Primitive buttonvalue;

	private static Primitive r;

	private static Primitive c;

	private static Primitive thisbuttonx;

	private static Primitive lastrow;

	private static Primitive windowwidth;

	private static Primitive windowheight;

	private static Primitive i;

	private static Primitive x;

	private static Primitive keypressvalue;

	private static Primitive y;

	private static Primitive legend;

	private static Primitive lastoperator;

	private static Primitive memory;

	internal static void _Main()
	{
		Microsoft.SmallBasic.Library.Internal.SmallBasicApplication.BeginProgram();
		//set default button 
		accumulator = "";
		rows = 6;
		columns = 4;
		buttonwidth = 50;
		toppanelheight = 80;
		// Buttons are slightly taller than wide: 50 * 1.1114 = 55.57 pixels.
		buttonheight = buttonwidth * 1.1114;
		buttongap = 3;
		buttonwanted = 0;
		// With lvalue 0 and operator "+", pressing "=" before any operator evaluates 0 + the typed
		// number, which leaves the number unchanged.
		lvalue = 0;
		@operator = "+";
		// Each button is a record keyed by index 1 to 23 in screen order, left to right and top to
		// bottom. "legend" is the text drawn on it, and "key" and "alt" are the keyboard key names
		// that trigger it ("none" where no key applies). "act" chooses the handling in
		// dosomething, and "color" is the fill. Changing a legend also changes behaviour, because
		// dosomething compares legends.
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("mc", buttonvalue[1], "legend"), buttonvalue, 1);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("none", buttonvalue[1], "key"), buttonvalue, 1);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("none", buttonvalue[1], "alt"), buttonvalue, 1);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("mem", buttonvalue[1], "act"), buttonvalue, 1);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("dimGray", buttonvalue[1], "color"), buttonvalue, 1);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("m+", buttonvalue[2], "legend"), buttonvalue, 2);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("none", buttonvalue[2], "key"), buttonvalue, 2);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("none", buttonvalue[2], "alt"), buttonvalue, 2);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("mem", buttonvalue[2], "act"), buttonvalue, 2);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("dimGray", buttonvalue[2], "color"), buttonvalue, 2);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("m-", buttonvalue[3], "legend"), buttonvalue, 3);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("none", buttonvalue[3], "key"), buttonvalue, 3);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("none", buttonvalue[3], "alt"), buttonvalue, 3);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("mem", buttonvalue[3], "act"), buttonvalue, 3);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("dimGray", buttonvalue[3], "color"), buttonvalue, 3);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("mr", buttonvalue[4], "legend"), buttonvalue, 4);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("none", buttonvalue[4], "key"), buttonvalue, 4);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("none", buttonvalue[4], "alt"), buttonvalue, 4);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("mem", buttonvalue[4], "act"), buttonvalue, 4);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("dimGray", buttonvalue[4], "color"), buttonvalue, 4);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("C", buttonvalue[5], "legend"), buttonvalue, 5);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("C", buttonvalue[5], "key"), buttonvalue, 5);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("none", buttonvalue[5], "alt"), buttonvalue, 5);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("unary", buttonvalue[5], "act"), buttonvalue, 5);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("Darkslategray", buttonvalue[5], "color"), buttonvalue, 5);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("+/-", buttonvalue[6], "legend"), buttonvalue, 6);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("none", buttonvalue[6], "key"), buttonvalue, 6);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("none", buttonvalue[6], "alt"), buttonvalue, 6);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("unary", buttonvalue[6], "act"), buttonvalue, 6);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("Darkslategray", buttonvalue[6], "color"), buttonvalue, 6);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("/", buttonvalue[7], "legend"), buttonvalue, 7);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("/", buttonvalue[7], "key"), buttonvalue, 7);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("divide", buttonvalue[7], "alt"), buttonvalue, 7);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("binary", buttonvalue[7], "act"), buttonvalue, 7);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("Darkslategray", buttonvalue[7], "color"), buttonvalue, 7);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("X", buttonvalue[8], "legend"), buttonvalue, 8);
		// Multiply is matched on the lower-case key "x", but its legend is "X", and the evaluation
		// in dosomething compares against "X".
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("x", buttonvalue[8], "key"), buttonvalue, 8);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("multiply", buttonvalue[8], "alt"), buttonvalue, 8);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("binary", buttonvalue[8], "act"), buttonvalue, 8);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("Darkslategray", buttonvalue[8], "color"), buttonvalue, 8);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("7", buttonvalue[9], "legend"), buttonvalue, 9);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("d7", buttonvalue[9], "key"), buttonvalue, 9);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("numpad7", buttonvalue[9], "alt"), buttonvalue, 9);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("num", buttonvalue[9], "act"), buttonvalue, 9);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("black", buttonvalue[9], "color"), buttonvalue, 9);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("8", buttonvalue[10], "legend"), buttonvalue, 10);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("d8", buttonvalue[10], "key"), buttonvalue, 10);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("numpad8", buttonvalue[10], "alt"), buttonvalue, 10);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("num", buttonvalue[10], "act"), buttonvalue, 10);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("black", buttonvalue[10], "color"), buttonvalue, 10);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("9", buttonvalue[11], "legend"), buttonvalue, 11);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("d9", buttonvalue[11], "key"), buttonvalue, 11);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("numpad9", buttonvalue[11], "alt"), buttonvalue, 11);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("num", buttonvalue[11], "act"), buttonvalue, 11);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("black", buttonvalue[11], "color"), buttonvalue, 11);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("-", buttonvalue[12], "legend"), buttonvalue, 12);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("oemminus", buttonvalue[12], "key"), buttonvalue, 12);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("subtract", buttonvalue[12], "alt"), buttonvalue, 12);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("binary", buttonvalue[12], "act"), buttonvalue, 12);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("DarkSlateGray", buttonvalue[12], "color"), buttonvalue, 12);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("4", buttonvalue[13], "legend"), buttonvalue, 13);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("d4", buttonvalue[13], "key"), buttonvalue, 13);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("numpad4", buttonvalue[13], "alt"), buttonvalue, 13);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("num", buttonvalue[13], "act"), buttonvalue, 13);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("black", buttonvalue[13], "color"), buttonvalue, 13);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("5", buttonvalue[14], "legend"), buttonvalue, 14);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("d5", buttonvalue[14], "key"), buttonvalue, 14);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("numpad5", buttonvalue[14], "alt"), buttonvalue, 14);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("num", buttonvalue[14], "act"), buttonvalue, 14);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("black", buttonvalue[14], "color"), buttonvalue, 14);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("6", buttonvalue[15], "legend"), buttonvalue, 15);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("d6", buttonvalue[15], "key"), buttonvalue, 15);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("numpad6", buttonvalue[15], "alt"), buttonvalue, 15);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("num", buttonvalue[15], "act"), buttonvalue, 15);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("black", buttonvalue[15], "color"), buttonvalue, 15);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("+", buttonvalue[16], "legend"), buttonvalue, 16);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("add", buttonvalue[16], "key"), buttonvalue, 16);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("none", buttonvalue[16], "alt"), buttonvalue, 16);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("binary", buttonvalue[16], "act"), buttonvalue, 16);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("DarkSlateGray", buttonvalue[16], "color"), buttonvalue, 16);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("1", buttonvalue[17], "legend"), buttonvalue, 17);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("d1", buttonvalue[17], "key"), buttonvalue, 17);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("numpad1", buttonvalue[17], "alt"), buttonvalue, 17);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("num", buttonvalue[17], "act"), buttonvalue, 17);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("black", buttonvalue[17], "color"), buttonvalue, 17);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("2", buttonvalue[18], "legend"), buttonvalue, 18);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("d2", buttonvalue[18], "key"), buttonvalue, 18);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("numpad2", buttonvalue[18], "alt"), buttonvalue, 18);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("num", buttonvalue[18], "act"), buttonvalue, 18);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("black", buttonvalue[18], "color"), buttonvalue, 18);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("3", buttonvalue[19], "legend"), buttonvalue, 19);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("d3", buttonvalue[19], "key"), buttonvalue, 19);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("numpad3", buttonvalue[19], "alt"), buttonvalue, 19);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("num", buttonvalue[19], "act"), buttonvalue, 19);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("black", buttonvalue[19], "color"), buttonvalue, 19);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("√", buttonvalue[20], "legend"), buttonvalue, 20);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("none", buttonvalue[20], "key"), buttonvalue, 20);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("none", buttonvalue[20], "alt"), buttonvalue, 20);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("unary", buttonvalue[20], "act"), buttonvalue, 20);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("DarkSlateGray", buttonvalue[20], "color"), buttonvalue, 20);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("0", buttonvalue[21], "legend"), buttonvalue, 21);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("d0", buttonvalue[21], "key"), buttonvalue, 21);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("numpad0", buttonvalue[21], "alt"), buttonvalue, 21);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("num", buttonvalue[21], "act"), buttonvalue, 21);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("black", buttonvalue[21], "color"), buttonvalue, 21);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue(".", buttonvalue[22], "legend"), buttonvalue, 22);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue(".", buttonvalue[22], "key"), buttonvalue, 22);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("decimal", buttonvalue[22], "alt"), buttonvalue, 22);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("num", buttonvalue[22], "act"), buttonvalue, 22);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("black", buttonvalue[22], "color"), buttonvalue, 22);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("=", buttonvalue[23], "legend"), buttonvalue, 23);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("return", buttonvalue[23], "alt"), buttonvalue, 23);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("Brown", buttonvalue[23], "color"), buttonvalue, 23);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("equ", buttonvalue[23], "act"), buttonvalue, 23);
		// An empty key name never equals a non-empty LastKey, so "=" is reached from the keyboard
		// only through its "return" alternate.
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue("", buttonvalue[23], "key"), buttonvalue, 23);
		r = 1;
		// Only the first rows-1 (5) rows are laid out here, covering indices 1 to 20. Buttons 21
		// to 23 make up the last row and are placed by hand below, because the "." key is two
		// buttons wide.
		while (r <= rows - 1)
		{
			c = 1;
			while (c <= columns)
			{
				// Nothing reads this value; each button's x is stored from the same formula just
				// below.
				thisbuttonx = (c - 1) * buttonwidth + (c) * buttongap;
				if (buttonvalue[(r - 1) * columns + c]["legend"] == "=")
				{
					thisbuttonx = c * buttonwidth + (c) * buttongap;
				}
				// The index (r-1)*columns + c turns a grid cell into a button number; row 2,
				// column 3 gives 4 + 3 = 7, the "/" key. With buttonwidth 50 and buttongap 3,
				// column 1 starts at x = 3 and column 2 at x = 56.
				buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue((c - 1) * buttonwidth + (c) * buttongap, buttonvalue[(r - 1) * columns + c], "x"), buttonvalue, (r - 1) * columns + c);
				// Rows are stacked below the display panel. Row 1 starts at y = 3 + 80 = 83, and
				// each later row adds buttonheight plus one gap.
				buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue((r - 1) * buttonheight + (r) * buttongap + toppanelheight, buttonvalue[(r - 1) * columns + c], "y"), buttonvalue, (r - 1) * columns + c);
				buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue(buttonwidth, buttonvalue[(r - 1) * columns + c], "width"), buttonvalue, (r - 1) * columns + c);
				c = c + 1;
			}
			r = r + 1;
		}
		// Top of the last row, one row past the looped ones: 5 * 55.57 + 6 * 3 + 80 = 375.85.
		lastrow = (rows - 1) * buttonheight + (rows) * buttongap + toppanelheight;
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue(buttongap, buttonvalue[21], "x"), buttonvalue, 21);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue(lastrow, buttonvalue[21], "y"), buttonvalue, 21);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue(buttonwidth, buttonvalue[21], "width"), buttonvalue, 21);
		// The "." key spans two columns plus the gap between them: x = 56 and width 2 * 50 + 3 =
		// 103.
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue(buttonwidth + 2 * buttongap, buttonvalue[22], "x"), buttonvalue, 22);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue(lastrow, buttonvalue[22], "y"), buttonvalue, 22);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue(buttonwidth * 2 + buttongap, buttonvalue[22], "width"), buttonvalue, 22);
		// "=" sits in the fourth column: 3 * 50 + 4 * 3 = 162.
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue(buttonwidth * 3 + 4 * buttongap, buttonvalue[23], "x"), buttonvalue, 23);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue(lastrow, buttonvalue[23], "y"), buttonvalue, 23);
		buttonvalue = Primitive.SetArrayValue(Primitive.SetArrayValue(buttonwidth, buttonvalue[23], "width"), buttonvalue, 23);
		// Four buttons and five gaps: 4 * 50 + 5 * 3 = 215 pixels.
		windowwidth = buttonwidth * columns + buttongap * (columns + 1);
		windowheight = buttonheight * rows + buttongap * (columns + 2) + toppanelheight;
		Microsoft.SmallBasic.Library.GraphicsWindow.BackgroundColor = "DarkRed";
		// The display is drawn only after windowwidth is set, because its rectangle and text box
		// are sized from it.
		drawresultpane();
		//draw buttons
		Microsoft.SmallBasic.Library.GraphicsWindow.BrushColor = "Brown";
		Microsoft.SmallBasic.Library.GraphicsWindow.PenColor = "PooBrown";
		Microsoft.SmallBasic.Library.GraphicsWindow.FontSize = 10;
		Microsoft.SmallBasic.Library.GraphicsWindow.PenWidth = 2;
		i = 1;
		// The loop bound is the item count, so every button in the table is drawn; the same count
		// bounds the hit tests in both input handlers.
		while (i <= Microsoft.SmallBasic.Library.Array.GetItemCount(buttonvalue))
		{
			Microsoft.SmallBasic.Library.GraphicsWindow.BrushColor = buttonvalue[i]["color"];
			Microsoft.SmallBasic.Library.GraphicsWindow.FillRectangle(buttonvalue[i]["x"], buttonvalue[i]["y"], buttonvalue[i]["width"], buttonheight);
			Microsoft.SmallBasic.Library.GraphicsWindow.PenColor = "cornsilk";
			Microsoft.SmallBasic.Library.GraphicsWindow.DrawLine(buttonvalue[i]["x"], buttonvalue[i]["y"], buttonvalue[i]["x"] + buttonvalue[i]["width"], buttonvalue[i]["y"]);
			Microsoft.SmallBasic.Library.GraphicsWindow.DrawLine(buttonvalue[i]["x"], buttonvalue[i]["y"], buttonvalue[i]["x"], buttonvalue[i]["y"] + buttonheight);
			Microsoft.SmallBasic.Library.GraphicsWindow.PenColor = "black";
			Microsoft.SmallBasic.Library.GraphicsWindow.DrawLine(buttonvalue[i]["x"], buttonvalue[i]["y"] + buttonheight, buttonvalue[i]["x"] + buttonvalue[i]["width"], buttonvalue[i]["y"] + buttonheight);
			Microsoft.SmallBasic.Library.GraphicsWindow.DrawLine(buttonvalue[i]["x"] + buttonvalue[i]["width"], buttonvalue[i]["y"], buttonvalue[i]["x"] + buttonvalue[i]["width"], buttonvalue[i]["y"] + buttonheight);
			Microsoft.SmallBasic.Library.GraphicsWindow.BrushColor = "white";
			// The text brush is changed only after the fill, so the next button's fill takes its
			// own color again at the top of the loop.
			Microsoft.SmallBasic.Library.GraphicsWindow.DrawText(buttonvalue[i]["x"] + 5, buttonvalue[i]["y"] + 5, buttonvalue[i]["legend"]);
			i = i + 1;
		}
		Microsoft.SmallBasic.Library.GraphicsWindow.Height = windowheight;
		Microsoft.SmallBasic.Library.GraphicsWindow.Width = windowwidth;
		// The layout is computed once in pixels and never redrawn on resize, so resizing is turned
		// off.
		Microsoft.SmallBasic.Library.GraphicsWindow.CanResize = 0;
		Microsoft.SmallBasic.Library.GraphicsWindow.MouseDown += new Microsoft.SmallBasic.Library.SmallBasicCallback(onmousedown);
		Microsoft.SmallBasic.Library.GraphicsWindow.KeyDown += new Microsoft.SmallBasic.Library.SmallBasicCallback(onkeydown);
		Microsoft.SmallBasic.Library.GraphicsWindow.Title = "Šareni kalkulator";
		Microsoft.SmallBasic.Library.GraphicsWindow.Show();
		Microsoft.SmallBasic.Library.TextWindow.PauseIfVisible();
		Microsoft.SmallBasic.Library.Internal.SmallBasicApplication.EndProgram();
	}
	/// <summary>
	/// Handles a click by finding the button whose rectangle contains the pointer. The comparisons
	/// are strict, so clicks on an exact edge or in the gaps between buttons match nothing and do
	/// nothing.
	/// </summary>
	internal static void onmousedown()
	{
		x = Microsoft.SmallBasic.Library.GraphicsWindow.MouseX;
		y = Microsoft.SmallBasic.Library.GraphicsWindow.MouseY;
		i = 1;
		while (i <= Microsoft.SmallBasic.Library.Array.GetItemCount(buttonvalue))
		{
			if ((x > buttonvalue[i]["x"]) && ((x < buttonvalue[i]["x"] + buttonvalue[i]["width"]) && ((y > buttonvalue[i]["y"]) && (y < buttonvalue[i]["y"] + buttonheight))))
			{
				buttonwanted = i;
				dosomething();
			}
			i = i + 1;
		}
	}
	/// <summary>
	/// Both the pressed key and the stored key names are lower-cased before comparing. For example,
	/// "C" in the table matches the key reported as "C" or "c", and each digit accepts both its
	/// main-row and its keypad name.
	/// </summary>
	internal static void onkeydown()
	{
		keypressvalue = Microsoft.SmallBasic.Library.Text.ConvertToLowerCase(Microsoft.SmallBasic.Library.GraphicsWindow.LastKey);
		i = 1;
		while (i <= Microsoft.SmallBasic.Library.Array.GetItemCount(buttonvalue))
		{
			if ((Microsoft.SmallBasic.Library.Text.ConvertToLowerCase(buttonvalue[i]["key"]) == keypressvalue) || (Microsoft.SmallBasic.Library.Text.ConvertToLowerCase(buttonvalue[i]["alt"]) == keypressvalue))
			{
				buttonwanted = i;
				dosomething();
			}
			i = i + 1;
		}
	}
	/// <summary>
	/// Acts on the button in buttonwanted. Digits and "." are appended as text to accumulator,
	/// which stays a string until an operator or memory key uses it as a number.
	/// </summary>
	internal static void dosomething()
	{
		legend = buttonvalue[buttonwanted]["legend"];
		if (buttonvalue[buttonwanted]["act"] == "num")
		{
			// A digit typed right after "=" starts a new number instead of extending the result.
			if (lastoperator == "=")
			{
				accumulator = "";
			}
			accumulator = Microsoft.SmallBasic.Library.Text.Append(accumulator, buttonvalue[buttonwanted]["legend"]);
			drawresultpane();
		}
		// The memory keys never redraw the display, except "mr", which replaces the current entry
		// with the stored value.
		if (legend == "m+")
		{
			memory = memory + accumulator;
		}
		if (legend == "m-")
		{
			memory = memory - accumulator;
		}
		if (legend == "mc")
		{
			memory = 0;
		}
		if (legend == "mr")
		{
			accumulator = memory;
			drawresultpane();
		}
		if (legend == "C")
		{
			accumulator = "";
			drawresultpane();
		}
		// A binary operator only stores the current entry and the chosen operator; no pending
		// operation is evaluated here. So in 2 + 3 X 4 =, the 2 and + are replaced and the result
		// is 3 * 4 = 12.
		if (buttonvalue[buttonwanted]["act"] == "binary")
		{
			lvalue = accumulator;
			@operator = legend;
			accumulator = "";
		}
		// Negation replaces the entry with a number, so digits typed afterwards are appended to
		// that number's text.
		if (legend == "+/-")
		{
			accumulator = -accumulator;
			drawresultpane();
		}
		if (legend == "√")
		{
			accumulator = Microsoft.SmallBasic.Library.Math.SquareRoot(accumulator);
			drawresultpane();
		}
		// The result becomes lvalue and the operator is cleared. Pressing "=" again therefore does
		// nothing until another operator is chosen.
		if (legend == "=")
		{
			// An empty lvalue happens after an operator is pressed with no digits entered; in that
			// case "=" leaves the display untouched.
			if ((lvalue != "") && (@operator != ""))
			{
				if (@operator == "+")
				{
					accumulator = lvalue + accumulator;
				}
				if (@operator == "-")
				{
					accumulator = lvalue - accumulator;
				}
				if (@operator == "X")
				{
					accumulator = lvalue * accumulator;
				}
				if (@operator == "/")
				{
					accumulator = lvalue / accumulator;
				}
				lvalue = accumulator;
				@operator = "";
				drawresultpane();
			}
		}
		// Records the legend of every button pressed, not just operators, so only a digit pressed
		// immediately after "=" clears the entry.
		lastoperator = legend;
	}
	/// <summary>
	/// Repaints the display panel and writes accumulator inside it with a 5-pixel margin. The font
	/// size is put back to 10 afterwards, because button legends are drawn at that size.
	/// </summary>
	internal static void drawresultpane()
	{
		Microsoft.SmallBasic.Library.GraphicsWindow.BrushColor = "White";
		Microsoft.SmallBasic.Library.GraphicsWindow.PenColor = "black";
		Microsoft.SmallBasic.Library.GraphicsWindow.PenWidth = 1;
		Microsoft.SmallBasic.Library.GraphicsWindow.DrawRectangle(buttongap, buttongap, windowwidth - buttongap * 2, toppanelheight - buttongap);
		Microsoft.SmallBasic.Library.GraphicsWindow.FillRectangle(buttongap, buttongap, windowwidth - buttongap * 2, toppanelheight - buttongap);
		Microsoft.SmallBasic.Library.GraphicsWindow.BrushColor = "DarkBlue";
		Microsoft.SmallBasic.Library.GraphicsWindow.FontSize = 20;
		Microsoft.SmallBasic.Library.GraphicsWindow.DrawBoundText(buttongap + 5, buttongap + 5, windowwidth - buttongap * 2 - 10, accumulator);
		Microsoft.SmallBasic.Library.GraphicsWindow.FontSize = 10;
	}

	public _SmallBasicProgram()
	{
	}
}

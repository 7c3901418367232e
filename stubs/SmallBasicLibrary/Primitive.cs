// Stand-in for the Small Basic library's Primitive, with only what the Šareni kalkulator calls.
using System.Collections.Generic;
using System.Globalization;

namespace Microsoft.SmallBasic.Library
{
    /// <summary>
    /// One Small Basic value: text, a number written as text, or an array from index to value.
    /// The default value is empty text. Arithmetic reads the text as a number, empty or other text
    /// counting as 0, except that + joins text that is not a number.
    /// </summary>
    public struct Primitive
    {
        readonly string text;
        readonly Dictionary<string, Primitive> items;

        Primitive(string text, Dictionary<string, Primitive> items)
        {
            this.text = text;
            this.items = items;
        }

        internal string Text => text ?? "";

        internal int Count => items == null ? 0 : items.Count;

        internal double Number
        {
            get
            {
                double number;
                double.TryParse(Text, NumberStyles.Float, CultureInfo.InvariantCulture, out number);
                return number;
            }
        }

        bool IsNumeric
        {
            get
            {
                double number;
                return Text == "" || double.TryParse(Text, NumberStyles.Float, CultureInfo.InvariantCulture, out number);
            }
        }

        public static implicit operator Primitive(string value) => new Primitive(value, null);

        public static implicit operator Primitive(int value) => new Primitive(value.ToString(CultureInfo.InvariantCulture), null);

        public static implicit operator Primitive(double value) => new Primitive(value.ToString(CultureInfo.InvariantCulture), null);

        /// <summary>The entry at that index, or empty where there is none.</summary>
        public Primitive this[Primitive index]
        {
            get
            {
                Primitive value;
                return items != null && items.TryGetValue(index.Text, out value) ? value : default(Primitive);
            }
        }

        /// <summary>Returns a copy of the array with the entry at that index set to the value.</summary>
        public static Primitive SetArrayValue(Primitive value, Primitive array, Primitive index)
        {
            Dictionary<string, Primitive> items = array.items == null ? new Dictionary<string, Primitive>() : new Dictionary<string, Primitive>(array.items);
            items[index.Text] = value;
            return new Primitive(null, items);
        }

        public static Primitive operator +(Primitive a, Primitive b) => a.IsNumeric && b.IsNumeric ? a.Number + b.Number : (Primitive)(a.Text + b.Text);

        public static Primitive operator -(Primitive a, Primitive b) => a.Number - b.Number;

        public static Primitive operator *(Primitive a, Primitive b) => a.Number * b.Number;

        // A zero divisor gives Infinity or NaN, which the program shows; it throws nothing.
        public static Primitive operator /(Primitive a, Primitive b) => a.Number / b.Number;

        public static Primitive operator -(Primitive a) => 0 - a.Number;

        public static bool operator <(Primitive a, Primitive b) => a.Number < b.Number;

        public static bool operator >(Primitive a, Primitive b) => a.Number > b.Number;

        public static bool operator <=(Primitive a, Primitive b) => a.Number <= b.Number;

        public static bool operator >=(Primitive a, Primitive b) => a.Number >= b.Number;

        /// <summary>Compares the text as it is: case counts.</summary>
        public static bool operator ==(Primitive a, Primitive b) => a.Text == b.Text;

        public static bool operator !=(Primitive a, Primitive b) => a.Text != b.Text;

        public override bool Equals(object obj) => obj is Primitive && this == (Primitive)obj;

        public override int GetHashCode() => Text.GetHashCode();

        public override string ToString() => Text;
    }
}

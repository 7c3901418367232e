using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Text;

namespace LoreSoft.MathExpressions
{
    /// <summary>
    /// Evaluates arithmetic text: numbers with the current culture's decimal separator, + - * /
    /// with the usual precedence, ^ binding tighter, unary minus, parentheses, variables by name
    /// and the one-argument functions of System.Math by name. White space is ignored everywhere;
    /// text that cannot be read throws.
    /// </summary>
    public class MathEvaluator
    {
        public Dictionary<string, double> Variables { get; } = new Dictionary<string, double>();

        string text;
        int pos;

        public double Evaluate(string expression)
        {
            StringBuilder stripped = new StringBuilder();
            foreach (char c in expression)
            {
                if (!char.IsWhiteSpace(c))
                {
                    stripped.Append(c);
                }
            }
            text = stripped.ToString();
            pos = 0;
            double value = Sum();
            if (pos < text.Length)
            {
                throw new FormatException("Unexpected '" + text[pos] + "' at " + pos);
            }
            return value;
        }

        double Sum()
        {
            double value = Product();
            while (pos < text.Length && (text[pos] == '+' || text[pos] == '-'))
            {
                value = text[pos++] == '+' ? value + Product() : value - Product();
            }
            return value;
        }

        double Product()
        {
            double value = Unary();
            while (pos < text.Length && (text[pos] == '*' || text[pos] == '/'))
            {
                value = text[pos++] == '*' ? value * Unary() : value / Unary();
            }
            return value;
        }

        double Unary()
        {
            return Next('-') ? -Unary() : Power();
        }

        /// <summary>
        /// The exponent may carry its own minus ("10^-3") and is read right to left, so 2^3^2 is
        /// 2^9.
        /// </summary>
        double Power()
        {
            double value = Primary();
            return Next('^') ? Math.Pow(value, Unary()) : value;
        }

        double Primary()
        {
            if (Next('('))
            {
                double value = Sum();
                Expect(')');
                return value;
            }
            int start = pos;
            if (pos < text.Length && (char.IsLetter(text[pos]) || text[pos] == '_'))
            {
                while (pos < text.Length && (char.IsLetterOrDigit(text[pos]) || text[pos] == '_'))
                {
                    pos++;
                }
                string name = text.Substring(start, pos - start);
                if (Next('('))
                {
                    double argument = Sum();
                    Expect(')');
                    return Call(name, argument);
                }
                return Variables[name];
            }
            string separator = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator;
            while (pos < text.Length && ((text[pos] >= '0' && text[pos] <= '9') || separator.IndexOf(text[pos]) >= 0))
            {
                pos++;
            }
            return double.Parse(text.Substring(start, pos - start), NumberStyles.AllowDecimalPoint, CultureInfo.CurrentCulture);
        }

        static double Call(string name, double argument)
        {
            foreach (MethodInfo method in typeof(Math).GetMethods())
            {
                ParameterInfo[] parameters = method.GetParameters();
                if (string.Equals(method.Name, name, StringComparison.OrdinalIgnoreCase) && parameters.Length == 1 && parameters[0].ParameterType == typeof(double))
                {
                    return Convert.ToDouble(method.Invoke(null, new object[] { argument }));
                }
            }
            throw new MissingMethodException("Math", name);
        }

        bool Next(char c)
        {
            if (pos < text.Length && text[pos] == c)
            {
                pos++;
                return true;
            }
            return false;
        }

        void Expect(char c)
        {
            if (!Next(c))
            {
                throw new FormatException("Expected '" + c + "' at " + pos);
            }
        }
    }
}

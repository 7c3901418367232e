/*
 * Checks the expression evaluator on its own: precedence, grouping, the current culture's decimal
 * separator, variables, functions and throwing on unreadable text. xUnit makes a new class
 * instance per test, so each test gets a fresh evaluator, and variables added in one test are
 * absent in the others.
 */
using System;
using System.Globalization;
using System.Threading;
using LoreSoft.MathExpressions;
using Xunit;

public class MathEvaluatorTests
{
    readonly MathEvaluator eval = new MathEvaluator();

    /// <summary>
    /// 10-4-3 = 3 and 8/4/2 = 1 need left-to-right grouping; -2^2 = -4 needs ^ to bind tighter than
    /// a leading minus.
    /// </summary>
    [Theory]
    [InlineData("2+3*4", 14)]
    [InlineData("(2+3)*4", 20)]
    [InlineData("10-4-3", 3)]
    [InlineData("8/4/2", 1)]
    [InlineData("2^3*2", 16)]
    [InlineData("10^-3", 0.001)]
    [InlineData("-2^2", -4)]
    [InlineData("2*-3", -6)]
    public void PrecedencePowerAndUnaryMinus(string text, double expected)
    {
        Assert.Equal(expected, eval.Evaluate(text), 12);
    }

    [Fact]
    public void NumbersUseTheCultureDecimalSeparatorAndIgnoreSpaces()
    {
        CultureInfo saved = Thread.CurrentThread.CurrentCulture;
        try
        {
            Thread.CurrentThread.CurrentCulture = new CultureInfo("hr-HR");
            // hr-HR uses a decimal comma and spaces are skipped, so ' 1 234,50 ' is 1234.5. Under
            // the invariant culture the comma is no separator, and '1,5' throws.
            Assert.Equal(1234.5, eval.Evaluate(" 1 234,50 "));
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            Assert.Equal(1234.5, eval.Evaluate("1 234.50"));
            Assert.Throws<FormatException>(() => eval.Evaluate("1,5"));
        }
        finally
        {
            // Restored in finally, so a failing assertion cannot leave this thread on another
            // culture.
            Thread.CurrentThread.CurrentCulture = saved;
        }
    }

    [Fact]
    public void VariablesAndFunctionsWithTheDegreeFactor()
    {
        eval.Variables.Add("ф16", 2.011);
        eval.Variables.Add("gr", Math.PI / 180.0);
        Assert.Equal(6.033, eval.Evaluate("3*ф16"), 12);
        Assert.Equal(0.5, eval.Evaluate("sin(30*gr)"), 12);
        Assert.Equal(Math.Sqrt(2), eval.Evaluate("sqrt(2)"));
    }

    [Theory]
    [InlineData("")]
    [InlineData("(1+2")]
    [InlineData("1+2)")]
    [InlineData("2$3")]
    [InlineData("x+1")]
    [InlineData("nosuch(1)")]
    public void UnreadableTextThrows(string text)
    {
        Assert.ThrowsAny<Exception>(() => eval.Evaluate(text));
    }
}

// Stand-in for the COM Microsoft Script Control (msscript.ocx, ProgId MSScriptControl.ScriptControl)
// and its interop assembly: Eval computes VBScript arithmetic expressions (numbers, parentheses,
// unary sign, ^ * / \ Mod + -, with VBScript's precedence). No script engine, no code, no state.
using System;
using System.Globalization;
using System.Runtime.InteropServices;

namespace MSScriptControl
{
    [ComVisible(true), ProgId("MSScriptControl.ScriptControl")]
    public class ScriptControlClass
    {
        public string Language { get; set; }

        public bool AllowUI { get; set; }

        /// <summary>Discards added code and objects; this stand-in keeps none.</summary>
        public void Reset() { }

        public object Eval(string Expression)
        {
            // Only VBScript is accepted here, and any other language throws NotSupportedException;
            // the real control also runs JScript.
            if (!string.Equals(Language, "VBScript", StringComparison.OrdinalIgnoreCase))
                throw new NotSupportedException("Script language not supported: " + Language);
            Parser parser = new Parser(Expression);
            double value = parser.Sum();
            parser.SkipSpace();
            // Bad syntax and division by zero throw FormatException or DivideByZeroException in
            // this stub; the real control reports script errors as a COMException.
            if (parser.Position < Expression.Length) throw new FormatException("Syntax error at " + parser.Position + ": " + Expression);
            // The result is always a boxed double, whereas the real control returns the VBScript
            // subtype, such as Integer for 1+2.
            return value;
        }

        private class Parser
        {
            private readonly string Text;
            public int Position;

            public Parser(string paramText) { Text = paramText; }

            public void SkipSpace()
            {
                while (Position < Text.Length && char.IsWhiteSpace(Text[Position])) Position++;
            }

            private bool Take(string paramToken)
            {
                SkipSpace();
                if (string.Compare(Text, Position, paramToken, 0, paramToken.Length, StringComparison.OrdinalIgnoreCase) != 0) return false;
                Position += paramToken.Length;
                return true;
            }

            // + -  (lowest)
            public double Sum()
            {
                double value = Modulo();
                while (true)
                {
                    if (Take("+")) value += Modulo();
                    else if (Take("-")) value -= Modulo();
                    else return value;
                }
            }

            // Mod rounds both sides to integers, like VBScript.
            private double Modulo()
            {
                double value = IntegerDivision();
                while (Take("Mod"))
                {
                    long divisor = (long)Math.Round(IntegerDivision());
                    if (divisor == 0) throw new DivideByZeroException();
                    value = (long)Math.Round(value) % divisor;
                }
                return value;
            }

            private double IntegerDivision()
            {
                double value = Product();
                while (Take("\\"))
                {
                    long divisor = (long)Math.Round(Product());
                    if (divisor == 0) throw new DivideByZeroException();
                    value = (long)Math.Round(value) / divisor;
                }
                return value;
            }

            private double Product()
            {
                double value = Negation();
                while (true)
                {
                    if (Take("*")) value *= Negation();
                    else if (Take("/"))
                    {
                        double divisor = Negation();
                        if (divisor == 0) throw new DivideByZeroException();
                        value /= divisor;
                    }
                    else return value;
                }
            }

            // Negation binds looser than ^: -2^2 is -4.
            private double Negation()
            {
                if (Take("-")) return -Negation();
                if (Take("+")) return Negation();
                return Power();
            }

            // ^ is left-associative; its right side may carry a sign (2^-1).
            private double Power()
            {
                double value = Atom();
                while (Take("^"))
                {
                    double sign = 1;
                    while (true)
                    {
                        if (Take("-")) sign = -sign;
                        else if (!Take("+")) break;
                    }
                    value = Math.Pow(value, sign * Atom());
                }
                return value;
            }

            private double Atom()
            {
                if (Take("("))
                {
                    double value = Sum();
                    if (!Take(")")) throw new FormatException("Expected ')' at " + Position + ": " + Text);
                    return value;
                }
                SkipSpace();
                int start = Position;
                while (Position < Text.Length && (char.IsDigit(Text[Position]) || Text[Position] == '.')) Position++;
                if (Position < Text.Length && (Text[Position] == 'e' || Text[Position] == 'E'))
                {
                    int mark = Position++;
                    if (Position < Text.Length && (Text[Position] == '+' || Text[Position] == '-')) Position++;
                    if (Position < Text.Length && char.IsDigit(Text[Position]))
                        while (Position < Text.Length && char.IsDigit(Text[Position])) Position++;
                    else Position = mark;
                }
                double number;
                if (start == Position || !double.TryParse(Text.Substring(start, Position - start), NumberStyles.Float, CultureInfo.InvariantCulture, out number))
                    throw new FormatException("Expected a number at " + start + ": " + Text);
                return number;
            }
        }
    }
}

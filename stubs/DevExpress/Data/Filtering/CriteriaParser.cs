// Stands in for DevExpress DevExpress.Data.Filtering: reads criteria text into criteria operators.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace DevExpress.Data.Filtering
{
    public class CriteriaParserException : Exception
    {
        public CriteriaParserException(string message) : base(message) { }
    }

    class CriteriaParser
    {
        enum K { End, Ident, Prop, Str, Num, Date, Guid, Op, LParen, RParen, Comma, Param }
        struct Tok { public K Kind; public string Text; public object Value; }

        readonly List<Tok> toks = new List<Tok>();
        readonly object[] parameters;
        int pos, paramIndex;

        public CriteriaParser(string text, object[] parameters) { this.parameters = parameters ?? new object[0]; Lex(text); }

        void Lex(string s)
        {
            int i = 0;
            while (i < s.Length)
            {
                char c = s[i];
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '[')
                {
                    int j = s.IndexOf(']', i + 1);
                    if (j < 0) throw new CriteriaParserException("Unclosed [ in criteria");
                    toks.Add(new Tok { Kind = K.Prop, Text = s.Substring(i + 1, j - i - 1) });
                    i = j + 1; continue;
                }
                if (c == '\'')
                {
                    var sb = new StringBuilder(); i++;
                    while (true)
                    {
                        if (i >= s.Length) throw new CriteriaParserException("Unclosed string in criteria");
                        if (s[i] == '\'') { if (i + 1 < s.Length && s[i + 1] == '\'') { sb.Append('\''); i += 2; continue; } i++; break; }
                        sb.Append(s[i++]);
                    }
                    toks.Add(new Tok { Kind = K.Str, Value = sb.ToString() }); continue;
                }
                if (c == '#')
                {
                    int j = s.IndexOf('#', i + 1);
                    if (j < 0) throw new CriteriaParserException("Unclosed date in criteria");
                    string d = s.Substring(i + 1, j - i - 1);
                    if (!DateTime.TryParse(d, CultureInfo.InvariantCulture, DateTimeStyles.None, out var dt)) dt = DateTime.Parse(d, CultureInfo.CurrentCulture);
                    toks.Add(new Tok { Kind = K.Date, Value = dt }); i = j + 1; continue;
                }
                if (c == '{')
                {
                    int j = s.IndexOf('}', i + 1);
                    toks.Add(new Tok { Kind = K.Guid, Value = Guid.Parse(s.Substring(i + 1, j - i - 1)) }); i = j + 1; continue;
                }
                if (char.IsDigit(c) || (c == '.' && i + 1 < s.Length && char.IsDigit(s[i + 1])))
                {
                    int j = i;
                    while (j < s.Length && (char.IsDigit(s[j]) || s[j] == '.')) j++;
                    string n = s.Substring(i, j - i);
                    object v;
                    char suf = j < s.Length ? char.ToLowerInvariant(s[j]) : '\0';
                    if (suf == 'm') { v = decimal.Parse(n, CultureInfo.InvariantCulture); j++; }
                    else if (suf == 'f') { v = float.Parse(n, CultureInfo.InvariantCulture); j++; }
                    else if (suf == 'l') { v = long.Parse(n, CultureInfo.InvariantCulture); j++; }
                    else if (n.Contains(".")) v = double.Parse(n, CultureInfo.InvariantCulture);
                    else if (int.TryParse(n, NumberStyles.Integer, CultureInfo.InvariantCulture, out int iv)) v = iv;
                    else v = long.Parse(n, CultureInfo.InvariantCulture);
                    toks.Add(new Tok { Kind = K.Num, Value = v }); i = j; continue;
                }
                if (char.IsLetter(c) || c == '_' || c == '^')
                {
                    int j = i + 1;
                    while (j < s.Length && (char.IsLetterOrDigit(s[j]) || s[j] == '_' || s[j] == '.')) j++;
                    toks.Add(new Tok { Kind = K.Ident, Text = s.Substring(i, j - i) }); i = j; continue;
                }
                if (c == '(') { toks.Add(new Tok { Kind = K.LParen }); i++; continue; }
                if (c == ')') { toks.Add(new Tok { Kind = K.RParen }); i++; continue; }
                if (c == ',') { toks.Add(new Tok { Kind = K.Comma }); i++; continue; }
                if (c == '?') { toks.Add(new Tok { Kind = K.Param }); i++; continue; }
                string two = i + 1 < s.Length ? s.Substring(i, 2) : "";
                if (two == "<=" || two == ">=" || two == "<>" || two == "!=" || two == "==" || two == "&&" || two == "||")
                { toks.Add(new Tok { Kind = K.Op, Text = two }); i += 2; continue; }
                if ("=<>!+-*/%&|~^".IndexOf(c) >= 0) { toks.Add(new Tok { Kind = K.Op, Text = c.ToString() }); i++; continue; }
                throw new CriteriaParserException("Unexpected character '" + c + "' in criteria");
            }
            toks.Add(new Tok { Kind = K.End });
        }

        Tok Peek => toks[pos];
        bool IsWord(string w) => Peek.Kind == K.Ident && string.Equals(Peek.Text, w, StringComparison.OrdinalIgnoreCase);
        bool IsOp(string o) => Peek.Kind == K.Op && Peek.Text == o;
        void Expect(K kind) { if (Peek.Kind != kind) throw new CriteriaParserException("Expected " + kind + " in criteria"); pos++; }

        public CriteriaOperator ParseAll()
        {
            var r = Or();
            // Binary &, | and ^ are lexed as operators, but no parsing rule consumes them, so any
            // criteria using them ends here with "Unexpected text at end of criteria", whereas
            // DevExpress parses them as bitwise operators. The same happens to a collection
            // aggregate such as [Orders][[Qty] > 1].Count(), which DevExpress reads as an
            // aggregate operand; here the second bracketed token is left over after the property.
            if (Peek.Kind != K.End) throw new CriteriaParserException("Unexpected text at end of criteria");
            return r;
        }

        CriteriaOperator Or()
        {
            var left = And();
            var items = new List<CriteriaOperator> { left };
            while (IsWord("Or") || IsOp("||")) { pos++; items.Add(And()); }
            return items.Count == 1 ? left : new GroupOperator(GroupOperatorType.Or, items.ToArray());
        }

        CriteriaOperator And()
        {
            var left = Not();
            var items = new List<CriteriaOperator> { left };
            while (IsWord("And") || IsOp("&&")) { pos++; items.Add(Not()); }
            return items.Count == 1 ? left : new GroupOperator(GroupOperatorType.And, items.ToArray());
        }

        CriteriaOperator Not()
        {
            if (IsWord("Not") || IsOp("!")) { pos++; return new UnaryOperator(UnaryOperatorType.Not, Not()); }
            return Comparison();
        }

        static readonly Dictionary<string, BinaryOperatorType> cmp = new Dictionary<string, BinaryOperatorType>
        {
            { "=", BinaryOperatorType.Equal }, { "==", BinaryOperatorType.Equal }, { "<>", BinaryOperatorType.NotEqual }, { "!=", BinaryOperatorType.NotEqual },
            { "<", BinaryOperatorType.Less }, { ">", BinaryOperatorType.Greater }, { "<=", BinaryOperatorType.LessOrEqual }, { ">=", BinaryOperatorType.GreaterOrEqual },
        };

        CriteriaOperator Comparison()
        {
            var left = Additive();
            if (Peek.Kind == K.Op && cmp.TryGetValue(Peek.Text, out var t)) { pos++; return new BinaryOperator(left, Additive(), t); }
            if (IsWord("Like")) { pos++; return new BinaryOperator(left, Additive(), BinaryOperatorType.Like); }
            bool negate = false;
            if (IsWord("Not") && toks[pos + 1].Kind == K.Ident && (string.Equals(toks[pos + 1].Text, "Like", StringComparison.OrdinalIgnoreCase) || string.Equals(toks[pos + 1].Text, "In", StringComparison.OrdinalIgnoreCase) || string.Equals(toks[pos + 1].Text, "Between", StringComparison.OrdinalIgnoreCase)))
            { negate = true; pos++; }
            CriteriaOperator result = null;
            if (IsWord("Like")) { pos++; result = new BinaryOperator(left, Additive(), BinaryOperatorType.Like); }
            else if (IsWord("Between"))
            {
                pos++; Expect(K.LParen); var b = Or(); Expect(K.Comma); var e = Or(); Expect(K.RParen);
                result = new BetweenOperator(left, b, e);
            }
            else if (IsWord("In"))
            {
                pos++; Expect(K.LParen);
                var items = new List<CriteriaOperator>();
                if (Peek.Kind != K.RParen) { items.Add(Or()); while (Peek.Kind == K.Comma) { pos++; items.Add(Or()); } }
                Expect(K.RParen);
                result = new InOperator(left, items.ToArray());
            }
            else if (IsWord("Is"))
            {
                pos++;
                bool not = false;
                if (IsWord("Not")) { pos++; not = true; }
                if (!IsWord("Null")) throw new CriteriaParserException("Expected Null after Is");
                pos++;
                CriteriaOperator isNull = new UnaryOperator(UnaryOperatorType.IsNull, left);
                return not ? new UnaryOperator(UnaryOperatorType.Not, isNull) : isNull;
            }
            if (result == null) return left;
            return negate ? new UnaryOperator(UnaryOperatorType.Not, result) : result;
        }

        CriteriaOperator Additive()
        {
            var left = Multiplicative();
            while (IsOp("+") || IsOp("-"))
            {
                var t = Peek.Text == "+" ? BinaryOperatorType.Plus : BinaryOperatorType.Minus; pos++;
                left = new BinaryOperator(left, Multiplicative(), t);
            }
            return left;
        }

        CriteriaOperator Multiplicative()
        {
            var left = Unary();
            while (IsOp("*") || IsOp("/") || IsOp("%"))
            {
                var t = Peek.Text == "*" ? BinaryOperatorType.Multiply : Peek.Text == "/" ? BinaryOperatorType.Divide : BinaryOperatorType.Modulo; pos++;
                left = new BinaryOperator(left, Unary(), t);
            }
            return left;
        }

        CriteriaOperator Unary()
        {
            if (IsOp("-")) { pos++; var o = Unary(); return o is OperandValue v && CriteriaEvaluator.IsNumber(v.Value) ? new OperandValue(CriteriaEvaluator.Negate(v.Value)) : new UnaryOperator(UnaryOperatorType.Minus, o); }
            if (IsOp("+")) { pos++; return Unary(); }
            if (IsOp("~")) { pos++; return new UnaryOperator(UnaryOperatorType.BitwiseNot, Unary()); }
            return Primary();
        }

        CriteriaOperator Primary()
        {
            var t = Peek;
            switch (t.Kind)
            {
                case K.Prop: pos++; return new OperandProperty(t.Text);
                case K.Str: case K.Num: case K.Date: case K.Guid: pos++; return new OperandValue(t.Value);
                case K.Param: pos++; return new OperandValue(paramIndex < parameters.Length ? parameters[paramIndex++] : null);
                case K.LParen: { pos++; var r = Or(); Expect(K.RParen); return r; }
                case K.Ident:
                    pos++;
                    if (Peek.Kind == K.LParen)
                    {
                        pos++;
                        var args = new List<CriteriaOperator>();
                        if (Peek.Kind != K.RParen) { args.Add(Or()); while (Peek.Kind == K.Comma) { pos++; args.Add(Or()); } }
                        Expect(K.RParen);
                        if (Enum.TryParse(t.Text, true, out FunctionOperatorType f) && f != FunctionOperatorType.Custom && f != FunctionOperatorType.None)
                            return new FunctionOperator(f, args.ToArray());
                        return new FunctionOperator(t.Text, args.ToArray());
                    }
                    if (string.Equals(t.Text, "True", StringComparison.OrdinalIgnoreCase)) return new OperandValue(true);
                    if (string.Equals(t.Text, "False", StringComparison.OrdinalIgnoreCase)) return new OperandValue(false);
                    if (string.Equals(t.Text, "Null", StringComparison.OrdinalIgnoreCase)) return new OperandValue(null);
                    return new OperandProperty(t.Text);
            }
            throw new CriteriaParserException("Unexpected token in criteria");
        }
    }
}

// Stands in for the DevExpress.XtraReports expression engine: evaluates the binding expressions the
// project writes ([Field], ?Parameter, literals, + - * / comparisons, And/Or/Not, Iif, IsNull,
// IsNullOrEmpty, ToStr, ToDecimal, Concat, FormatString, NewLine and the sum... aggregates).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace DevExpress.XtraReports.UI
{
    internal sealed class ReportExpression
    {
        private readonly List<string> tokens = new List<string>();
        private int pos;
        private ReportContext ctx;

        internal ReportExpression(string text) { Tokenize(text ?? ""); }

        internal object Evaluate(ReportContext context, XRControl control)
        {
            ctx = context; pos = 0;
            if (tokens.Count == 0) return null;
            return Or(true);
        }

        internal static bool IsTrue(object v)
        {
            if (v == null || v is DBNull) return false;
            if (v is bool b) return b;
            if (v is string s) return bool.TryParse(s, out var r) ? r : s.Length > 0;
            try { return Convert.ToDecimal(v, CultureInfo.InvariantCulture) != 0; } catch { return true; }
        }

        internal static string Format(string format, params object[] args)
        {
            if (string.IsNullOrEmpty(format)) return args.Length > 0 ? Convert.ToString(args[0]) : "";
            var clean = args.Select(a => a is DBNull ? null : a).ToArray();
            return format.Contains("{") ? string.Format(CultureInfo.CurrentCulture, format, clean) : string.Format(CultureInfo.CurrentCulture, "{0:" + format + "}", clean);
        }

        private void Tokenize(string s)
        {
            int i = 0;
            while (i < s.Length)
            {
                char c = s[i];
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '\'')
                {
                    var sb = new StringBuilder("'");
                    i++;
                    while (i < s.Length) { if (s[i] == '\'') { if (i + 1 < s.Length && s[i + 1] == '\'') { sb.Append('\''); i += 2; continue; } i++; break; } sb.Append(s[i++]); }
                    tokens.Add(sb.ToString());
                }
                else if (c == '[')
                {
                    int end = s.IndexOf(']', i);
                    if (end < 0) end = s.Length - 1;
                    var name = s.Substring(i + 1, end - i - 1);
                    i = end + 1;
                    while (i + 1 < s.Length && s[i] == '.' && s[i + 1] == '[') { int e2 = s.IndexOf(']', i + 1); if (e2 < 0) break; name += "." + s.Substring(i + 2, e2 - i - 2); i = e2 + 1; }
                    tokens.Add("[" + name);
                }
                else if (c == '?' || char.IsLetter(c) || c == '_')
                {
                    int st = i++;
                    while (i < s.Length && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || (s[st] == '?' && s[i] == '.'))) i++;
                    tokens.Add(s.Substring(st, i - st));
                }
                else if (char.IsDigit(c) || (c == '.' && i + 1 < s.Length && char.IsDigit(s[i + 1])))
                {
                    int st = i;
                    while (i < s.Length && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                    if (i < s.Length && "mMfFdD".IndexOf(s[i]) >= 0) i++;
                    tokens.Add("#" + s.Substring(st, i - st).TrimEnd('m', 'M', 'f', 'F', 'd', 'D'));
                }
                else
                {
                    var two = i + 1 < s.Length ? s.Substring(i, 2) : "";
                    if (two == "<=" || two == ">=" || two == "<>" || two == "!=" || two == "==" || two == "&&" || two == "||") { tokens.Add(two); i += 2; }
                    else { tokens.Add(c.ToString()); i++; }
                }
            }
        }

        private string Peek => pos < tokens.Count ? tokens[pos] : null;
        private bool Accept(params string[] ops)
        {
            if (Peek != null && ops.Any(o => string.Equals(o, Peek, StringComparison.OrdinalIgnoreCase))) { pos++; return true; }
            return false;
        }

        private object Or(bool eval)
        {
            var l = And(eval);
            while (Accept("or", "||")) { var r = And(eval); l = IsTrue(l) || IsTrue(r); }
            return l;
        }

        private object And(bool eval)
        {
            var l = Not(eval);
            while (Accept("and", "&&")) { var r = Not(eval); l = IsTrue(l) && IsTrue(r); }
            return l;
        }

        private object Not(bool eval) => Accept("not", "!") ? (object)!IsTrue(Not(eval)) : Compare(eval);

        private object Compare(bool eval)
        {
            var l = Add(eval);
            while (Peek != null && new[] { "=", "==", "<>", "!=", "<", "<=", ">", ">=" }.Contains(Peek))
            {
                var op = tokens[pos++];
                var r = Add(eval);
                int c = CompareValues(l, r);
                switch (op)
                {
                    case "=": case "==": l = c == 0; break;
                    case "<>": case "!=": l = c != 0; break;
                    case "<": l = c < 0; break;
                    case "<=": l = c <= 0; break;
                    case ">": l = c > 0; break;
                    default: l = c >= 0; break;
                }
            }
            return l;
        }

        private static int CompareValues(object a, object b)
        {
            a = a is DBNull ? null : a; b = b is DBNull ? null : b;
            if (a == null || b == null) return a == null && b == null ? 0 : a == null ? -1 : 1;
            if (TryNumber(a, out var x) && TryNumber(b, out var y)) return x.CompareTo(y);
            if (a is DateTime da && b is DateTime db) return da.CompareTo(db);
            return string.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.Ordinal);
        }

        private static bool TryNumber(object v, out decimal d)
        {
            d = 0;
            if (v == null || v is DBNull || v is DateTime || v is bool) return false;
            if (v is string s) return decimal.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, out d);
            try { d = Convert.ToDecimal(v, CultureInfo.InvariantCulture); return true; } catch { return false; }
        }

        private object Add(bool eval)
        {
            var l = Mul(eval);
            while (Peek == "+" || Peek == "-")
            {
                var op = tokens[pos++];
                var r = Mul(eval);
                if (op == "+" && (l is string || r is string || !TryNumber(l, out _) || !TryNumber(r, out _)))
                    l = ToText(l) + ToText(r);
                else { TryNumber(l, out var x); TryNumber(r, out var y); l = op == "+" ? x + y : x - y; }
            }
            return l;
        }

        private object Mul(bool eval)
        {
            var l = Unary(eval);
            while (Peek == "*" || Peek == "/" || Peek == "%")
            {
                var op = tokens[pos++];
                var r = Unary(eval);
                TryNumber(l, out var x); TryNumber(r, out var y);
                l = op == "*" ? x * y : y == 0 ? (object)null : op == "/" ? x / y : x % y;
            }
            return l;
        }

        private object Unary(bool eval)
        {
            if (Accept("-")) { TryNumber(Unary(eval), out var d); return -d; }
            return Primary(eval);
        }

        private object Primary(bool eval)
        {
            var t = Peek;
            if (t == null) return null;
            pos++;
            if (t == "(") { var v = Or(eval); Accept(")"); return v; }
            if (t[0] == '\'') return t.Substring(1);
            if (t[0] == '#') return decimal.Parse(t.Substring(1), CultureInfo.InvariantCulture);
            if (t[0] == '[') return eval ? ctx.Field(t.Substring(1)) : null;
            if (t[0] == '?') return eval ? ctx.ParameterValue(t.Substring(1)) : null;
            if (string.Equals(t, "true", StringComparison.OrdinalIgnoreCase)) return true;
            if (string.Equals(t, "false", StringComparison.OrdinalIgnoreCase)) return false;
            if (string.Equals(t, "null", StringComparison.OrdinalIgnoreCase)) return null;
            if (Peek == "(") return Call(t, eval);
            return null;
        }

        private object Call(string name, bool eval)
        {
            Accept("(");
            var fn = name.ToLowerInvariant();
            if (fn.StartsWith("sum") || fn == "count" || fn == "avg" || fn == "min" || fn == "max")
            {
                int start = pos;
                if (Peek != ")") Or(false);
                int end = pos;
                Accept(")");
                return eval ? Aggregate(fn, start, end) : null;
            }
            var args = new List<object>();
            while (Peek != null && Peek != ")") { args.Add(Or(eval)); if (!Accept(",")) break; }
            Accept(")");
            if (!eval) return null;
            object A(int i) => i < args.Count ? (args[i] is DBNull ? null : args[i]) : null;
            switch (fn)
            {
                case "iif":
                    for (int i = 0; i + 1 < args.Count; i += 2) if (IsTrue(args[i])) return args[i + 1];
                    return args.Count % 2 == 1 ? args[args.Count - 1] : null;
                case "isnull": return args.Count > 1 ? (A(0) ?? A(1)) : (object)(A(0) == null);
                case "isnullorempty": return string.IsNullOrEmpty(ToText(A(0)));
                case "tostr": return ToText(A(0));
                case "todecimal": case "todouble": case "toint": case "tolong": case "tofloat":
                    return TryNumber(A(0), out var d) ? d : 0m;
                case "concat": return string.Concat(args.Select(ToText));
                case "formatstring": return Format(ToText(A(0)), args.Skip(1).Select(a => a is DBNull ? null : a).ToArray());
                case "newline": return Environment.NewLine;
                case "trim": return ToText(A(0)).Trim();
                case "len": return ToText(A(0)).Length;
                case "upper": return ToText(A(0)).ToUpper();
                case "lower": return ToText(A(0)).ToLower();
                case "abs": TryNumber(A(0), out var ab); return Math.Abs(ab);
                case "round": TryNumber(A(0), out var rd); TryNumber(A(1), out var dg); return Math.Round(rd, (int)dg);
                case "now": return DateTime.Now;
                case "today": return DateTime.Today;
                default: return null;
            }
        }

        /// <summary>Aggregates over the rows so far in a detail band, over all rows elsewhere.</summary>
        private object Aggregate(string fn, int start, int end)
        {
            // The scope is the whole row list of the current report or detail report, even in a
            // group footer, where DevExpress totals only that group's rows; in a detail band it is
            // the rows up to and including the current one.
            var rows = ctx.ScopeRows().ToList();
            if (fn == "sumrecordnumber" || fn == "sumcount" || fn == "count") return rows.Count;
            var saved = ctx.Row;
            var values = new List<decimal>();
            var inner = new ReportExpression("") { };
            inner.tokens.AddRange(tokens.Skip(start).Take(end - start));
            foreach (var r in rows)
            {
                ctx.Row = r;
                if (TryNumber(inner.Evaluate(ctx, null), out var d)) values.Add(d);
            }
            ctx.Row = saved;
            if (values.Count == 0) return fn.Contains("sum") && !fn.Contains("avg") && !fn.Contains("min") && !fn.Contains("max") ? 0m : (object)null;
            if (fn.EndsWith("avg")) return values.Average();
            if (fn.EndsWith("min")) return values.Min();
            if (fn.EndsWith("max")) return values.Max();
            // Any other aggregate name whose rows give numbers ends here, so sumMedian or
            // sumDCount return the plain total, unlike DevExpress, which gives the median or the
            // count of distinct values.
            return values.Sum();
        }

        private static string ToText(object v) => v == null || v is DBNull ? "" : Convert.ToString(v, CultureInfo.CurrentCulture);
    }
}

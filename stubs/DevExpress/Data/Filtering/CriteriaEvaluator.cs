// Stands in for DevExpress DevExpress.Data.Filtering: evaluates criteria over a row, and writes criteria as a DataView filter.
using System;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace DevExpress.Data.Filtering
{
    /// <summary>
    /// Evaluate walks the tree recursively and reads properties through the get callback. Fit turns
    /// the result into a bool: null criteria match, and a null or DBNull result fails. Compare
    /// orders two numbers as decimals and parses a string against a number, date or bool. It
    /// compares same-typed values directly, strings ignoring case, and mismatched ones as invariant
    /// text. ValuesEqual lets null equal only null. With a null side, ordering comparisons give
    /// false and arithmetic gives null, except Plus with a string, which concatenates.
    /// CriteriaToWhereClauseHelper writes the same node kinds as bracketed columns, quoted literals
    /// and #-delimited dates.
    /// </summary>
    static class CriteriaEvaluator
    {
        public static bool Fit(CriteriaOperator op, Func<string, object> getValue)
        {
            if (ReferenceEquals(op, null)) return true;
            return ToBool(Evaluate(op, getValue));
        }

        static bool ToBool(object v) => v is bool b ? b : !(v == null || v is DBNull) && Convert.ToBoolean(v, CultureInfo.InvariantCulture);

        internal static bool IsNull(object v) => v == null || v is DBNull;
        internal static bool IsNumber(object v) => v is int || v is long || v is short || v is byte || v is decimal || v is double || v is float || v is uint || v is ulong || v is ushort || v is sbyte;
        internal static object Negate(object v) => v is int i ? -i : v is long l ? -l : v is double d ? -d : v is float f ? -f : (object)(-Convert.ToDecimal(v));

        internal static bool ValuesEqual(object a, object b)
        {
            if (IsNull(a) || IsNull(b)) return IsNull(a) && IsNull(b);
            return Compare(a, b) == 0;
        }

        static int Compare(object a, object b)
        {
            if (IsNumber(a) && IsNumber(b)) return Convert.ToDecimal(a).CompareTo(Convert.ToDecimal(b));
            if (IsNumber(a) && b is string sb && decimal.TryParse(sb, NumberStyles.Any, CultureInfo.InvariantCulture, out var db)) return Convert.ToDecimal(a).CompareTo(db);
            if (IsNumber(b) && a is string sa && decimal.TryParse(sa, NumberStyles.Any, CultureInfo.InvariantCulture, out var da)) return da.CompareTo(Convert.ToDecimal(b));
            if (a is DateTime && b is string s2 && DateTime.TryParse(s2, out var d2)) b = d2;
            if (b is DateTime && a is string s1 && DateTime.TryParse(s1, out var d1)) a = d1;
            if (a is bool && b is string) b = Convert.ToBoolean(b);
            if (a.GetType() == b.GetType() && a is IComparable ca) return a is string ? string.Compare((string)a, (string)b, StringComparison.CurrentCultureIgnoreCase) : ca.CompareTo(b);
            return string.Compare(Convert.ToString(a, CultureInfo.InvariantCulture), Convert.ToString(b, CultureInfo.InvariantCulture), StringComparison.CurrentCultureIgnoreCase);
        }

        static string Str(object v) => IsNull(v) ? null : Convert.ToString(v, CultureInfo.CurrentCulture);

        public static object Evaluate(CriteriaOperator op, Func<string, object> get)
        {
            switch (op)
            {
                case null: return null;
                case OperandProperty p: return get(p.PropertyName);
                case OperandValue v: return v.Value;
                case GroupOperator g:
                    return g.OperatorType == GroupOperatorType.And ? g.Operands.All(o => ToBool(Evaluate(o, get))) : g.Operands.Any(o => ToBool(Evaluate(o, get)));
                case UnaryOperator u:
                    {
                        object x = Evaluate(u.Operand, get);
                        switch (u.OperatorType)
                        {
                            case UnaryOperatorType.Not: return IsNull(x) ? (object)null : !ToBool(x);
                            case UnaryOperatorType.IsNull: return IsNull(x);
                            case UnaryOperatorType.Minus: return IsNull(x) ? null : Negate(x);
                            case UnaryOperatorType.BitwiseNot: return IsNull(x) ? null : (object)~Convert.ToInt64(x);
                            default: return x;
                        }
                    }
                case BinaryOperator b: return Binary(b.OperatorType, Evaluate(b.LeftOperand, get), Evaluate(b.RightOperand, get));
                case BetweenOperator bt:
                    {
                        object x = Evaluate(bt.TestExpression, get);
                        if (IsNull(x)) return false;
                        return Compare(x, Evaluate(bt.BeginExpression, get)) >= 0 && Compare(x, Evaluate(bt.EndExpression, get)) <= 0;
                    }
                case InOperator io:
                    {
                        object x = Evaluate(io.LeftOperand, get);
                        return io.Operands.Any(o => ValuesEqual(x, Evaluate(o, get)));
                    }
                case FunctionOperator f: return Function(f, get);
            }
            throw new NotSupportedException("Criteria " + op.GetType().Name + " is not supported");
        }

        static object Binary(BinaryOperatorType t, object a, object b)
        {
            switch (t)
            {
                case BinaryOperatorType.Equal: return ValuesEqual(a, b);
                case BinaryOperatorType.NotEqual: return !ValuesEqual(a, b);
                case BinaryOperatorType.Like:
                    {
                        if (IsNull(a) || IsNull(b)) return false;
                        string pattern = "^" + Regex.Escape(Str(b)).Replace("%", ".*").Replace("_", ".") + "$";
                        return Regex.IsMatch(Str(a), pattern, RegexOptions.IgnoreCase | RegexOptions.Singleline);
                    }
            }
            if (IsNull(a) || IsNull(b))
                return t == BinaryOperatorType.Plus && (a is string || b is string) ? Str(a) + Str(b) : (t <= BinaryOperatorType.GreaterOrEqual ? (object)false : null);
            switch (t)
            {
                case BinaryOperatorType.Greater: return Compare(a, b) > 0;
                case BinaryOperatorType.Less: return Compare(a, b) < 0;
                case BinaryOperatorType.GreaterOrEqual: return Compare(a, b) >= 0;
                case BinaryOperatorType.LessOrEqual: return Compare(a, b) <= 0;
                case BinaryOperatorType.Plus:
                    if (a is string || b is string) return Str(a) + Str(b);
                    if (a is DateTime da && b is TimeSpan ts) return da + ts;
                    return Arith(a, b, (x, y) => x + y, (x, y) => x + y);
                case BinaryOperatorType.Minus:
                    if (a is DateTime d1 && b is DateTime d2) return d1 - d2;
                    return Arith(a, b, (x, y) => x - y, (x, y) => x - y);
                case BinaryOperatorType.Multiply: return Arith(a, b, (x, y) => x * y, (x, y) => x * y);
                case BinaryOperatorType.Divide: return Convert.ToDecimal(b) == 0 ? null : (object)(Convert.ToDecimal(a) / Convert.ToDecimal(b));
                case BinaryOperatorType.Modulo: return Convert.ToDecimal(b) == 0 ? null : (object)(Convert.ToDecimal(a) % Convert.ToDecimal(b));
                case BinaryOperatorType.BitwiseAnd: return Convert.ToInt64(a) & Convert.ToInt64(b);
                case BinaryOperatorType.BitwiseOr: return Convert.ToInt64(a) | Convert.ToInt64(b);
                case BinaryOperatorType.BitwiseXor: return Convert.ToInt64(a) ^ Convert.ToInt64(b);
            }
            return null;
        }

        static object Arith(object a, object b, Func<long, long, long> li, Func<decimal, decimal, decimal> de)
        {
            bool integral(object v) => v is int || v is long || v is short || v is byte;
            if (integral(a) && integral(b)) return li(Convert.ToInt64(a), Convert.ToInt64(b));
            return de(Convert.ToDecimal(a, CultureInfo.InvariantCulture), Convert.ToDecimal(b, CultureInfo.InvariantCulture));
        }

        static object Function(FunctionOperator f, Func<string, object> get)
        {
            var args = f.Operands.Select(o => Evaluate(o, get)).ToArray();
            object A(int i) => i < args.Length ? args[i] : null;
            switch (f.OperatorType)
            {
                case FunctionOperatorType.Iif:
                    for (int i = 0; i + 1 < args.Length; i += 2) if (ToBool(args[i])) return args[i + 1];
                    return args.Length % 2 == 1 ? args[args.Length - 1] : null;
                case FunctionOperatorType.IsNull: return args.Length == 1 ? (object)IsNull(A(0)) : (IsNull(A(0)) ? A(1) : A(0));
                case FunctionOperatorType.IsNullOrEmpty: return string.IsNullOrEmpty(Str(A(0)));
                case FunctionOperatorType.Trim: return Str(A(0))?.Trim();
                case FunctionOperatorType.Len: return Str(A(0))?.Length;
                case FunctionOperatorType.Upper: return Str(A(0))?.ToUpper();
                case FunctionOperatorType.Lower: return Str(A(0))?.ToLower();
                case FunctionOperatorType.Concat: return string.Concat(args.Select(Str));
                case FunctionOperatorType.ToStr: return Str(A(0));
                case FunctionOperatorType.ToInt: return IsNull(A(0)) ? null : (object)Convert.ToInt32(A(0));
                case FunctionOperatorType.ToDecimal: return IsNull(A(0)) ? null : (object)Convert.ToDecimal(A(0));
                case FunctionOperatorType.ToDouble: return IsNull(A(0)) ? null : (object)Convert.ToDouble(A(0));
                case FunctionOperatorType.Abs: return IsNull(A(0)) ? null : (object)Math.Abs(Convert.ToDecimal(A(0)));
                case FunctionOperatorType.Round: return IsNull(A(0)) ? null : (object)Math.Round(Convert.ToDecimal(A(0)), args.Length > 1 ? Convert.ToInt32(A(1)) : 0);
                case FunctionOperatorType.Substring:
                    {
                        string s = Str(A(0)); if (s == null) return null;
                        int start = Math.Min(s.Length, Convert.ToInt32(A(1)));
                        return args.Length > 2 ? s.Substring(start, Math.Min(s.Length - start, Convert.ToInt32(A(2)))) : s.Substring(start);
                    }
                case FunctionOperatorType.Replace: return Str(A(0))?.Replace(Str(A(1)) ?? "", Str(A(2)) ?? "");
                case FunctionOperatorType.CharIndex: return Str(A(1))?.IndexOf(Str(A(0)) ?? "", StringComparison.CurrentCultureIgnoreCase);
                case FunctionOperatorType.Contains: return IsNull(A(0)) || IsNull(A(1)) ? false : Str(A(0)).IndexOf(Str(A(1)), StringComparison.CurrentCultureIgnoreCase) >= 0;
                case FunctionOperatorType.StartsWith: return IsNull(A(0)) || IsNull(A(1)) ? false : Str(A(0)).StartsWith(Str(A(1)), StringComparison.CurrentCultureIgnoreCase);
                case FunctionOperatorType.EndsWith: return IsNull(A(0)) || IsNull(A(1)) ? false : Str(A(0)).EndsWith(Str(A(1)), StringComparison.CurrentCultureIgnoreCase);
                // GetDate here returns the current time and ignores its argument, unlike
                // DevExpress, where GetDate gives the date part of the DateTime passed to it.
                case FunctionOperatorType.Now: case FunctionOperatorType.GetDate: return DateTime.Now;
                case FunctionOperatorType.Today: case FunctionOperatorType.LocalDateTimeToday: return DateTime.Today;
                case FunctionOperatorType.GetYear: return IsNull(A(0)) ? null : (object)Convert.ToDateTime(A(0)).Year;
                case FunctionOperatorType.GetMonth: return IsNull(A(0)) ? null : (object)Convert.ToDateTime(A(0)).Month;
                case FunctionOperatorType.GetDay: return IsNull(A(0)) ? null : (object)Convert.ToDateTime(A(0)).Day;
            }
            // A Custom function ends here and throws, unlike DevExpress, which evaluates custom
            // functions once they are registered.
            throw new NotSupportedException("Criteria function " + f + " is not supported");
        }
    }

    /// <summary>Writes criteria in the filter syntax of DataView.RowFilter.</summary>
    public static class CriteriaToWhereClauseHelper
    {
        public static string GetDataSetWhere(CriteriaOperator op)
        {
            switch (op)
            {
                case null: return "";
                case OperandProperty p: return "[" + p.PropertyName + "]";
                case OperandValue v:
                    if (CriteriaEvaluator.IsNull(v.Value)) return "NULL";
                    if (v.Value is DateTime d) return "#" + d.ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) + "#";
                    if (v.Value is bool b) return b ? "True" : "False";
                    if (CriteriaEvaluator.IsNumber(v.Value)) return Convert.ToString(v.Value, CultureInfo.InvariantCulture);
                    return "'" + Convert.ToString(v.Value, CultureInfo.InvariantCulture).Replace("'", "''") + "'";
                case GroupOperator g: return string.Join(g.OperatorType == GroupOperatorType.And ? " AND " : " OR ", g.Operands.Select(o => "(" + GetDataSetWhere(o) + ")"));
                case UnaryOperator u:
                    if (u.OperatorType == UnaryOperatorType.IsNull) return GetDataSetWhere(u.Operand) + " IS NULL";
                    if (u.OperatorType == UnaryOperatorType.Not) return "NOT (" + GetDataSetWhere(u.Operand) + ")";
                    return "-(" + GetDataSetWhere(u.Operand) + ")";
                case BinaryOperator bo:
                    return "(" + GetDataSetWhere(bo.LeftOperand) + " " + (bo.OperatorType == BinaryOperatorType.Like ? "LIKE" : BinaryOperator.Symbols[bo.OperatorType]) + " " + GetDataSetWhere(bo.RightOperand) + ")";
                case BetweenOperator bt:
                    return "(" + GetDataSetWhere(bt.TestExpression) + " >= " + GetDataSetWhere(bt.BeginExpression) + " AND " + GetDataSetWhere(bt.TestExpression) + " <= " + GetDataSetWhere(bt.EndExpression) + ")";
                case InOperator io: return GetDataSetWhere(io.LeftOperand) + " IN (" + string.Join(", ", io.Operands.Select(GetDataSetWhere)) + ")";
                case FunctionOperator f:
                    {
                        string Like(string pre, string post) => GetDataSetWhere(f.Operands[0]) + " LIKE '" + pre + Convert.ToString((f.Operands[1] as OperandValue)?.Value).Replace("'", "''").Replace("[", "[[]").Replace("%", "[%]").Replace("*", "[*]") + post + "'";
                        switch (f.OperatorType)
                        {
                            case FunctionOperatorType.Contains: return Like("%", "%");
                            case FunctionOperatorType.StartsWith: return Like("", "%");
                            case FunctionOperatorType.EndsWith: return Like("%", "");
                            case FunctionOperatorType.IsNull: return f.Operands.Count == 1 ? GetDataSetWhere(f.Operands[0]) + " IS NULL" : "ISNULL(" + GetDataSetWhere(f.Operands[0]) + ", " + GetDataSetWhere(f.Operands[1]) + ")";
                            case FunctionOperatorType.IsNullOrEmpty: return "ISNULL(" + GetDataSetWhere(f.Operands[0]) + ", '') = ''";
                            case FunctionOperatorType.Len: return "LEN(" + GetDataSetWhere(f.Operands[0]) + ")";
                            case FunctionOperatorType.Trim: return "TRIM(" + GetDataSetWhere(f.Operands[0]) + ")";
                            case FunctionOperatorType.Iif: return "IIF(" + string.Join(", ", f.Operands.Select(GetDataSetWhere)) + ")";
                        }
                        throw new NotSupportedException("Criteria function " + f + " has no DataView form");
                    }
            }
            throw new NotSupportedException("Criteria " + op.GetType().Name + " has no DataView form");
        }
    }
}

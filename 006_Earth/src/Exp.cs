/*
 * Evaluates arithmetic text to a double in one left-to-right pass. The private Eval walks the
 * string with a shared index k and keeps two lists: values from GetVal (numbers), from recursive
 * calls (parenthesised parts) and from GetName (names), plus the operators between them. Eval_1
 * reduces a pending '*' or '/' as soon as the next operator arrives, and Eval_2 folds what remains
 * whenever a comparison, '?', ':' or the end is reached. A name is looked up among name/value
 * pairs or reflected members, and a name followed by '(' calls a method whose arguments Parameter
 * evaluates separately. Failures put a message in err and return 0.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;
namespace Earth {
    /// <summary>
    /// 一个四则表达式的解释器，支持变量和函数调用（识别的函数是 System.Math 中的方法）。
    /// </summary>
    public static class Exp {
        /// <summary>
        /// Folds a unary sign b into the operator a it follows. A '+' leaves a unchanged; a '-'
        /// turns '+' into '-' and anything else into '+'. Example: in "--3" the starting '+'
        /// becomes '-' and then '+' again, giving 3.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static char Exchange(char a, char b) {
            if (b == '+') {
                return a;
            }

            if (a == '+') {
                return '-';
            }

            return '+';
        }
        /// <summary>
        /// Applies one binary operator to a and b. '&amp;' and '|' treat any value above 0 as true,
        /// and each comparison or logical operator yields 1 or 0. 'A' and 'B' are the codes the
        /// parser gives '&gt;=' and '&lt;='. An unknown operator gives 0.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static double Reckon(double a, double b, char fu) {
            switch (fu) {
                case '+':
                    return a + b;
                case '-':
                    return a - b;
                case '*':
                    return a * b;
                case '/':
                    return a / b;
                case '^':
                    return Math.Pow(a, b);
                case '&':
                    return (a > 0 && b > 0) ? 1 : 0;
                case '|':
                    return (a > 0 || b > 0) ? 1 : 0;
                case '>':
                    return (a > b) ? 1 : 0;
                case '<':
                    return (a < b) ? 1 : 0;
                case '=':
                    return (a == b) ? 1 : 0;
                case 'A':
                    return (a >= b) ? 1 : 0;
                case 'B':
                    return (a <= b) ? 1 : 0;
            }
            return 0;
        }
        /// <summary>
        /// Reads an unsigned decimal number starting at k and leaves k on the first character that
        /// is not part of it. Integer digits build a, fraction digits build r, and f counts the
        /// fraction digits, so leading zeros in the fraction still scale correctly. Example:
        /// "12.05" gives a = 12, r = 5, f = 2, and 12 + 5 × 10^-2 = 12.05.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static double GetVal(ref string txt, ref int k) {
            var a = 0.0;
            var r = 0.0;
            var f = 0;

            var af = true;

            while (k < txt.Length) {
                var c = txt[k++];

                if (c > '0' - 1 && c < '9' + 1) {
                    var d = c - '0';

                    if (af) {
                        a = (a * 10) + d;
                    } else {
                        r = (r * 10) + d;
                        f++;
                    }
                } else if (c == '.') {
                    if (!af) {
                        break;
                    }

                    af = false;
                } else {
                    k--;
                    break;
                }
            }
            // A number with no fraction digits, or only zeros as in "7.00", returns the integer
            // part unchanged.
            if (af || r == 0) {
                return a;
            }

            return a + (r * Math.Pow(10, -f));
        }

        /// <summary>
        /// Accepts boxed primitives other than char and bool, plus decimal. Only values that pass
        /// here are converted to double by GetName; strings, enums and other objects are rejected.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool IsNumericType(object v) {
            var typ = v.GetType();

            var code = Type.GetTypeCode(typ);

            if (typ.IsPrimitive && typ.IsValueType && !typ.IsEnum && code != TypeCode.Char && code != TypeCode.Boolean) {
                return true;
            }

            if (code == TypeCode.Decimal) {
                return true;
            }

            return false;
        }
        /// <summary>
        /// 先查找变量Variable[变量名，变量值，变量名，变量值...]，最后会做一次反射查找（对type反射查找变量，对数学类反射查找函数）
        /// </summary>
        public static double Eval(string txt, ref string err, bool Ignore, params object[] variable) {
            // Null or whitespace text gives 0 and leaves err alone. err must arrive empty, because
            // every later check treats any non-empty err as a failure.
            if (string.IsNullOrWhiteSpace(txt)) {
                return 0;
            }
            var k = 0;
            return Eval(ref txt, ref k, false, ref err, variable, Ignore);
        }
        /// <summary>
        /// Scans variable as alternating name and value entries and returns the value of the first
        /// name that matches case-insensitively. An odd trailing name has no value and is never
        /// examined. Even-indexed entries must be strings for the cast to succeed.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static object Find(string name, object[] variable, bool Ignore) {
            if (variable != null && variable.Length > 0) {
                for (var i = 1; i < variable.Length; i += 2) {
                    var s = (string)variable[i - 1];

                    if ((Ignore && name == s) || name.ToLower() == s.ToLower()) {
                        return variable[i];
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Reads a public instance or static property (if readable), or else a field, of that name
        /// from the object's runtime type, ignoring case. Returns null when neither exists, which
        /// callers treat as not found.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static object Find(string name, object typ) {
            var p = typ.GetType().GetProperty(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static | BindingFlags.GetProperty | BindingFlags.IgnoreCase);

            if (p != null && p.CanRead) {
                return p.GetValue(typ, null);
            }

            var pp = typ.GetType().GetField(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static | BindingFlags.GetProperty | BindingFlags.IgnoreCase);

            if (pp != null) {
                return pp.GetValue(typ);
            }

            return null;
        }

        /// <summary>
        /// Resolves the identifier at k. Letters and digits form the name. A '.' looks the name up
        /// (among the variable pairs for the first segment, on the found object afterwards) and
        /// recurses on the rest with that object, so "a.b.c" walks member by member. A following
        /// '(' turns the name into a method call; otherwise the final name must resolve to a
        /// numeric value.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static double GetName(ref string txt, ref int k, ref string err, object[] variable, object typ, bool Ignore) {
            var sb = new StringBuilder(5);
            var tof = false;
            string name;

            while (k < txt.Length) {
                var c = txt[k++];


                if ((c >= 'a' && c <= 'z') || (c >= 'A' && c <= 'Z') || (c >= '0' && c <= '9')) {
                    // After a space, a further letter or digit is not joined to the name. It is
                    // left for the caller, which then reports two names in a row.
                    if (tof) {
                        k--;
                        break;
                    }
                    sb.Append(c);
                } else if (c == '.') {
                    name = sb.ToString();
                    var typx = typ == null ? Find(name, variable, Ignore) : Find(name, typ);

                    // IsNumericType is given the '.' character here, which is never numeric,
                    // so only a missing variable or member stops the chain.
                    if (typx == null || IsNumericType(c)) {
                        err = $"从「变量」中查找「{name}」失败，没有找到";
                        return 0;
                    }

                    return GetName(ref txt, ref k, ref err, variable, typx, Ignore);
                } else if (c == ' ') {
                    tof = true;
                } else {
                    k--;
                    break;
                }
            }

            name = sb.ToString();

            // Spaces between the name and '(' are allowed; any other character is put back for the
            // caller.
            while (k < txt.Length) {
                var c = txt[k++];


                if (c != ' ') {
                    if (c == '(') {
                        var para = Parameter(ref txt, ref k, ref err, variable, Ignore);

                        // Parameter reports "-err" for an empty argument such as in "max()". That
                        // marker is cleared here so the call proceeds with no arguments; any other
                        // failure stops with err set.
                        if (para == null || err != "") {
                            if (err == "-err") {
                                err = "";
                            } else {
                                if (err == "") {
                                    err = "方法中可能有无效的参数，多个参数采用,号分隔，参数（）中的值将递归再次计算";
                                }
                                return 0;
                            }
                        }

                        // Every argument is a double, so the lookup asks for a method whose
                        // parameters are that many doubles. Example: "max(2, 3)" finds
                        // Math.Max(double, double) and gives 3.
                        Type[] tt = null;

                        if (para != null) {
                            tt = new Type[para.Length];

                            for (var l = 0; l < para.Length; l++) {
                                tt[l] = typeof(double);
                            }
                        } else {
                            tt = new Type[0];
                        }

                        // Without an object the method is looked up on System.Math, so a bare call
                        // reaches Math's static methods. After a dotted path it is looked up on
                        // that object's type and invoked on that object.
                        var typ2 = typ != null ? typ.GetType() : typeof(Math);

                        var fun = typ2.GetMethod(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static | BindingFlags.IgnoreCase, null, tt, null);
                        if (fun == null) {
                            err = $"查找「{name}」时反射失败，没有找到";
                        } else {
                            return Convert.ToDouble(fun.Invoke(typ != null ? typ : null, para));
                        }

                        return 0;
                    }
                    k--;
                    break;
                }
            }

            // A name without parentheses is looked for only on the current object or among the
            // variable pairs, and its value must pass IsNumericType.
            if (typ != null) {
                var objValue = Find(name, typ);
                if (objValue == null || !IsNumericType(objValue)) {
                    err = $"通过反射获取对象的「{name}」属性或字段失败，没有找到";
                    return 0;
                }
                return Convert.ToDouble(objValue);
            }
            var p = Find(name, variable, Ignore);

            if (p == null || !IsNumericType(p)) {
                err = $"不在「变量」中找到名称为「{name}」的，查找失败";
                return 0;
            }
            return Convert.ToDouble(p);
        }
        /// <summary>
        /// Collects the text of each comma-separated argument up to the ')' that closes the call.
        /// Nested parentheses are counted in braces, so commas inside them stay in the argument.
        /// Each piece is evaluated by a fresh call to the public Eval against the same variables. k
        /// ends just after the closing ')'. Returns null when no argument was collected.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static object[] Parameter(ref string txt, ref int k, ref string err, object[] variable, bool Ignore) {
            var st = new List<object>(5);
            var braces = 0;
            var sb = new StringBuilder(5);

            while (k < txt.Length) {
                var c = txt[k++];

                if (c == ',' && braces == 0) {
                    if (sb.Length == 0) {
                        err = "-err";
                        return null;
                    }
                    // An error inside this argument stays in the shared err, which GetName checks
                    // after the loop.
                    st.Add(Eval(sb.ToString(), ref err, Ignore, variable));
                    sb.Clear();
                    braces = 0;
                } else if (c == '(') {
                    sb.Append(c);
                    braces++;
                } else if (c == ' ') {
                    if (sb.Length > 0) {
                        sb.Append(c);
                    }
                } else if (c == ')') {
                    if (braces == 0) {
                        if (sb.Length == 0) {
                            err = "-err";
                            return null;
                        }
                        st.Add(Eval(sb.ToString(), ref err, Ignore, variable));
                        sb.Clear();
                        braces = 0;
                        break;
                    }
                    sb.Append(c);
                    braces--;
                } else {
                    sb.Append(c);
                }
            }

            if (st.Count == 0) {
                return null;
            }
            return st.ToArray();
        }


        /// <summary>
        /// Parses until the end of text or, when braces is set, until the matching ')'. val starts
        /// with 0 and oper with '+', so the first operand is added to 0 and a leading sign can fold
        /// into that '+'. ch records whether the last token was an operand; it decides whether '+'
        /// or '-' is binary or unary and rejects two operands in a row. taojan, copied to t, is -1
        /// normally, or 1 or 0 inside the branch after '?' when the condition was true or false.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static double Eval(ref string txt, ref int k, bool braces, ref string err, object[] variable, bool Ignore, int taojan = -1) {
            var val = new List<double>(6) { 0 };                 //值栈
            var oper = new List<char>(6) { '+' };               //操作符栈
            var ch = false;
            var t = taojan;

            while (k < txt.Length) {
                var c = txt[k];

                if (c == '+' || c == '-' || c == '*' || c == '/') {
                    if (ch) {
                        // A waiting '*' or '/' is applied before the next operator is pushed, so
                        // "2*3*4" becomes 6*4 and multiplication runs left to right. '+' and '-'
                        // wait for Eval_2.
                        Eval_1(val, oper);
                        oper.Add(c);
                        ch = false;
                    } else if (c == '+' || c == '-') {
                        if (oper[oper.Count - 1] == '^') {
                            err = $"运算符「{k}」紧接「^」，无效格式";
                            return 0;
                        }

                        // A sign after '*' or '/' goes to the additive operator before them.
                        // Example: "2*-3" leaves the operators '-', '*' and the values 0, 2, 3,
                        // which reduce to 0 - 6 = -6.
                        if (oper[oper.Count - 1] == '*' || oper[oper.Count - 1] == '/') {
                            oper[oper.Count - 2] = Exchange(oper[oper.Count - 2], c);
                        } else {
                            oper[oper.Count - 1] = Exchange(oper[oper.Count - 1], c);
                        }
                    } else {
                        err = $"「{k}」连接运算符「+/*」错误";
                        return 0;
                    }
                    k++;
                    continue;
                }
                if (c > '0' - 1 && c < '9' + 1) {
                    if (ch) {
                        err = $"数「{k}」连续出现两次，属无效数";
                        return 0;
                    }
                    var td = GetVal(ref txt, ref k);
                    val.Add(td);
                    ch = true;
                } else if (c == '(') {
                    if (ch) {
                        err = $"「{k}」连续出现两次「(]」";
                        return 0;
                    }
                    k++;
                    var rd = Eval(ref txt, ref k, true, ref err, variable, Ignore);
                    if (err != "") {
                        return 0;
                    }
                    val.Add(rd);
                    ch = true;
                } else if (c == ')') {
                    // A ')' ends this level only if a '(' opened it. Clearing braces lets the
                    // missing-')' check below pass.
                    if (!braces) {
                        err = "16";
                        return 0;
                    }
                    braces = false;
                    k++;
                    break;
                } else if ((c >= 'a' && c <= 'z') || (c >= 'A' && c <= 'Z')) {
                    if (ch) {
                        err = $"「{k}」连续出现两次字母，属无效名称";
                        return 0;
                    }

                    var rd = GetName(ref txt, ref k, ref err, variable, null, Ignore);
                    if (err != "") {
                        return 0;
                    }
                    val.Add(rd);
                    ch = true;
                } else if (c == '?') {
                    // Everything before '?' is reduced to the condition, and a value above 0
                    // selects the first branch. The rest of the text is parsed by a recursive call
                    // that carries the choice as taojan and returns the final result. Example: in
                    // "1>2?10:20" the condition is 0; the branch call parses 10, meets ':', parses
                    // 20 and returns 20.
                    if (!ch) {
                        err = $"「{k}」位置出现'?'无效";
                        return 0;
                    }
                    k++;
                    Eval_2(val, oper);

                    var index = val[val.Count - 1] > 0 ? 1 : 0;
                    var dr = Eval(ref txt, ref k, braces, ref err, variable, Ignore, index);

                    if (err != "") {
                        return 0;
                    }
                    return dr;
                } else if (c == ':') {
                    // ':' is valid only inside a branch call. Both branches are always evaluated.
                    // The value before ':' is returned when the condition held; otherwise the
                    // result of parsing the rest is returned, so "a?b:c?d:e" nests to the right.
                    if (!ch || t == -1) {
                        err = $"「{k}」位置出现':'无效";
                        return 0;
                    }
                    k++;
                    Eval_2(val, oper);
                    var jr = Eval(ref txt, ref k, braces, ref err, variable, Ignore);

                    if (err != "") {
                        return 0;
                    }

                    if (t == 1) {
                        return val[val.Count - 1];
                    }

                    return jr;
                } else if (c == '>' || c == '<' || c == '=' || c == '&' || c == '|') {
                    // These operators are single characters except '>=' and '<='. All of them
                    // share one level and apply left to right, so "1>0&1" is (1>0)&1 = 1 and
                    // "1+2>2" compares 3 with 2. Each needs an operand before it and text after
                    // it.
                    if (!ch || k + 1 == txt.Length) {
                        err = $"「{k}」位置出现「>+<,||=」无效";
                        return 0;
                    }
                    k++;

                    // Two-character ">=" and "<=" become 'A' and 'B'. Everything before a
                    // comparison is reduced first, so comparisons bind loosest. The right side
                    // starts from 0 and '+' like the whole expression, so a sign there folds into
                    // that '+'. Example: "3>-1" gives 3 > 0-1 = 1.
                    if (c == '>' && txt[k] == '=') {
                        c = 'A';
                        k++;
                    }

                    if (c == '<' && txt[k] == '=') {
                        c = 'B';
                        k++;
                    }
                    Eval_2(val, oper);
                    oper.Add(c);
                    val.Add(0);
                    oper.Add('+');
                    ch = false;
                } else if (c == ' ') {
                    k++;
                } else {
                    // Any other character stops parsing with an error naming its position.
                    err = $"「{k}」非法字符";
                    break;
                }
            }

            if (err != "") {
                return 0;
            }

            // Reaching the end of the text with braces still set means a '(' was never closed.
            if (braces) {
                err = "缺少反「)」";
                return 0;
            }

            // Text that ends on an operator, such as "1+", leaves ch false.
            if (!ch) {
                err = "表达式含非法字符";
                return 0;
            }

            Eval_2(val, oper);

            // A branch call that reaches the end without ':' has no second branch, so the ternary
            // is rejected.
            if (t != -1) {
                err = "环境无法使用三目操作(二义性)";
                return 0;
            }

            return val[val.Count - 1];
        }

        /// <summary>
        /// Applies the top operator only if it is '*' or '/', replacing the last two values with
        /// the result. At most one such operator is ever pending, because each one is reduced as
        /// soon as the next operator arrives.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void Eval_1(List<double> values, List<char> opers) {
            if (opers[opers.Count - 1] == '*' || opers[opers.Count - 1] == '/') {
                values[values.Count - 2] = Reckon(values[values.Count - 2], values[values.Count - 1], opers[opers.Count - 1]);
                values.RemoveAt(values.Count - 1);
                opers.RemoveAt(opers.Count - 1);
            }
        }


        /// <summary>
        /// Reduces both lists to a single value. Operator i sits between values i and i+1, and the
        /// loop carries the running result forward. Example: values 0, 5, 2 with '+', '-' give 0+5
        /// = 5, then 5-2 = 3. Afterwards the value list holds only the result and the operator list
        /// is empty.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void Eval_2(List<double> values, List<char> opers) {
            if (values.Count < 2) {
                return;
            }

            // A pending '*' or '/' goes first; '+' and '-' then fold left to right, and a comparison
            // left at the bottom by an earlier reduction binds loosest.
            Eval_1(values, opers);
            var s = opers[0] == '+' || opers[0] == '-' ? 0 : 1;
            for (var i = s; i < values.Count - 1; i++) {
                values[i + 1] = Reckon(values[i], values[i + 1], opers[i]);
            }

            // When a comparison heads the list, values[0] is its reduced left side. Example: after
            // "3>1" the values are 3, 0, 1 with '>', '+'. The loop gives 0+1 = 1, and fi = 3 > 1 =
            // 1.
            var fi = s == 0 ? values[values.Count - 1] : Reckon(values[0], values[values.Count - 1], opers[0]);
            values.Clear();
            opers.Clear();
            values.Add(fi);
        }
    }
}

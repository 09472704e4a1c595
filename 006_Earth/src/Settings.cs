/*
 * Keeps named settings in memory and persists them as a UTF-16 text file of parenthesised records
 * such as ("key" 9 5). SettingsValue holds one value with its declared type and writes its record,
 * using the numeric TypeCode and adding 20 for lists. PropertyValue keeps a dictionary of these
 * and reads the file through Analysis.Read in its constructor. Add turns a record back into a
 * typed value through the Types table. SetValue counts changes in m_modify, and Save rewrites the
 * file only when something changed or the version differs.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;

namespace Earth {
    /// <summary>
    /// One stored setting: PType is the declared type and Value the object. Boolean values are
    /// converted from other forms, such as strings, by the Visual Basic conversion rules.
    /// </summary>
    internal class SettingsValue {
        internal Type PType;
        internal object Value;

        public SettingsValue(Type t, object v) {
            PType = t;

            if (Type.GetTypeCode(t) == TypeCode.Boolean) {
                v = Conversions.ToBoolean(v);
            }

            Value = v;
        }
        /// <summary>
        /// Writes one element after a space. Codes Boolean through Double use ToString, strings are
        /// quoted with escaping, and any other code writes only the space.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void InString(int t, StringBuilder bf, object v) {
            bf.Append(' ');

            if (t >= (int)TypeCode.Boolean && t <= (int)TypeCode.Double) {
                bf.Append(v.ToString());
            } else if ((t == (int)TypeCode.String)) {
                bf.Append('\"');
                var a = v.ToString();
                // m counts the backslashes just written. Before a quote, inner or closing, they are
                // doubled and an inner quote gets one more, so the reader can tell the two apart.
                var m = 0;

                if (a != "") {
                    for (var i = 0; i < a.Length; i++) {
                        if (a[i] == '\"') {
                            bf.Append('\\', m + 1);
                        }

                        m = a[i] == '\\' ? m + 1 : 0;
                        bf.Append(a[i]);
                    }
                }

                // Example: the text a\ with one trailing backslash is written as "a\\", and say
                // "hi" becomes "say \"hi\"".
                bf.Append('\\', m);
                bf.Append('\"');
            }
        }
        /// <summary>
        /// Appends this setting's record. A scalar gives ("key" code value) and a string gives
        /// ("key" 18 "text"), using the numeric TypeCode. A list takes its element code from its
        /// first element and adds 20, so an int list {1, 2} gives ("key" 29 1 2). Nothing is
        /// written for a null Value, an empty list, a list whose first element is not Boolean
        /// through Double or a string, or any other object, so those settings are not saved. The
        /// key is written without escaping.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void InString(string key, StringBuilder bf) {
            if (Value==null) {
                return;
            }
            var code = (int)Type.GetTypeCode(PType);
            if (code >= (int)TypeCode.Boolean && code <= (int)TypeCode.Double) {
                bf.Append("(\"");
                bf.Append(key);
                bf.Append("\" ");
                bf.Append(code.ToString());
                bf.Append(' ');
                bf.Append(Value.ToString());
                bf.Append(")");
            } else if ((code == (int)TypeCode.String)) {
                bf.Append("(\"");
                bf.Append(key);
                bf.Append("\" ");
                bf.Append(code.ToString());
                InString(code, bf, this.Value);
                bf.Append(")");
            } else if (code == (int)TypeCode.Object && Value is IList) {//数组对象
                var list = (IList)Value;

                if (list.Count > 0) {
                    code = (int)Type.GetTypeCode(list[0].GetType());

                    if ((code > (int)TypeCode.DBNull && code < (int)TypeCode.Decimal)||code==(int)TypeCode.String) {
                        bf.Append("(\"");
                        bf.Append(key);
                        bf.Append("\" ");
                        bf.Append((code + 20).ToString());

                        foreach (var v in list) {
                            InString(code, bf, v);
                        }
                        bf.Append(')');
                    }
                }
            }
        }

        /// <summary>
        /// Returns true when the type matches and the value equals the stored one, with lists
        /// compared element by element. A null Value, left by setting the key to null, equals nothing.
        /// </summary>
        public bool Alike(Type tp, object v) {
            if (tp != PType) {
                return false;
            }

            var code = (int)Type.GetTypeCode(PType);

            if ((code >= (int)TypeCode.Boolean && code <= (int)TypeCode.Double) || code==(int)TypeCode.String) {
                return Equals(Value, v);
            }

            if (code == (int)TypeCode.Object && Value is IList) {
                var list = (IList)Value;
                var list2 = (IList)v;

                if (list.Count == list2.Count) {
                    for (var i = 0; i < list.Count; i++) {
                        if (!list[i].Equals(list2[i])) {
                            return false;
                        }
                    }
                    return true;
                }
            }

            return false;
        }
    }

    /// <summary>
    /// Key-to-value settings for one file. m_modify counts changes since the last load or save, and
    /// m_version is the number written as the "version" record.
    /// </summary>
    public class PropertyValue {
        private Dictionary<string, SettingsValue> m_sett;    //属性列表
        private string m_Path;              //路径
        private int m_modify;
        private int m_version;
        /// <summary>
        /// Indexed by numeric TypeCode, so Types[9] is int and Types[18] is string. Add uses it to
        /// turn a record's code back into a type.
        /// </summary>
        internal readonly static Type[] Types;

        [MethodImpl(MethodImplOptions.NoInlining)]
        static PropertyValue() {
            Types = new Type[]{
    null,
    typeof(object),
    typeof(System.DBNull),
    typeof(bool),
    typeof(char),
    typeof(sbyte),
    typeof(byte),
    typeof(short),
    typeof(ushort),
    typeof(int),
    typeof(uint),
    typeof(long),
    typeof(ulong),
    typeof(float),
    typeof(double),
    typeof(decimal),
    typeof(DateTime),
    typeof(object),
    typeof(string)};
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private object Create(Type t) {
            var code = (int)Type.GetTypeCode(t);

            if (code > (int)TypeCode.DBNull && code < (int)TypeCode.Decimal) {
                return Activator.CreateInstance(t);
            }
            else if (code == (int)TypeCode.String) {
                return "";
            }

            return null;

        }

        /// <summary>
        /// Turns one parsed record into a setting. A two-item ("version", n) record sets the
        /// version. Other records need a string key, an int type code and at least one value; if
        /// the key is already present, the first value is kept. Codes above 20 build an array of
        /// Types[code - 20] from every remaining item, so ("k", 29, 1, 2) becomes int[] {1, 2}.
        /// Other codes convert only the third item. Convert.ChangeType throws on an item it cannot
        /// convert.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal void Add(List<object> dt) {
            if (dt == null) {
                return;
            }
            //版本号
            if (dt.Count == 2) {
                if (dt[0] is string && dt[1] is int && ((string)dt[0]).ToLower() == "version") {
                    m_version = (int)dt[1];
                }
                return;
            }

            if (dt.Count < 3) {
                return;
            }

            //格式
            if (!(dt[0] is string) || !(dt[1] is int) || m_sett.ContainsKey((string)dt[0])) {
                return;
            }
            var typ = (int)dt[1];

            if (typ > 20) { //数组对象
                var arr = Array.CreateInstance(Types[typ - 20], dt.Count - 2);
                for (var i = 2; i < dt.Count; i++) {
                    arr.SetValue(Convert.ChangeType(dt[i], Types[typ - 20]), i - 2);
                }
                // The stored type is the array type, such as int[], so GetValue<int[]> reads it
                // and GetValue of a List type returns the default.
                m_sett.Add((string)dt[0], new SettingsValue(arr.GetType(), arr));
            } else {
                m_sett.Add((string)dt[0], new SettingsValue(Types[typ], Convert.ChangeType(dt[2], Types[typ])));
            }
        }
        /// <summary>
        /// Writes the version record and then every setting's record, replacing the file at m_Path
        /// in UTF-16 to match the reader in the constructor. Nothing is written when no change was
        /// counted and the version is unchanged; a new version alone forces a rewrite. m_modify is
        /// reset only after the write completes.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Save(int version) {
            if (m_modify == 0 && version == m_version) {
                return;
            }
            m_version = version;

            var sb = new StringBuilder(50);
            sb.Append($"(\"version\" {version})");

            foreach (var v in m_sett) {
                v.Value.InString(v.Key, sb);
            }

            if (sb.Length == 0) {
                return;
            }

            using (var sr = new StreamWriter(m_Path, false, Encoding.Unicode)) {
                sr.Write(sb.ToString());
            }

            m_modify = 0;
        }

        internal PropertyValue() {
            m_sett = new Dictionary<string, SettingsValue>();
            m_Path = "";
        }

        /// <summary>
        /// A missing file leaves the settings empty. If parsing fails, all settings read so far are
        /// dropped and m_modify is set, so the next Save rewrites the file.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public PropertyValue(string path) {
            m_sett = new Dictionary<string, SettingsValue>();
            m_Path = "";
            m_Path = path;

            if (!File.Exists(path)) {
                return;
            }
            var txt = "";

            using (var sr = new StreamReader(path, Encoding.Unicode)) {
                txt = sr.ReadToEnd();
            }
            try {
                Analysis.Read(this, txt);
            }
            catch {
                m_sett = new Dictionary<string, SettingsValue>();
                m_modify = 1;
            }
        }

        /// <summary>
        /// Returns defaultValue when the key is missing, its Value is null, or the stored object's
        /// runtime type is not exactly T. No conversion is tried, so an int stored under a key
        /// reads as the default through GetValue&lt;long&gt;.
        /// </summary>
        public T GetValue<T>(string n, T defaultValue = default(T)) {
            if (!m_sett.ContainsKey(n)) {
                return defaultValue;
            }

            var obj = m_sett[n].Value;

            if (obj == null || obj.GetType() != typeof(T)) {
                return defaultValue;
            }

            return (T)obj;
        }
        /// <summary>
        /// For an existing key, an equal value of the same type changes nothing. Any other value,
        /// including null, replaces the entry and counts a change. A null leaves an entry whose
        /// Value is null; GetValue reports it as the default and Save leaves it out.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SetValue<T>(string key, T value) {//泛型赋值
            if (m_sett.ContainsKey(key)) {
                if (value == null) {
                    m_sett.Remove(key);
                }
                else if (m_sett[key].Alike(typeof(T), value)) {
                    return;
                }
                m_sett[key] = new SettingsValue(typeof(T), value);

                ++m_modify;
            }else if (value != null) {
                // A new key is added only for a non-null value whose T has TypeCode Boolean
                // through Double, String or Object, so decimal and DateTime are ignored. A list
                // must be non-empty, and its first element must have one of those codes. Objects
                // that are not lists stay in memory only, since InString writes nothing for them.
                var code = (int)Type.GetTypeCode(typeof(T));

                if (code == (int)TypeCode.Object && value is IList) {
                    var list = (IList)value;

                    if (list.Count == 0) {
                        return;
                    }
                    var code2 = (int)Type.GetTypeCode(list[0].GetType());

                    if (!((code2 >= (int)TypeCode.Boolean && code2 <= (int)TypeCode.Double) || code2==(int)TypeCode.String || code2==(int)TypeCode.Object)) {
                        return;
                    }
                }

                if ((code >= (int)TypeCode.Boolean && code <= (int)TypeCode.Double) || code==(int)TypeCode.String || code==(int)TypeCode.Object) {
                    m_sett.Add(key, new SettingsValue(typeof(T), value));

                    ++m_modify;
                }
            }
        }

        public int Version => m_version;
    }
}

// Stand-in of the CAD host (AutoCAD): scripted user input. What a user would click or type at
// the CAD prompts comes from a plain text script, one answer a line, taken in order by each
// prompt. Not AutoCAD code; written for the project's callers.
//
// The script's path: environment variable CAD_SCRIPT (or the appSettings key CAD_SCRIPT).
// Format (blank lines and lines starting with '#' are skipped; numbers invariant culture):
//   point X,Y[,Z]          a point (GetPoint; also the points a jig is dragged to)
//   int N                  an integer (GetInteger)
//   string TEXT            a string, the rest of the line, may be empty (GetString; where the
//                          prompt takes no spaces, only the first word)
//   pick X,Y[,Z]           picks the entity nearest that point, within the drawing's pick
//                          aperture (a miss is answered like a cancel)
//   pick #ID               picks the entity of that id
//   window X1,Y1 X2,Y2     selects what lies wholly inside the window (then the prompt's filter)
//   select ID ID ...       selects the entities of those ids (then the prompt's filter)
//   cancel                 cancels the prompt (Esc)
// A selection prompt also takes "pick". The end of the script answers every prompt as a
// cancel. An answer of another kind than the prompt asks for stops with a CadScriptException.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace CadCore
{
    public sealed class CadScriptException : InvalidOperationException
    {
        public CadScriptException(string message) : base(message) { }
    }

    /// <summary>One answer of the script: its keyword and the rest of its line.</summary>
    public sealed class CadAnswer
    {
        public string Keyword, Argument;
        public int Line;
        public bool Cancelled => Keyword == "cancel";
    }

    public sealed class CadScript
    {
        public const string ScriptVariable = "CAD_SCRIPT";

        static CadScript current;
        readonly List<CadAnswer> answers = new List<CadAnswer>();
        int next;

        /// <summary>Prompts met and the answers given, "prompt -> answer", for reading a run back.</summary>
        public readonly List<string> Transcript = new List<string>();

        /// <summary>The script of this run: read from the file the setting names (none: every prompt is cancelled) on first use.</summary>
        public static CadScript Current
        {
            get
            {
                if (current == null)
                {
                    string path = Drawing.Setting(ScriptVariable);
                    current = string.IsNullOrEmpty(path) ? new CadScript() : Read(File.OpenText(path));
                }
                return current;
            }
            set { current = value; }
        }

        public static CadScript Read(TextReader reader)
        {
            var s = new CadScript();
            using (reader)
            {
                string line;
                int n = 0;
                while ((line = reader.ReadLine()) != null)
                {
                    n++;
                    string t = line.TrimStart();
                    if (t.Trim() == "" || t.StartsWith("#")) continue;
                    int sp = t.IndexOf(' ');
                    s.answers.Add(new CadAnswer
                    {
                        Keyword = (sp < 0 ? t : t.Substring(0, sp)).Trim().ToLowerInvariant(),
                        Argument = sp < 0 ? "" : t.Substring(sp + 1).TrimEnd('\r', '\n'),
                        Line = n,
                    });
                }
            }
            return s;
        }

        public static CadScript Parse(string text) => Read(new StringReader(text));

        /// <summary>Answers left.</summary>
        public int Remaining => answers.Count - next;

        /// <summary>The next answer for a prompt that takes the given keywords; a cancel at the end.</summary>
        public CadAnswer Next(string prompt, params string[] keywords)
        {
            CadAnswer a = next < answers.Count ? answers[next++] : new CadAnswer { Keyword = "cancel", Argument = "" };
            Transcript.Add(prompt + " -> " + a.Keyword + (a.Argument == "" ? "" : " " + a.Argument));
            if (!a.Cancelled && !keywords.Contains(a.Keyword))
                throw new CadScriptException("script line " + a.Line + ": '" + a.Keyword + "' answers no " + string.Join("/", keywords) + " prompt (" + prompt + ")");
            return a;
        }

        /// <summary>A point; false when cancelled.</summary>
        public bool GetPoint(string prompt, out CadPoint point)
        {
            var a = Next(prompt, "point");
            point = a.Cancelled ? new CadPoint() : CadPoint.Parse(a.Argument.Trim());
            return !a.Cancelled;
        }

        public bool GetInteger(string prompt, out int value)
        {
            var a = Next(prompt, "int");
            value = a.Cancelled ? 0 : int.Parse(a.Argument.Trim(), CultureInfo.InvariantCulture);
            return !a.Cancelled;
        }

        public bool GetString(string prompt, bool allowSpaces, out string value)
        {
            var a = Next(prompt, "string");
            value = a.Cancelled ? null : allowSpaces ? a.Argument : a.Argument.Split(' ')[0];
            return !a.Cancelled;
        }

        /// <summary>One picked entity and the point it was picked at; false when cancelled or missed.</summary>
        public bool GetEntity(string prompt, Drawing drawing, out CadEntity entity, out CadPoint picked)
        {
            var a = Next(prompt, "pick");
            entity = null;
            picked = new CadPoint();
            if (!a.Cancelled) entity = Pick(a.Argument.Trim(), drawing, out picked);
            return entity != null;
        }

        static CadEntity Pick(string arg, Drawing drawing, out CadPoint picked)
        {
            if (arg.StartsWith("#"))
            {
                var e = drawing.Find(long.Parse(arg.Substring(1), CultureInfo.InvariantCulture));
                var x = e?.Extents ?? CadExtents.Empty;
                picked = x.IsEmpty ? new CadPoint() : new CadPoint((x.Min.X + x.Max.X) / 2, (x.Min.Y + x.Max.Y) / 2);
                return e != null && e.Owner == null && drawing.Selectable(e) ? e : null;
            }
            picked = CadPoint.Parse(arg);
            return drawing.PickAt(picked);
        }

        /// <summary>A selection, keeping what passes the filter; false (and null) when cancelled.</summary>
        public bool GetSelection(string prompt, Drawing drawing, Func<CadEntity, bool> filter, out List<CadEntity> selection)
        {
            var a = Next(prompt, "window", "select", "pick");
            selection = null;
            if (a.Cancelled) return false;
            string[] args = a.Argument.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            IEnumerable<CadEntity> found;
            if (a.Keyword == "window")
                found = drawing.Window(CadPoint.Parse(args[0]), CadPoint.Parse(args[1]));
            else if (a.Keyword == "pick")
                found = new[] { Pick(a.Argument.Trim(), drawing, out _) }.Where(e => e != null);
            else
                found = args.Select(id => drawing.Find(long.Parse(id, CultureInfo.InvariantCulture)))
                    .Where(e => e != null && e.Owner == null && drawing.Selectable(e));
            selection = found.Where(e => filter == null || filter(e)).Distinct().ToList();
            return true;
        }
    }
}

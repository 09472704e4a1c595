/*
 * Passes requests from command code to the SnowDraw canvas. Call runs an action through Invoke
 * when the caller is off the canvas's thread, and directly otherwise; Call<T> returns a value
 * through a captured variable. Each prompt method builds a result with an unsignalled
 * AutoResetEvent and installs a Result_ tool that holds it. It then waits: off the canvas's thread
 * by blocking on the event until Release signals it, and on that thread by handing the result to
 * doc.CoomWhile.
 */
using System;
using System.Collections.Generic;
using System.Threading;

namespace Snow
{
    public enum PromptStatus
    {
        /// <summary>
        /// OK, Ok and Normal are one value, so a status compared with any of them matches.
        /// </summary>
        None = 0,
        OK = 1,
        Ok = OK,
        Normal = OK,
        /// <summary>a typed distance along the direction from the base point</summary>
        Keyword,
        Absolutize,
        Cancel
    }

    /// <summary>用户请求的结果; Event is set to null when the request is answered.</summary>
    public class PromptResult
    {
        /// <summary>
        /// Starts as Cancel, so a result read before any answer reports Cancel.
        /// </summary>
        public PromptStatus Status = PromptStatus.Cancel;
        public AutoResetEvent Event;

        public PromptResult(AutoResetEvent e)
        {
            Event = e;
        }

        /// <summary>Answers the request and wakes whoever waits on it.</summary>
        internal void Release(PromptStatus s)
        {
            // Only the first Release counts: it clears Event before signalling, so any later call
            // finds null and returns without touching Status.
            AutoResetEvent e = Event;
            if (e == null)
                return;
            Status = s;
            Event = null;
            e.Set();
        }
    }

    public class PromptPointResult : PromptResult
    {
        public Point3d Value;
        public PromptPointResult(AutoResetEvent e) : base(e) { }
    }

    public class PromptEntitySResult : PromptResult
    {
        public Entity[] Value;
        public PromptEntitySResult(AutoResetEvent e) : base(e) { }
    }

    public class PromptEntityResult : PromptResult
    {
        public Entity Value;
        public Point3d Point;
        public PromptEntityResult(AutoResetEvent e) : base(e) { }
    }

    public class PromptInputString : PromptResult
    {
        public string Value = "";
        public PromptInputString(AutoResetEvent e) : base(e) { }
    }

    /// <summary>
    /// 命令线程的代理: every call runs on the canvas's own thread, and a prompt waits there for
    /// the user's answer through a Result_ tool.
    /// </summary>
    public class Editor
    {
        SnowDraw doc;

        public Editor(SnowDraw d)
        {
            doc = d;
        }

        void Call(Action a)
        {
            if (doc.InvokeRequired)
                doc.Invoke(a);
            else
                a();
        }

        T Call<T>(Func<T> f)
        {
            T r = default(T);
            // Invoke waits for the delegate to finish, so r is set before it is returned.
            Call(() => { r = f(); });
            return r;
        }

        T Prompt<T>(T pr, ToolBase tool) where T : PromptResult
        {
            // The event is read before the tool is installed because Release sets pr.Event to null
            // once answered, possibly before the wait starts; the AutoResetEvent keeps the signal,
            // so WaitOne still returns.
            AutoResetEvent e = pr.Event;
            Call(() => doc.setTool(tool));
            if (doc.InvokeRequired)
                e.WaitOne();
            else
                doc.CoomWhile(pr);
            return pr;
        }

        public PromptPointResult GetPoint(string txt)
        {
            // Each prompt makes its own event, created unsignalled, so the wait lasts until this
            // request is answered.
            PromptPointResult pr = new PromptPointResult(new AutoResetEvent(false));
            return Prompt(pr, new Result_GetPoint(pr, txt));
        }

        /// <summary>With a rubber band from the base point.</summary>
        public PromptPointResult GetPoint(string txt, Point3d basePt)
        {
            PromptPointResult pr = new PromptPointResult(new AutoResetEvent(false));
            return Prompt(pr, new Result_GetPoint(pr, txt, basePt));
        }

        /// <summary>The dynamic entity follows the mouse through f.</summary>
        public PromptPointResult GetPoint(string txt, Entity dynEnt, Action<Entity, Point3d> f)
        {
            PromptPointResult pr = new PromptPointResult(new AutoResetEvent(false));
            return Prompt(pr, new Result_GetPoint(pr, txt) { entity = dynEnt, entityMove = f });
        }

        /// <summary>f redraws the preview from the base point as the mouse moves.</summary>
        public PromptPointResult GetPoint(string txt, Action<SnowDraw, Point3d> f, Point3d basePt)
        {
            PromptPointResult pr = new PromptPointResult(new AutoResetEvent(false));
            return Prompt(pr, new Result_GetPoint(pr, txt) { docMove = f, basePoint = basePt, hasBase = true });
        }

        public PromptEntitySResult SelectEntityS(string txt, Func<Entity, bool> filter)
        {
            ClearSeleEntityS();
            PromptEntitySResult pr = new PromptEntitySResult(new AutoResetEvent(false));
            return Prompt(pr, new Result_SelectEntityS(pr, txt, filter));
        }

        public PromptEntityResult SelectEntity(string txt, Func<Entity, bool> filter)
        {
            PromptEntityResult pr = new PromptEntityResult(new AutoResetEvent(false));
            return Prompt(pr, new Result_SelectEntity(pr, txt, filter));
        }

        public PromptInputString InputString(string txt)
        {
            PromptInputString pr = new PromptInputString(new AutoResetEvent(false));
            return Prompt(pr, new Result_InputString(pr, txt));
        }

        /// <summary>
        /// These wrappers add only the thread hop; the work is done by the static SnowDraw members,
        /// which take doc as their first argument.
        /// </summary>
        public void ClearSeleEntityS() { Call(() => SnowDraw._ClearSeleEntityS(doc)); }
        public void AddEntity(Entity e) { Call(() => SnowDraw._AddEntity(doc, e)); }
        public void AddEntitys(IList<Entity> es) { Call(() => SnowDraw._AddEntitys(doc, es)); }
        public void Remove(Entity e) { Call(() => SnowDraw._Remove(doc, e)); }
        public void Remove(IList<Entity> es) { Call(() => SnowDraw._Removes(doc, es)); }
        public void Draw() { Call(() => SnowDraw._Draw(doc)); }
        public void Commit() { Call(() => SnowDraw._Commit(doc)); }
        public void StartRecord() { Call(() => SnowDraw._StartRecord(doc)); }
        public void EndRecord() { Call(() => SnowDraw._EndRecord(doc)); }
        public void AddRecord(Revoke r) { Call(() => SnowDraw._AddRecord(doc, r)); }
        public void Created(Entity e) { Call(() => SnowDraw._Created(doc, e)); }
        public void Created() { Created(null); }
        public void ForEach(Action<Entity> f) { Call(() => SnowDraw._ForEach(doc, f)); }
        /// <summary>
        /// The array is produced on the canvas's thread and carried back through Call&lt;T&gt;.
        /// </summary>
        public Entity[] PresentSele() { return Call(() => SnowDraw._PresentSele(doc)); }
        public void ClearBeginPoint() { Call(() => SnowDraw._ClearBeginPoint(doc)); }

        public List<Entity> FindEntityAll(Point3d p1, Point3d p2, bool isL, Func<Entity, bool> filter)
        {
            return Call(() => SnowDraw._FindEntityAll(doc, p1, p2, isL, filter));
        }
    }
}

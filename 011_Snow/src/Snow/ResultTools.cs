/*
 * Prompt tools gather one answer for a waiting command. Each ResultTool keeps a PromptResult.
 * Initialization shows the prompt, mouse or typed input fills the result's Value, and Finish puts
 * the default tool back and then releases the result with a status. LoseFocus releases it as
 * Cancel instead. Clearing the stored result before releasing means each prompt is released once.
 * AlignedDimTooL stands apart: it takes three left clicks and adds the dimension inside a recorded
 * change.
 */
using System;
using System.Drawing;
using System.Globalization;

namespace Snow
{
    /// <summary>
    /// The tools that answer a prompt: each fills its result, puts the default tool back and wakes
    /// the waiting command. Losing the focus (Escape, another tool) cancels.
    /// </summary>
    public abstract class ResultTool : ToolBase
    {
        protected PromptResult result;
        protected string prompt;

        protected ResultTool(PromptResult pr, string txt)
        {
            result = pr;
            prompt = txt;
        }

        public override bool Initialization()
        {
            Doc.SetMouseString3(prompt);
            SetInput(true);
            return true;
        }

        /// <summary>
        /// The field is cleared first, so a LoseFocus or second Finish reached while the tool is
        /// being swapped finds null and releases nothing more.
        /// </summary>
        protected void Finish(PromptStatus s)
        {
            PromptResult r = result;
            result = null;
            if (r == null)
                return;
            Doc.setTool2(null);
            r.Release(s);
        }

        /// <summary>
        /// Releases Cancel without changing the tool, and only if Finish has not already released
        /// the result.
        /// </summary>
        public override void LoseFocus()
        {
            if (result != null)
            {
                PromptResult r = result;
                result = null;
                r.Release(PromptStatus.Cancel);
            }
        }

        /// <summary>
        /// By default the right button ends the prompt with no answer; Result_SelectEntityS
        /// overrides this.
        /// </summary>
        public override void RMouseDown(Point pt) { Finish(PromptStatus.None); }
        public override void MouseDoubleClick(System.Windows.Forms.MouseEventArgs e) { }
    }

    /// <summary>取点</summary>
    public class Result_GetPoint : ResultTool
    {
        PromptPointResult pr;
        internal Point3d basePoint;
        internal bool hasBase;
        /// <summary>
        /// This is set only by the base-point constructor, and it makes the preview a DbShirrLine
        /// starting at basePoint.
        /// </summary>
        bool shirr;
        internal Entity entity;
        /// <summary>
        /// entityMove is called with the preview entity and the found point on each mouse move and
        /// again on the answer. docMove gets the canvas instead and runs only on mouse moves.
        /// </summary>
        internal Action<Entity, Point3d> entityMove;
        internal Action<SnowDraw, Point3d> docMove;

        public Result_GetPoint(PromptPointResult pr, string txt) : base(pr, txt)
        {
            this.pr = pr;
        }

        public Result_GetPoint(PromptPointResult pr, string txt, Point3d sp) : this(pr, txt)
        {
            basePoint = sp;
            hasBase = shirr = true;
        }

        public override bool Initialization()
        {
            base.Initialization();
            Doc.SetCursor(2);
            Doc.OpenFindPoint(true);
            // A base point wins over a caller's entity: when there is one, the entity is not shown
            // as the preview.
            if (shirr)
                Doc.DynamicEntity = new DbShirrLine(basePoint, basePoint);
            else if (entity != null)
                Doc.DynamicEntity = entity;
            // The constructors set hasBase and shirr together, so this runs only when hasBase is
            // set directly.
            if (hasBase && !shirr)
                SnowDraw._SetBeginPoint(Doc, new CatchPoint(basePoint));
            return true;
        }

        public override void MouseMove(Point pt)
        {
            base.MouseMove(pt);
            Point3d p = Doc.FindPoint();
            if (entityMove != null && entity != null)
                entityMove(entity, p);
            if (docMove != null)
                docMove(Doc, p);
        }

        /// <summary>The answer also moves the preview there, as the mouse would.</summary>
        void Answer(Point3d p, PromptStatus s)
        {
            // Value is set before Finish so the woken command can read it.
            pr.Value = p;
            if (entityMove != null && entity != null)
                entityMove(entity, p);
            Finish(s);
        }

        public override void LMouseDown(Point pt)
        {
            Answer(Doc.FindPoint(), PromptStatus.OK);
        }

        /// <summary>"x,y" is a point (OK); a number is a distance from the base point toward the mouse (Keyword).</summary>
        public override void InputString(string txt)
        {
            // Either an ASCII or a full-width comma splits x from y. For example, "10,20" answers
            // (10,20,0) as OK. With SnowTool.Val giving 300, the begin point at (0,0) and the
            // found point at (3,4), "300" answers (180,240,0) as Keyword. The canvas's begin point
            // wins over basePoint. With neither point, other text does nothing and the prompt
            // stays open.
            string[] xy = txt.Split(',', '，');
            double x, y;
            if (xy.Length == 2 && double.TryParse(xy[0], NumberStyles.Float, CultureInfo.InvariantCulture, out x)
                && double.TryParse(xy[1], NumberStyles.Float, CultureInfo.InvariantCulture, out y))
                Answer(new Point3d(x, y, 0), PromptStatus.OK);
            else if (Doc.BeginPoint() != null || hasBase)
            {
                Point3d b = Doc.BeginPoint() != null ? Doc.BeginPoint().getPoint() : basePoint;
                Answer(b + (Doc.FindPoint() - b).Normal() * SnowTool.Val(txt), PromptStatus.Keyword);
            }
        }
    }

    /// <summary>选择多个实体: pick or box, then the right button (or Enter) ends.</summary>
    public class Result_SelectEntityS : ResultTool
    {
        PromptEntitySResult pr;
        Func<Entity, bool> filter;

        public Result_SelectEntityS(PromptEntitySResult pr, string txt, Func<Entity, bool> filter) : base(pr, txt)
        {
            this.pr = pr;
            this.filter = filter;
        }

        /// <summary>
        /// Unlike the base, this does not call SetInput(true).
        /// </summary>
        public override bool Initialization()
        {
            Doc.SetMouseString3(prompt);
            Doc.SetCursor(1);
            return true;
        }

        public override void LMouseDown(Point pt)
        {
            SeleEntity(pt, filter, false);
            Doc.Draw();
        }

        public override void RMouseDown(Point pt)
        {
            // Value is everything selected when the button goes down; an empty selection answers
            // None.
            pr.Value = Doc.SeleEntityS.ToArray();
            Finish(pr.Value.Length > 0 ? PromptStatus.OK : PromptStatus.None);
        }
    }

    /// <summary>选择一个实体</summary>
    public class Result_SelectEntity : ResultTool
    {
        PromptEntityResult pr;
        Func<Entity, bool> filter;

        public Result_SelectEntity(PromptEntityResult pr, string txt, Func<Entity, bool> filter) : base(pr, txt)
        {
            this.pr = pr;
            this.filter = filter;
        }

        public override bool Initialization()
        {
            Doc.SetMouseString3(prompt);
            Doc.SetCursor(1);
            return true;
        }

        public override void LMouseDown(Point pt)
        {
            // Only a result of 1 is accepted, and the picked entity is then read as the last one
            // in SeleEntityS.
            if (Doc.SeleEntity(pt, filter) != 1)
                return;
            pr.Value = Doc.SeleEntityS[Doc.SeleEntityS.Count - 1];
            pr.Point = Doc.GetPoint(pt);
            Finish(PromptStatus.OK);
        }
    }

    /// <summary>输入文字: Enter with nothing typed (or the right button) answers None.</summary>
    public class Result_InputString : ResultTool
    {
        PromptInputString pr;

        public Result_InputString(PromptInputString pr, string txt) : base(pr, txt)
        {
            this.pr = pr;
        }

        /// <summary>
        /// The left button does nothing; only text or the right button answers.
        /// </summary>
        public override void LMouseDown(Point pt) { }

        public override void InputString(string txt)
        {
            pr.Value = txt;
            // Value keeps the text even when the status is None.
            Finish(string.IsNullOrEmpty(txt) ? PromptStatus.None : PromptStatus.OK);
        }
    }

    /// <summary>对齐标注工具: two points, then the dimension line's place.</summary>
    public class AlignedDimTooL : ToolBase
    {
        /// <summary>
        /// Step 0 waits for the start point, 1 for the end point, and 2 for the dimension line's
        /// place.
        /// </summary>
        int step;
        Point2d p1, p2;

        public override bool Initialization()
        {
            Doc.SetCursor(2);
            Doc.OpenFindPoint(true);
            Doc.SetMouseString3("指定起点");
            return true;
        }

        public override void LMouseDown(Point pt)
        {
            Point2d p = Doc.FindPoint().To2d();
            if (step == 0)
            {
                p1 = p;
                Doc.DynamicEntity = new DbShirrLine(p.To3d(), p.To3d());
                Doc.SetMouseString3("指定终点");
            }
            else if (step == 1)
            {
                p2 = p;
                Doc.DynamicEntity = new DbAlignedDim(p1, p2);
                Doc.SetMouseString3("指定位置");
            }
            else
            {
                // The third click builds a new dimension rather than adding the preview, inside
                // StartRecord/EndRecord, then commits and leaves the tool. The return skips step++
                // and the redraw.
                DbAlignedDim d = new DbAlignedDim(p1, p2) { FangPoint = p };
                Doc.StartRecord();
                Doc.AddEntity(d);
                Doc.EndRecord();
                Doc.Commit();
                Doc.setTool(null);
                return;
            }
            step++;
            Doc.Draw();
        }

        public override void MouseMove(Point pt)
        {
            base.MouseMove(pt);
            // At step 2, DynamicEntity is the DbAlignedDim set on the second click, so the cast
            // holds and the preview follows the mouse.
            if (step == 2)
                ((DbAlignedDim)Doc.DynamicEntity).FangPoint = Doc.FindPoint().To2d();
        }

        public override void RMouseDown(Point pt) { Doc.Reduction(); }
    }
}

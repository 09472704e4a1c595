/*
 * Implements a WinForms CAD drawing control. It holds the document's entity list (EntityS),
 * renders through OpenGL helpers in Module1, and passes mouse and keyboard input to the current
 * ToolBase. Commit recomputes the projection and queues Commit2, which rebuilds ShowEntityS, the
 * entities that hit the client area; selection and point snapping then work only on that list.
 * Edits go through AddEntity and Remove: these discard the cached display list via Created and add
 * undo records to CurrentRevoke, which StartRecord and EndRecord group onto two stacks of at most
 * 20 groups each. Named commands in the static CommandList run on their own thread with an Editor
 * and ask for points through prompt tools while CoomWhile pumps messages. Hit testing, snapping,
 * bounds, intersection, explosion and printing all work by letting each entity draw itself into a
 * different Geometry visitor.
 */
using System;
using System.Threading;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
using System.IO.Compression;
using System.Drawing.Imaging;

namespace Snow
{
    public partial class SnowDraw : UserControl
    {
        /// <summary>
        /// Shared by every instance; Reduction and _Reduction clear its SelectedObject whenever it
        /// is set.
        /// </summary>
        public static PropertyGrid propertyGrid = null;
        /// <summary>
        /// Conversion between screen pixels and model units: panning moves the model by ZoomNum
        /// times the pixel delta, Show sets it to model extent per pixel, and the mouse wheel
        /// multiplies it by 0.67 or 1.5.
        /// </summary>
        public double ZoomNum;
        /// <summary>
        /// Half-size in pixels of the pick square: point picks test a box from pt-6 to pt+6, and
        /// GetCursor draws a square of this same half-size around the cursor center.
        /// </summary>
        public static int SELEBOX = 6;//选择框大小
        /// <summary>
        /// GetCursor multiplies it by 10 to get half the cursor bitmap size, so the value 10 gives
        /// a 200×200 image with its center at (100,100).
        /// </summary>
        public static int CROSSBOX = 10;//十字架大小 
        public static Color CURSORCOLOR = Color.FromArgb(255, 255, 255);//色叉颜色
        public double NearZ;
        public double FarZ;
        /// <summary>
        /// BeginPoint checks this: a DbShirrLine preview supplies its own start point, and
        /// otherwise beginPoint is returned only while some dynamic entity exists. OnMouseMove
        /// redraws while it or DynamicEntityS is set.
        /// </summary>
        public Entity DynamicEntity;
        /// <summary>
        /// Preview copies filled by __MoveEntityFn during move and copy commands; setTool,
        /// _SetTool, Reduction and _Reduction reset it to null.
        /// </summary>
        public System.Collections.Generic.List<Entity> DynamicEntityS;
        /// <summary>
        /// Default state of orthogonal mode in FindPoint; holding Shift inverts it for that call
        /// only.
        /// </summary>
        public bool Orthogonal;
        /// <summary>
        /// Named dimension styles handed to every Geometry visitor; GetDimType falls back to a
        /// fresh DimType for unknown names.
        /// </summary>
        public System.Collections.Generic.Dictionary<string, DimType> DimTypeS;
        /// <summary>
        /// Base point for orthogonal constraint and move previews; _SetBeginPoint sets it, while
        /// setTool, _Reduction and _ClearBeginPoint clear it.
        /// </summary>
        public CatchPoint beginPoint;
        public Action<Geometry> EndDraw;
        public Action<Geometry> StartDraw;
        public string DefaultLayer;
        /// <summary>
        /// The four cursor images are static and built lazily by SetCursor, so all SnowDraw
        /// instances share the same Cursor objects.
        /// </summary>
        unsafe internal static Cursor CrossBoxCursor = null;
        unsafe internal static Cursor BoxCursor = null;
        unsafe internal static Cursor CrossCursor = null;
        unsafe internal static Cursor PickBoxCursor = null;
        /// <summary>
        /// Window device context from GetDC on the control handle, paired with hrenderRC; each GL
        /// call in this class first makes this pair current with wglMakeCurrent.
        /// </summary>
        unsafe internal HDC__* contextDC;//设备指针
        unsafe internal HGLRC__* hrenderRC;
        internal bool _ShowMode;
        internal int[] Viewport;
        /// <summary>
        /// FormPoint applies modelMatrax first and projMatrax second, and treats the product's x
        /// and y as normalized coordinates in -1..1.
        /// </summary>
        internal Matrax3d projMatrax;
        internal Matrax3d modelMatrax;
        /// <summary>
        /// Entities that hit the client rectangle during the last Commit2 pass; selection and
        /// snapping scan only this list, and the rebuild holds it locked while it runs.
        /// </summary>
        internal List<Entity> ShowEntityS;
        /// <summary>
        /// Master document list in drawing order; pick loops run backwards over ShowEntityS, which
        /// keeps this order, so later entries are tested first.
        /// </summary>
        internal List<Entity> EntityS;
        /// <summary>
        /// Grip points of the selected entities as filled by UpdateGrips; setSeleGrip moves the
        /// chosen grip to the end of the list.
        /// </summary>
        internal List<Grip> Grips;
        internal Entity MouseEntity;
        internal Point MousePt;
        internal Grip seleGrip;
        internal System.ComponentModel.Container components;
        /// <summary>
        /// Receives mouse and key events; setTool, setTool2 and _SetTool never leave it null,
        /// because they fall back to a defaultTool instance.
        /// </summary>
        internal ToolBase tool;
        /// <summary>
        /// Holds either the last tool that was not a plain ToolBase (set by setTool) or the last
        /// command name string (set by Command).
        /// </summary>
        internal object ThePreviousTool;
        internal CatchPoint findPoint;
        /// <summary>
        /// Stopped and dropped before selection passes and list rebuilds; OnMouseMove calls
        /// FindPoint_Elapsed directly instead of waiting for a timer tick.
        /// </summary>
        internal System.Timers.Timer FindPointTimer;
        /// <summary>
        /// Thread currently running Commit2; SetShowEntityS_Thread_Stop aborts it before another
        /// pass starts.
        /// </summary>
        internal Thread SetShowEntityS_Thread;
        internal List<Type> RegisterTypeS;
        /// <summary>
        /// Undo and redo stacks of record groups, each capped at 20; CurrentRevoke is the group
        /// being filled between StartRecord and EndRecord.
        /// </summary>
        List<RevokeList> L_RevokeS;
        List<RevokeList> R_RevokeS;
        RevokeList CurrentRevoke;
        Thread Command_Thread;
        /// <summary>
        /// OpenGL display list id for the cached drawing; 0 means no list exists, and Created
        /// deletes the list and resets this to 0.
        /// </summary>
        uint DrawID;
        /// <summary>
        /// Public master switch: snapping runs only while both this and openFindPoint are true.
        /// </summary>
        public bool AllowFindPoint;
        bool openFindPoint; //是否启用捕捉点寻找工能        
        public Type defaultTool;
        /// <summary>
        /// Current selection; the selection methods set isSelected on entities they add here.
        /// </summary>
        public List<Entity> SeleEntityS;
        //---------------------------------
        protected Point MousePt2;
        /// <summary>
        /// Non-null while an in-place text edit is active; mouse, key and window messages are sent
        /// to it first.
        /// </summary>
        public EditTextBox textBox;
        internal bool isAcceptInput;
        /// <summary>
        /// Command-line text typed while isAcceptInput is true; BitmapData holds its image from
        /// Module1.ayq, sized BitmapData_W × BitmapData_H.
        /// </summary>
        internal string CoomString;
        internal unsafe float* BitmapData;
        internal int BitmapData_W;
        internal int BitmapData_H;
        /// <summary>
        /// Second and third cursor label images, set by SetMouseString2 (the snap point name) and
        /// SetMouseString3.
        /// </summary>
        internal unsafe float* BitmapData2;
        internal int BitmapData_W2;
        internal int BitmapData_H2;
        internal unsafe float* BitmapData3;
        internal int BitmapData_W3;
        internal int BitmapData_H3;
        //----------------------------
        public unsafe SnowDraw()
        {
            // Any failure during setup disposes the partly built control and rethrows the
            // exception.
            try
            {
                this._ShowMode = false;
                DrawID = 0;
                InitializeComponent();
                // A static, process-wide switch: commands run on their own threads and Commit2
                // runs on the thread pool, and both touch this control directly.
                Control.CheckForIllegalCrossThreadCalls = false;
                DefaultLayer = "";
                hrenderRC = null;
                DimTypeS = new Dictionary<string, DimType>();
                ShowEntityS = new List<Entity>();
                EntityS = new List<Entity>();
                SeleEntityS = new List<Entity>();
                Grips = new List<Grip>();
                RegisterTypeS = new List<Type>();
                EndDraw = null;
                StartDraw = null;
                seleGrip = null;
                //------坐标系
                ZoomNum = 1.0;
                NearZ = -9000.0;
                FarZ = 9000.0;
                projMatrax = Matrax3d.Matrax;
                modelMatrax = Matrax3d.Matrax;
                // Installing a plain ToolBase first makes its type the defaultTool fallback, used
                // whenever a later tool fails Initialization.
                setTool(new ToolBase());
                defaultTool = tool.GetType();
                //------------
                L_RevokeS = new List<RevokeList>();
                R_RevokeS = new List<RevokeList>();
                CurrentRevoke = null;
                isAcceptInput = false;
                Command_Thread = null;
                AllowFindPoint = true;
                //------------
            }
            catch
            {
                base.Dispose(true);
                throw;
            }
        }
        /// <summary>
        /// A null, empty or unknown name gets a new default DimType on each call; it is not stored
        /// in DimTypeS, so changes made to it are not kept.
        /// </summary>
        public DimType GetDimType(string name)
        {
            DimType tp;
            if (string.IsNullOrEmpty(name) || !DimTypeS.ContainsKey(name))
                tp = new DimType();//默认样式
            else
                tp = DimTypeS[name];
            return tp;
        }
        /// <summary>
        /// Appends to the caller's list: "0" is always appended first, then each non-empty layer of
        /// EntityS that is not already present. Example: with layers "", "A", "0", "A", the entries
        /// "0" and "A" are added once each.
        /// </summary>
        public void GetListAll(List<string> wuliliang)
        {
            Entity en = null;
            wuliliang.Add("0");
            foreach (Entity e in EntityS)
            {
                if (e.Layer != "" && !wuliliang.Contains(e.Layer))
                    wuliliang.Add(e.Layer);
            }
        }
        /// <summary>
        /// Disposes and nulls the crosshair-box, box and crosshair cursors so SetCursor rebuilds
        /// them; PickBoxCursor is not changed here.
        /// </summary>
        unsafe public static void DeleteCursor()
        {
            if (CrossBoxCursor != null)
            {
                CrossBoxCursor.Dispose();
                CrossBoxCursor = null;
            }
            if (BoxCursor != null)
            {
                BoxCursor.Dispose();
                BoxCursor = null;
            }
            if (CrossCursor != null)
            {
                CrossCursor.Dispose();
                CrossCursor = null;
            }
        }
        public void ShowMode(bool v)
        {
            _ShowMode = v;
        }
        /// <summary>
        /// Called from Dispose(true). It hands the three label buffers to Module1.delete and stops
        /// the snap timer. It aborts a running command thread and any list-rebuild thread. When
        /// entities exist, it clears ShowEntityS with the GL context current.
        /// </summary>
        unsafe void ReleaseResources()
        {
            if (BitmapData != null)
                Module1.delete(BitmapData);
            if (BitmapData2 != null)
                Module1.delete(BitmapData2);
            if (BitmapData3 != null)
                Module1.delete(BitmapData3);
            if (FindPointTimer != null)
            {
                FindPointTimer.Stop();
                FindPointTimer = null;
            }
            if (Command_Thread != null)
            {
                Command_Thread.Abort();
                Command_Thread = null;
            }
            if (EntityS.Count > 0)
            {
                Module1.wglMakeCurrent(contextDC, hrenderRC);
                ShowEntityS.Clear();
            }
            if (FindPointTimer != null)
                FindPointTimer.Stop();
            if (SetShowEntityS_Thread != null)
                SetShowEntityS_Thread.Abort();
            if (components != null)
            {
                components.Dispose();
            }
        }
        /// <summary>
        /// Managed cleanup runs only when disposing; the finally makes sure base.Dispose(true) runs
        /// even if a release step throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                try
                {
                    ReleaseResources();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
                base.Dispose(false);
        }
        /// <summary>
        /// Draws only entities whose Visible flag is false and that are not UnknownEntity; Commit2
        /// and the pick loops use the same Visible test. MouseEntity is skipped, and selected
        /// entities are drawn between Module1.bfs and Module1.bfr calls.
        /// </summary>
        internal void DrawEntity(Entity ent, Geometry g)
        {
            if (!ent.Visible && ent.GetType() != typeof(UnknownEntity))
                if (MouseEntity == null || !ent.Equals(MouseEntity))
                {
                    bool sele = ent.isSelected;
                    if (sele == true)
                        Module1.bfs();
                    g.SetColor(ent.color);
                    ent.Draw(g);
                    if (sele == true)
                        Module1.bfr();
                }
        }
        /// <summary>
        /// Proj refreshes the projection synchronously. Then any running rebuild is stopped and a
        /// new Commit2 is queued, so Commit returns before ShowEntityS has been rebuilt.
        /// </summary>
        public void Commit()
        {
            if (ShowEntityS == null)
                return;
            Proj();
            SetShowEntityS_Thread_Stop();
            ThreadPool.QueueUserWorkItem(new WaitCallback(this.Commit2));
        }
        /// <summary>
        /// Called before each rebuild and by RemoveAll, so no stale pass keeps writing ShowEntityS;
        /// any exception raised while stopping is ignored.
        /// </summary>
        internal void SetShowEntityS_Thread_Stop()
        {
            try
            {
                if (FindPointTimer != null)
                {
                    FindPointTimer.Stop();
                    FindPointTimer = null;
                }
                if (SetShowEntityS_Thread != null && SetShowEntityS_Thread.IsAlive)
                {
                    SetShowEntityS_Thread.Abort();
                    SetShowEntityS_Thread = null;
                }
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Pool-thread pass that rebuilds ShowEntityS. Each entity with Visible false that is not
        /// UnknownEntity draws into a GeometryPick spanning the whole client area, and those that
        /// report a hit are kept. The pass runs under a Lock on ShowEntityS, the same list object
        /// the selection methods pass to Monitor.
        /// </summary>
        internal void Commit2(object ob)
        {
            Entity e = null; ;
            int i;
            GeometryPick draw = null;
            // Recorded so that a later Commit or RemoveAll can abort this pass.
            SetShowEntityS_Thread = Thread.CurrentThread;
            using (new Lock(ShowEntityS))
            try
            {
                ShowEntityS.Clear();
                draw = new GeometryPick(DimTypeS, projMatrax, modelMatrax, this.ClientRectangle.Width, this.ClientRectangle.Height, false, new Point(0, 0), new Point(this.ClientRectangle.Width, this.ClientRectangle.Height));
                int n = EntityS.Count;
                for (i = 0; i < n; i++)
                {
                    // If another thread adds or removes entities during the scan, the count
                    // changes and the pass stops early instead of indexing a shifted list.
                    if (n != EntityS.Count)
                        break;
                    e = EntityS[i];
                    if (e.Visible)
                        continue;
                    if (e.GetType() == typeof(UnknownEntity))
                        continue;
                    e.Draw(draw);
                    if (draw.isOK())
                        ShowEntityS.Add(e);
                };
            }
            finally
            {
                SetShowEntityS_Thread = null;
            }
            SetShowEntityS_Thread = null;
            // Runs on the pool thread after the lock is released: the cached drawing is discarded
            // and the view redrawn from the new list.
            Created();
            Draw();
        }
        /// <summary>
        /// Inserts at a given index without adding an undo record, so a replayed record can put an
        /// entity back where it was.
        /// </summary>
        internal void Revoke_AddEntity(Entity e, int i)
        {
            e.setDoc(this);
            EntityS.Insert(i, e);
        }
        /// <summary>
        /// Returns the old index, or a negative value with nothing changed when the entity is
        /// absent. It detaches the entity and discards the display list, and adds no undo record.
        /// </summary>
        internal int Revoke_Remove(Entity e)
        {
            int i = EntityS.IndexOf(e);
            if (i < 0)
                return i;
            e.setDoc(null);
            EntityS.RemoveAt(i);
            this.Created(null);
            return i;
        }
        /// <summary>
        /// Builds a cursor image in CURSORCOLOR. With CROSSBOX 10, i is 100 and the bitmap 200×200;
        /// type 0 draws crosshair and box, 1 the box only, 2 the crosshair only. For -3, i is 50
        /// and neither branch runs.
        /// </summary>
        internal unsafe Cursor GetCursor(int ty)
        {
            int r = CURSORCOLOR.R;
            int g = CURSORCOLOR.G;
            int b = CURSORCOLOR.B;
            int i;
            if (ty == -3) i = 50;
            else i = CROSSBOX * 10;
            Bitmap im1 = new Bitmap(i * 2, i * 2);
            Graphics gp = Graphics.FromImage(im1);
            gp.Clear(Color.FromArgb(0, 0, 0, 0));
            Pen pen = new Pen(Color.FromArgb(r, g, b), 1);
            if (ty != 1 && ty != -3)
            {
                // Horizontal and vertical lines through (i, i) span the whole bitmap.
                gp.DrawLine(pen, 0, i, im1.Width, i);
                gp.DrawLine(pen, i, 0, i, im1.Width);
            }
            if (ty != 2 && ty != -3)
            {
                // All four corners come from two numbers. With i = 100 and SELEBOX 6, ttt[1] is
                // (106, 94), giving corners (94,94), (106,94), (106,106) and (94,106): a 12-pixel
                // square centered on the crosshair.
                Point[] ttt = new Point[4];
                ttt[1] = new Point(i + SELEBOX, i - SELEBOX);
                ttt[0] = new Point(ttt[1].Y, ttt[1].Y);
                ttt[2] = new Point(ttt[1].X, ttt[1].X);
                ttt[3] = new Point(ttt[1].Y, ttt[1].X);
                gp.DrawPolygon(pen, ttt);
            }
            // The Cursor is made from the bitmap's icon handle before the pen, graphics and bitmap
            // are disposed; SetCursor caches the result.
            Cursor ic = new Cursor(im1.GetHicon());
            pen.Dispose();
            gp.Dispose();
            im1.Dispose();
            return ic;
        }
        internal void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // SnowDraw
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "SnowDraw";
            this.Load += new System.EventHandler(this.SnowDraw_Load);
            this.ResumeLayout(false);
        }
        /// <summary>
        /// Runs once the window handle exists. It saves the window's IME context in Module1.vh for
        /// WndProc, clears the three label buffers, creates the GL context and selects the
        /// crosshair-box cursor.
        /// </summary>
        unsafe private void SnowDraw_Load(object sender, EventArgs e)
        {
            Module1.vh = Module1.ImmGetContext(this.Handle.ToInt32());
            CoomString = "";
            BitmapData = (float*)0;
            BitmapData2 = (float*)0;
            BitmapData3 = (float*)0;
            SetWindowPixelFormat();
            Orthogonal = false;
            SetCursor(0);
        }
        /// <summary>
        /// Resets both matrices to identity, takes the window DC and creates the render context
        /// from it through Module1.bfu.
        /// </summary>
        unsafe void SetWindowPixelFormat()
        {
            projMatrax = Matrax3d.Matrax;
            modelMatrax = Matrax3d.Matrax;
            contextDC = Module1.GetDC(this.Handle.ToInt32());
            hrenderRC = Module1.bfu(contextDC);
        }
        /// <summary>
        /// Opens a new undo group. An open group that holds records is pushed to L_RevokeS first;
        /// an empty one is dropped. The new group snapshots modelMatrax and ZoomNum. Past 20 groups
        /// the oldest goes: a push onto 20 gives 21, and index 0 is removed.
        /// </summary>
        public void StartRecord()
        {
            if (CurrentRevoke != null && CurrentRevoke.Count > 0)
                L_RevokeS.Add(CurrentRevoke);
            CurrentRevoke = new RevokeList(modelMatrax, ZoomNum);
            if (L_RevokeS.Count > 20)
                L_RevokeS.RemoveAt(0);
        }
        /// <summary>
        /// Closes the open group and pushes it only if it holds records; AddRecord calls after this
        /// are ignored until the next StartRecord.
        /// </summary>
        public void EndRecord()
        {
            if (CurrentRevoke != null && CurrentRevoke.Count > 0)
                L_RevokeS.Add(CurrentRevoke);
            CurrentRevoke = null;
            if (L_RevokeS != null && L_RevokeS.Count > 20)
                L_RevokeS.RemoveAt(0);
        }
        /// <summary>
        /// Discards every undo and redo group, including the open one.
        /// </summary>
        public void ClearRecord()
        {
            CurrentRevoke = null;
            L_RevokeS.Clear();
            R_RevokeS.Clear();
        }
        /// <summary>
        /// Records are only collected inside a StartRecord/EndRecord pair; outside one they are
        /// dropped without error.
        /// </summary>
        public void AddRecord(Revoke r)
        {
            if (CurrentRevoke == null)
                return;
            CurrentRevoke.Add(r);
        }
        /// <summary>
        /// Undo step. It takes the open group if it has records, else the newest group from
        /// L_RevokeS, and replays it through RevokeList.Pop against this control. The group Pop
        /// returns goes onto R_RevokeS (capped at 20), its stored view is restored, and Reduction
        /// clears selection and tool state. The display list is then discarded, ShowEntityS rebuilt
        /// and the view redrawn, even when there was nothing to undo.
        /// </summary>
        unsafe public void PushRecord()
        {
            RevokeList re = null;
            // The GL context is made current before anything below can reach GL calls through
            // Created.
            Module1.wglMakeCurrent(contextDC, hrenderRC);
            re = null;
            if (CurrentRevoke != null && CurrentRevoke.Count > 0)
            {
                re = CurrentRevoke;
                CurrentRevoke = null;
            }
            else if (L_RevokeS.Count > 0)
            {
                re = L_RevokeS[L_RevokeS.Count - 1];
                L_RevokeS.RemoveAt(L_RevokeS.Count - 1);
            }

            if (re != null && re.Count > 0)
            {
                re = re.Pop(this);
                if (re != null)
                {
                    modelMatrax = re.modelMatrax;
                    ZoomNum = re.ZoomNum;
                    R_RevokeS.Add(re);
                    if (R_RevokeS.Count > 20)
                        R_RevokeS.RemoveAt(0);
                    Reduction();
                }
            }
            Created(null);
            Commit();
            Draw();
        }
        /// <summary>
        /// Redo step, the mirror of PushRecord: the group comes from the open group or R_RevokeS,
        /// and the group Pop returns goes onto L_RevokeS so it can be undone again.
        /// </summary>
        unsafe public void PopRecord()
        {
            RevokeList re = null;
            Module1.wglMakeCurrent(contextDC, hrenderRC);
            re = null;
            if (CurrentRevoke != null && CurrentRevoke.Count > 0)
            {
                re = CurrentRevoke;
                CurrentRevoke = null;
            }
            else if (R_RevokeS.Count > 0)
            {
                re = R_RevokeS[R_RevokeS.Count - 1];
                R_RevokeS.RemoveAt(R_RevokeS.Count - 1);
            }
            if (re != null)
            {
                re = re.Pop(this);
                if (re != null)
                {
                    modelMatrax = re.modelMatrax;
                    ZoomNum = re.ZoomNum;
                    L_RevokeS.Add(re);
                    if (L_RevokeS.Count > 20)
                        L_RevokeS.RemoveAt(0);
                    Reduction();
                }
            }
            Created(null);
            Commit();
            Draw();
        }
        #region -  对外接口函数 -
        /// <summary>
        /// 外部可调用的存储对象
        /// </summary>
        public Editor GetEditor
        {
            // Each read builds a new Editor over this control; Command passes one to each
            // parameterized command thread.
            get { return new Editor(this); }
        }
        /// <summary>
        /// Start point for orthogonal and preview logic. A DbShirrLine preview supplies its own
        /// start; otherwise beginPoint is returned only while DynamicEntity is set, and null when
        /// it is not.
        /// </summary>
        public CatchPoint BeginPoint()
        {
            if (DynamicEntity != null)
            {
                if (DynamicEntity.GetType() == typeof(DbShirrLine))
                {
                    Point3d p = ((DbShirrLine)DynamicEntity).StartPoint();
                    return new CatchPoint(p);
                }
                else
                if (beginPoint != null)
                    return beginPoint;
            }
            return null;
        }
        /// <summary>
        /// Turns snapping on or off and resets its state: the timer is dropped, the cached snap
        /// point cleared and the snap label buffer freed, so no old snap survives a tool change.
        /// </summary>
        unsafe public void OpenFindPoint(bool v)
        {
            openFindPoint = v;
            if (FindPointTimer != null)
            {
                FindPointTimer.Stop();
                FindPointTimer = null;
            }
            findPoint = null;
            if (BitmapData2 != null)
            {
                Module1.free(BitmapData2);
                BitmapData2 = (float*)0;
            }
        }
        /// <summary>
        /// Resolves the cursor position in model space. Orthogonal mode, toggled by Shift, keeps
        /// only the dominant axis of the move from BeginPoint: from (0,0) to (30,10), |10| &lt;
        /// |30|, so Y becomes 0 and the result is (30,0). A cached snap point wins over this when
        /// its screen position is within 10 pixels of the mouse on both axes.
        /// </summary>
        public Point3d FindPoint()
        {
            Point3d p2 = GetPoint(MousePt);
            bool Orth = Orthogonal;
            //正交
            if (Module1.GetAsyncKeyState((int)System.Windows.Forms.Keys.ShiftKey) != 0)
                Orth = !Orth;
            CatchPoint startCatch = BeginPoint();
            // Without a begin point there is nothing to constrain against, so the raw point is
            // kept.
            if (Orth && startCatch != null)
            {
                Point3d bp = startCatch.getPoint();
                Vector3d vr = p2 - bp;
                if (Module1.AbsoluteValue(vr.Y) < Module1.AbsoluteValue(vr.X))
                    p2.Y = bp.Y;
                else p2.X = bp.X;
            }
            if (findPoint != null)
            {
                Point3d pzx = findPoint.getPoint();
                Point p = FormPoint(pzx);
                if (Module1.abs(p.X - MousePt.X) < 10 && Module1.abs(p.Y - MousePt.Y) < 10)
                    return findPoint.getPoint();
            }
            return p2;
        }
        /// <summary>
        /// Refreshes findPoint for the current mouse position. Shown entities are scanned newest
        /// first, each drawn into a 20×20-pixel GeometryPick around the cursor. Only hits are drawn
        /// again into the GeometryCatch, which collects candidate points and returns one. The
        /// chosen point's name becomes the snap label, and any exception leaves findPoint
        /// unchanged. OnMouseMove calls it directly with null arguments.
        /// </summary>
        public void FindPoint_Elapsed(object sender, System.Timers.ElapsedEventArgs em)
        {
            int i;
            Point P2, P1;
            GeometryCatch c2 = null;
            GeometryPick Pick = null;
            using (Lock lok = new Lock(ShowEntityS))
            {
                try
                {
                    P1 = new Point(MousePt.X - 10, MousePt.Y - 10);
                    P2 = new Point(MousePt.X + 10, MousePt.Y + 10);
                    Pick = new GeometryPick(DimTypeS, projMatrax, modelMatrax, this.ClientRectangle.Width, this.ClientRectangle.Height, false, P1, P2);
                    Pick._Purpose = 2;
                    Point3d p1 = GetPoint(MousePt);//FindPointPick 包括x,y,z的坐标系用于寻找捕捉点
                    c2 = new GeometryCatch(DimTypeS, projMatrax, modelMatrax, this.ClientRectangle.Width, this.ClientRectangle.Height, MousePt, p1, BeginPoint());
                    c2._Purpose = 2;
                    for (i = ShowEntityS.Count - 1; i >= 0; i--)
                    {
                        ShowEntityS[i].Draw(Pick);
                        if (Pick.isOK())
                            ShowEntityS[i].Draw(c2);
                    }
                    findPoint = c2.getCatchPoint();//从集合里获取一个点
                    this.SetMouseString2(findPoint == null ? "" : findPoint.name);
                }
                catch
                {
                    return;
                }
            }
        }
        /// <summary>
        /// 设置当前的工具
        /// </summary>
        public void setTool(ToolBase t)
        {
            ToolBase p = null;
            ToolBase y;
            MouseEntity = null;
            SetAcceptInput(false);
            OpenFindPoint(false);
            beginPoint = null;
            DynamicEntityS = null;
            DynamicEntity = null;
            this.SetMouseString2("");
            this.SetMouseString3("");
            SetCursor(0);
            p = tool;
            if (tool != null && tool.GetType() != typeof(ToolBase))
                this.ThePreviousTool = tool;
            if (t != null)
            {
                t.doc = this;
                if (t.Initialization())
                {
                    tool = t;
                    if (p != null)
                        p.LoseFocus();
                    return;
                }
            }
            y = (ToolBase)Activator.CreateInstance(defaultTool, true);
            y.doc = this;
            y.Initialization();
            tool = y;
            if (p != null)
                p.LoseFocus();
        }
        /// <summary>
        /// Same steps as setTool, except that ThePreviousTool is left unchanged.
        /// </summary>
        public void setTool2(ToolBase t)
        {
            ToolBase p = null;
            ToolBase y;
            MouseEntity = null;
            SetAcceptInput(false);
            OpenFindPoint(false);
            beginPoint = null;
            DynamicEntityS = null;
            DynamicEntity = null;
            this.SetMouseString2("");
            this.SetMouseString3("");
            SetCursor(0);

            p = tool;
            if (t != null)
            {
                t.doc = this;
                if (t.Initialization())
                {
                    tool = t;
                    if (p != null)
                        p.LoseFocus();
                    return;
                }
            }
            y = (ToolBase)Activator.CreateInstance(defaultTool, true);
            y.doc = this;
            y.Initialization();
            tool = y;
            if (p != null)
                p.LoseFocus();
        }
        /// <summary>
        /// 坐标转换
        /// </summary>
        public Point FormPoint(Point3d pt)
        {
            Point p;
            Point3d pt2 = modelMatrax * pt;
            Point3d pt1 = projMatrax * pt2;
            pt1.X = pt1.X * this.ClientRectangle.Width;
            pt1.Y = pt1.Y * this.ClientRectangle.Height;
            p = new Point((int)((this.ClientRectangle.Width + pt1.X) * 0.5), (int)((this.ClientRectangle.Height - pt1.Y) * 0.5));
            return p;
        }
        /// <summary>
        /// 获取当前选中的GRIP
        /// </summary>
        /// <returns>null表示无选中</returns>
        public Grip getSeleGrip()
        {
            return seleGrip;
        }
        /// <summary>
        /// Unmarks the old grip and marks the new one, then moves it to the end of Grips. Grips
        /// must not be empty when gp is non-null, because its last element is read.
        /// </summary>
        public void setSeleGrip(Grip gp)
        {
            if (seleGrip != null)
                seleGrip.isSele = false;
            seleGrip = gp;
            if (seleGrip != null)
            {
                seleGrip.isSele = true;
                if (!seleGrip.Equals(Grips[Grips.Count - 1]))
                {
                    Grips.Remove(seleGrip);
                    Grips.Add(seleGrip);
                }
            }
        }
        /// <summary>
        /// 通知当前几何数据发生变化或新增段划
        /// </summary>
        unsafe public void Created(Entity ent)
        {
            if (DrawID == 0)
                return;
            Module1.wglMakeCurrent(contextDC, hrenderRC);
            Module1.glDeleteLists(DrawID, 1);
            DrawID = 0;
            if (ent != null)
                ent.CreatedEvent();
        }
        /// <summary>
        /// Full reset to the idle state: the default tool is installed through _SetTool, selection
        /// and grips are emptied, and previews and snapping are cleared. Any text edit ends, and
        /// all label buffers are freed. Entities and undo history are not touched.
        /// </summary>
        unsafe public void Reduction()
        {
            Entity p = null;
            MouseEntity = null;
            if (propertyGrid != null)
                SnowDraw.propertyGrid.SelectedObject = null;
            SetCursor(0);
            SnowDraw._SetTool(this, null);
            DynamicEntity = null;
            foreach (Entity e in SeleEntityS)
            {
                e.isSelected = false;
            }
            this.SeleEntityS.Clear();
            this.Grips.Clear();
            DynamicEntity = null;
            this.DynamicEntityS = null;
            this.seleGrip = null;
            if (this.FindPointTimer != null)
            {
                FindPointTimer.Stop();
                FindPointTimer = null;
                findPoint = null;
            }
            if (textBox != null)
            {
                // Setting Visible to false makes the edited entity drawable again under this
                // class's rule, and Created drops the stale display list.
                textBox.entity.Visible = false;
                Created(null);
                textBox = null;
            }
            if (BitmapData != null)
            {
                Module1.free(BitmapData);
                CoomString = "";
                BitmapData = (float*)0;
            }
            if (BitmapData2 != null)
            {
                Module1.free(BitmapData2);
                BitmapData2 = (float*)0;
            }
            if (BitmapData3 != null)
            {
                Module1.free(BitmapData3);
                BitmapData3 = (float*)0;
            }
            Draw();
        }
        public void FreeKernel()
        {
        }
        /// <summary>
        /// 新增实体
        /// </summary>
        public void AddEntity(Entity e)
        {
            e.setDoc(this);
            this.EntityS.Add(e);
            this.Created(e);
            this.AddRecord(new RevokeAdd(e));
        }
        /// <summary>
        /// 新增多个实体
        /// </summary>
        public void AddEntityS(IList<Entity> es)
        {
            Entity e = null;
            foreach (Entity p in es)
            {
                e = p;
                e.setDoc(this);
                this.EntityS.Add(e);
                this.Created(e);
                AddRecord(new RevokeAdd(e));
            }
        }
        /// <summary>
        /// 设置所有实体集
        /// </summary>
        public void SetEntityS(List<Entity> es)
        {
            Entity p = null;
            this.Created(null);
            this.ShowEntityS.Clear();
            this.EntityS = es;
            foreach (Entity e in EntityS)
                e.setDoc(this);
            this.Commit();
        }
        /// <summary>
        /// 移除一组实体
        /// </summary>
        public void Remove(IList<Entity> es)
        {
            int i;
            Entity e = null; ;
            if (es != null && es.Count > 0)
                foreach (Entity e1 in es)
                {
                    e = e1;
                    int index = this.EntityS.IndexOf(e);
                    this.EntityS.Remove(e);
                    this.SeleEntityS.Remove(e);
                    e.isSelected = false;
                    // After RemoveAt the next grip slides into slot i, so i steps back to test
                    // that slot again.
                    for (i = 0; i < Grips.Count; i++)
                        if (Grips[i].entity.Equals(e))
                        {
                            int p = i;
                            i--;
                            Grips.RemoveAt(p);
                        }
                    this.AddRecord(new RevokeRemove(e, index));
                }
            Created(null);
            this.Commit();
        }
        /// <summary>
        /// 移除当前实体
        /// </summary>
        public void Remove(Entity e)
        {
            int index;
            int i;
            index = this.EntityS.IndexOf(e);
            if (index < 0)
                return;
            this.EntityS.RemoveAt(index);
            this.SeleEntityS.Remove(e);
            e.isSelected = false;
            for (i = 0; i < Grips.Count; i++)
                if (Grips[i].entity.Equals(e))
                {
                    int p = i;
                    Grips.RemoveAt(p);
                    i--;
                }
            this.AddRecord(new RevokeRemove(e, index));
            Created(null);
        }
        /// <summary>
        /// 移除符合指定条件的实体
        /// </summary>
        public void RemoveAll(Func<Entity, bool> F)
        {
            int i;
            // The rebuild thread reads EntityS, so it is stopped before the list changes.
            SetShowEntityS_Thread_Stop();
            if (F == null)
            {
                EntityS.Clear();
                Created(null);
                this.Commit();
                return;
            }
            for (i = EntityS.Count - 1; i >= 0; i--)
                if (F(EntityS[i]) == true)
                {
                    SeleEntityS.Remove(EntityS[i]);
                    EntityS[i].isSelected = false;
                    for (int j = Grips.Count - 1; j >= 0; j--)
                        if (Grips[j].entity.Equals(EntityS[i]))
                            Grips.RemoveAt(j);
                    EntityS[i].setDoc(null);
                    if (CurrentRevoke != null)
                        this.AddRecord(new RevokeRemove(EntityS[i], i));
                    EntityS.RemoveAt(i);
                }
            // Cleared at once so selection cannot see removed entities before the queued rebuild
            // finishes.
            ShowEntityS.Clear();
            Created(null);
            this.Commit();
        }
        /// <summary>
        /// Only discards the cached display list.
        /// </summary>
        public void RemoveID()
        {
            Created(null);
        }
        /// <summary>
        /// 转换为List<Entity>对象
        /// </summary>
        /// <returns></returns>
        public List<Entity> ToList()
        {
            List<Entity> g = null;
            g = new List<Entity>();
            g.AddRange(this.EntityS);
            return g;
        }
        /// <summary>
        /// 查询
        /// </summary>
        /// <param name="F"></param>
        /// <returns></returns>
        public List<Entity> Where(Func<Entity, bool> F)
        {
            Entity e = null;
            List<Entity> g = null;
            g = new List<Entity>();
            foreach (Entity e1 in EntityS)
            {
                e = e1;
                if (F(e) == true)
                    g.Add(e);
            }
            return g;
        }
        /// <summary>
        /// 迭代
        /// </summary>
        /// <param name="F"></param>
        public void ForEach(Action<Entity> F)
        {
            Entity e = null;
            foreach (Entity e1 in EntityS)
            {
                e = e1;
                F(e);
            }
        }
        /// <summary>
        /// 分解共体
        /// </summary>
        public List<Entity> ExplodeEntity(Entity e)
        {
            ExplodeGeometry pt = null;
            pt = new ExplodeGeometry(DimTypeS);
            e.Draw(pt);
            return pt.EntityS;
        }
        /// <summary>
        /// 获取绘图总数量
        /// </summary>
        /// <returns></returns>
        public int Count()
        {
            return EntityS.Count;
        }
        /// <summary>
        /// 将实体对象序列化写入数据文件
        /// </summary>
        /// <param name="f"></param>
        public void WriteFile(SnowFile f)
        {
            SnowFile mm;
            List<string> s = null;
            mm = null;
            Entity e = null;
            string s2 = null;
            s = new List<string>();
            mm = new SnowFile();
            foreach (Entity e1 in EntityS)
            {
                e = e1;
                // Module1.ayn returns the table index for this entity and works on the list s,
                // which is later written out as the table.
                int ii = Module1.ayn(s, e);
                mm.WriteInt32(ii);
                e.WriteFiele(mm);
            }
            mm.Position = 0;
            f.WriteInt32(s.Count);
            foreach (string s1 in s)
            {
                s2 = s1;
                f.WriteString(s2);
            }
            f.WriteInt32(EntityS.Count);
            mm.WriteTo(f);
            mm.Close();
            (mm as IDisposable)?.Dispose();
        }
        /// <summary>
        /// 将数据文件中的内容反序列化为实体对象 
        /// </summary>
        /// <param name="f"></param>
        public void ReadFile(SnowFile f)
        {
            Type ty;
            string s;
            Entity e;
            int n, nn;
            int num;
            object a;
            Type ty2;
            List<string> ss = null;
            s = null;
            ty = null;
            ty2 = null;
            a = null;
            e = null;
            ss = new List<string>();
            num = f.ReadInt32();
            for (nn = 0; nn < num; nn++)
            {
                s = f.ReadString();
                ss.Add(s);
            }
            num = f.ReadInt32();
            for (n = 0; n < num; n++)
            {
                int index = f.ReadInt32();
                // An index outside the table throws ArgumentOutOfRangeException and ends the read;
                // entities read before it stay in EntityS.
                s = ss[index];
                ty = Type.GetType(s, false, true);
                if (ty == null)
                    foreach (Type ty1 in RegisterTypeS)
                    {
                        ty2 = ty1;
                        if (ty2.FullName == s)
                        {
                            ty = ty2;
                            break;
                        }
                    }
                if (ty != null && !typeof(Entity).IsAssignableFrom(ty))
                    throw new InvalidCastException();
                if (ty != null)
                {
                    a = Activator.CreateInstance(ty, true);
                    if (a != null)
                    {
                        e = (Entity)a;
                        e.ReadFiele(f);
                        e.setDoc(this);
                        this.EntityS.Add(e);
                    }
                }
                // Entities are stored back to back with no length, so an unknown one cannot be
                // skipped: every later entity would be read from the wrong place.
                else
                    throw new TypeLoadException(s);
            }
            // A single rebuild is queued once every entity is in.
            Commit();
        }
        /// <summary>
        /// 注册类型
        /// </summary>
        public void RegisterType(Type ty)
        {
            int i;
            Type ty2 = null;
            i = 0;
            foreach (Type ty1 in RegisterTypeS)
            {
                ty2 = ty1;
                if (ty2 == ty)
                    break;
                i++;
            }
            if (i == RegisterTypeS.Count)
                RegisterTypeS.Add(ty);
        }
        /// <summary>
        /// 移除选择集的一个实体
        /// </summary>
        /// <param name="a"></param>
        public void ClearSeleEntityS(Entity a)
        {
            int i;
            seleGrip = null;
            a.isSelected = false;
            SeleEntityS.Remove(a);
            for (i = 0; i < Grips.Count; i++)
            {
                if (a.Equals(Grips[i].entity))
                {
                    int p = i;
                    Grips.RemoveAt(p);
                    i--;
                }
            }
        }
        /// <summary>
        /// Clears the grips and every selection flag, then empties the selection list.
        /// </summary>
        public void ClearSeleEntityS()
        {
            Entity e = null;
            Grips.Clear();
            seleGrip = null;
            foreach (Entity e1 in SeleEntityS)
            {
                e = e1;
                e.isSelected = false;
            }
            SeleEntityS.Clear();
        }
        /// <summary>
        /// 选择实体
        /// </summary>
        /// <param name="filter"></param>
        /// <returns></returns>
        public List<Entity> SeleEntity(Func<Entity, bool> filter)
        {
            Entity e = null;
            List<Entity> l = null;
            int i;
            if (this.FindPointTimer != null)
            {
                FindPointTimer.Stop();
                FindPointTimer = null;
            }
            l = new List<Entity>();
            Monitor.Enter(ShowEntityS);
            for (i = ShowEntityS.Count - 1; i >= 0; i--)
            {
                e = ShowEntityS[i];
                if (e.Visible || e.isSelected)
                    continue;
                if (filter == null || filter(e))
                    l.Add(e);
            }
            Monitor.Exit(ShowEntityS);
            return l;
        }
        /// <summary>
        /// 用框选的方法选择实体,返回是否选中实体
        /// </summary>
        /// <param name="spt"></param>
        /// <param name="ept"></param>
        /// <param name="filter"></param>
        public bool SeleEntity(Point3d spt, Point3d ept, bool isL, Func<Entity, bool> filter)
        {
            Entity e = null;
            bool c = false;
            int i, xx1, xx2, yy1, yy2;
            if (this.FindPointTimer != null)
            {
                FindPointTimer.Stop();
                FindPointTimer = null;
            }
            Point p1 = FormPoint(spt);
            Point p2 = FormPoint(ept);
            if (p1.Y < p2.Y)
                yy1 = p1.Y;
            else yy1 = p2.Y;
            if (p1.X < p2.X)
                xx1 = p1.X;
            else xx1 = p2.X;
            Point sp = new Point(xx1, yy1);
            if (p1.Y > p2.Y)
                yy2 = p1.Y;
            else yy2 = p2.Y;
            if (p1.X > p2.X)
                xx2 = p1.X;
            else xx2 = p2.X;
            Point ep = new Point(xx2, yy2);
            GeometryPick pick = new GeometryPick(DimTypeS, projMatrax, modelMatrax, this.ClientRectangle.Width, this.ClientRectangle.Height, isL, sp, ep);
            Monitor.Enter(ShowEntityS);
            for (i = ShowEntityS.Count - 1; i >= 0; i--)
            {
                e = ShowEntityS[i];
                if (e.Visible || e.isSelected)
                    continue;
                e.Draw(pick);
                if (pick.isOK())
                {
                    if (filter == null || filter(e))
                    {
                        this.SeleEntityS.Add(e);
                        e.isSelected = true;
                        c = true;
                    }
                }
            }
            Monitor.Exit(ShowEntityS);
            return c;
        }
        /// <summary>
        /// Click selection in a 12×12-pixel box around pt, newest entity first. Shift-clicking an
        /// already selected entity deselects it, refreshes grips if any exist and returns 0. A
        /// selected entity hit without Shift is passed over, so the click can reach one beneath it.
        /// The first unselected hit that passes filter is selected and 1 returned; otherwise -1.
        /// </summary>
        public unsafe int SeleEntity(Point pt, Func<Entity, bool> filter)
        {
            int i;
            Lock lok = null;
            int ret = -1;
            GeometryPick pick = null;
            if (FindPointTimer != null)
            {
                FindPointTimer.Stop();
                FindPointTimer = null;
            }
            Point p1 = new Point(pt.X - SELEBOX, pt.Y - SELEBOX);
            Point p2 = new Point(pt.X + SELEBOX, pt.Y + SELEBOX);
            pick = new GeometryPick(DimTypeS, projMatrax, modelMatrax, this.ClientRectangle.Width, this.ClientRectangle.Height, false, p1, p2);
            lok = new Lock(ShowEntityS);
            bool c;
            try
            {
                for (i = ShowEntityS.Count - 1; i >= 0; i--)
                {
                    if (ShowEntityS[i].Visible)
                        continue;
                    ShowEntityS[i].Draw(pick);
                    c = pick.isOK();
                    if (ShowEntityS[i].isSelected == true)
                    {
                        if (Module1.GetAsyncKeyState((int)System.Windows.Forms.Keys.ShiftKey) != 0 && c == true)
                        {
                            ShowEntityS[i].isSelected = false;
                            SeleEntityS.Remove(ShowEntityS[i]);
                            if (Grips.Count > 0) 
                                UpdateGrips();
                            return 0;
                        }
                        continue;
                    }
                    if (c == true)
                    {
                        if (filter == null || filter(ShowEntityS[i]) == true)
                        {
                            ret = 1;
                            SeleEntityS.Add(ShowEntityS[i]);
                            ShowEntityS[i].isSelected = true;
                            return ret;
                        }
                        continue;
                    }
                }
            }
            finally
            {
                lok.Dispose();
            }
            return ret;
        }
        /// <summary>
        /// Runs the same 12-pixel hit test as SeleEntity and stops at the first hit that passes
        /// filter; the selection is left unchanged.
        /// </summary>
        public unsafe void SeleEntityFun(Point pt, Func<Entity, bool> filter)
        {
            int i;
            Entity e = null;
            GeometryPick pick = null;
            if (FindPointTimer != null)
            {
                FindPointTimer.Stop();
                FindPointTimer = null;
            }
            Point p1 = new Point(pt.X - SELEBOX, pt.Y - SELEBOX);
            Point p2 = new Point(pt.X + SELEBOX, pt.Y + SELEBOX);
            pick = new GeometryPick(DimTypeS, projMatrax, modelMatrax, this.ClientRectangle.Width, this.ClientRectangle.Height, false, p1, p2);
            Monitor.Enter(ShowEntityS);
            for (i = ShowEntityS.Count - 1; i >= 0; i--)
            {
                e = ShowEntityS[i];
                if (e.Visible)
                    continue;
                e.Draw(pick);
                if (pick.isOK() == true && (filter == null || filter(e) == true))
                    break;
                continue;
            }
            Monitor.Exit(ShowEntityS);
        }
        /// <summary>
        /// 列出指定的实体集
        /// </summary>
        public List<Entity> SeleEntity2(Point3d spt, Point3d ept, bool isL, Func<Entity, bool> filter)
        {
            Entity e = null;
            List<Entity> l = null;
            GeometryPick pick = null;
            int i, xx1, xx2, yy1, yy2;
            Point p1 = FormPoint(spt);
            Point p2 = FormPoint(ept);
            if (p1.Y < p2.Y)
                yy1 = p1.Y;
            else yy1 = p2.Y;
            if (p1.X < p2.X)
                xx1 = p1.X;
            else xx1 = p2.X;
            Point sp = new Point(xx1, yy1);
            if (p1.Y > p2.Y)
                yy2 = p1.Y;
            else yy2 = p2.Y;
            if (p1.X > p2.X)
                xx2 = p1.X;
            else xx2 = p2.X;
            Point ep = new Point(xx2, yy2);
            l = new List<Entity>();
            pick = new GeometryPick(DimTypeS, projMatrax, modelMatrax, this.ClientRectangle.Width, this.ClientRectangle.Height, isL, sp, ep);
            Monitor.Enter(EntityS);
            for (i = EntityS.Count - 1; i >= 0; i--)
            {
                e = EntityS[i];
                if (e.Visible || e.isSelected || e.GetType() == typeof(UnknownEntity))
                    continue;
                if (filter != null && filter(e) == false)
                    continue;
             
                e.Draw(pick);
                if (pick.isOK())
                    l.Add(e);
            }
            Monitor.Exit(EntityS);
            return l;
        }
        /// <summary>
        /// 获取与实体相关的交点数据
        /// </summary>
        public void UpdateGrips()
        {
            Entity e = null;
            Grips.Clear();
            seleGrip = null;
            foreach (Entity e1 in SeleEntityS)
            {
                e = e1;
                e.GetGripPoints(Grips);
            }
        }
        /// <summary>
        /// 在指定的范围内缩放
        /// </summary>
        public void Show(Point3d sp, Point3d ep)
        {
            double x1, x2, y1, y2, z1, z2;
            double w;
            Matrax3d mm;
            if (sp.X < ep.X)
                x1 = sp.X;
            else x1 = ep.X;
            if (sp.X > ep.X)
                x2 = sp.X;
            else x2 = ep.X;
            if (sp.Y < ep.Y)
                y1 = sp.Y;
            else y1 = ep.Y;
            if (sp.Y > ep.Y)
                y2 = sp.Y;
            else y2 = ep.Y;
            if (sp.Z < ep.Z)
                z1 = sp.Z;
            else z1 = ep.Z;
            if (sp.Z > ep.Z)
                z2 = sp.Z;
            else z2 = ep.Z;
            double w2 = (x2 - x1 + 100) / this.ClientRectangle.Width;
            double e = (y2 - y1 + 100) / (this.ClientRectangle.Height);
            if (w2 > e)
                w = w2;
            else w = e;
            ZoomNum = w;
            // The translation sits in the fourth column; any earlier pan or rotation held in
            // modelMatrax is replaced.
            mm = new Matrax3d(1.0, 0, 0, -x1 - (x2 - x1) * 0.5, 0, 1.0, 0, -y1 - (y2 - y1) * 0.5, 0, 0, 1.0, 0, 0, 0, 0, 1);
            modelMatrax = mm;
            Draw();
        }
        /// <summary>
        /// 在全部范围内缩放
        /// </summary>
        public void ShowAll()
        {
            if (EntityS.Count == 0)
                return;
            Entity e = null;
            GeometryRegion pt = new GeometryRegion(DimTypeS);
            foreach (Entity e1 in EntityS)
            {
                e = e1;
                if (e.GetType() == typeof(UnknownEntity))
                    continue;
                e.Draw(pt);
            }
            var p2 = new Point3d(pt.X2, pt.Y2, pt.Z2);
            var p1 = new Point3d(pt.X1, pt.Y1, pt.Z1);
            Show(p1, p2);
            Commit();
        }
        /// <summary>
        /// 获取实体的包围盒
        /// </summary>
        /// <param name="e"></param>
        /// <param name="minPoint"></param>
        /// <param name="maxPoint"></param>
        public void GetBoundingBox(Entity e, ref Point3d minPoint, ref Point3d maxPoint)
        {
            GeometryRegion pt = null;
            pt = new GeometryRegion(DimTypeS);
            e.Draw(pt);
            Point3d e1 = new Point3d(pt.X1, pt.Y1, pt.Z1);
            minPoint = e1;
            Point3d e2 = new Point3d(pt.X2, pt.Y2, pt.Z2);
            maxPoint = e2;
        }
        /// <summary>
        /// 获取指定实体集的包围盒
        /// </summary>
        public void GetBoundingBoxAll(ref Point3d minPoint, ref Point3d maxPoint)
        {
            Entity e = null;
            GeometryRegion pt = null;
            if (EntityS.Count == 0)
                return;
            pt = new GeometryRegion(DimTypeS);
            foreach (Entity e1 in EntityS)
            {
                e = e1;
                if (e.GetType() == typeof(UnknownEntity))
                    continue;
                e.Draw(pt);
            }
            Point3d p1 = new Point3d(pt.X1, pt.Y1, pt.Z1);
            minPoint = p1;
            Point3d p2 = new Point3d(pt.X2, pt.Y2, pt.Z2);
            maxPoint = p2;
        }
        /// <summary>
        /// The callback receives the GeometryName set up for a 12-pixel box around pt and is
        /// expected to draw into it. Returns the collected data, or null when nothing was
        /// collected.
        /// </summary>
        public List<object> PickName(Point pt, Action<Geometry> filter)
        {
            Point p1 = new Point(pt.X - SELEBOX, pt.Y - SELEBOX);
            Point p2 = new Point(pt.X + SELEBOX, pt.Y + SELEBOX);
            GeometryName a = null;
            a = new GeometryName(DimTypeS, projMatrax, modelMatrax, this.ClientRectangle.Width, this.ClientRectangle.Height, false, p1, p2);
            filter(a);
            if (a.DataList.Count > 0)
                return a.DataList;
            else return null;
        }
        /// <summary>
        /// Same as the callback overload, except that the single entity draws itself into the
        /// collector.
        /// </summary>
        public List<object> PickName(Entity e, Point pt)
        {
            GeometryName a = null;
            Point p1 = new Point(pt.X - SELEBOX, pt.Y - SELEBOX);
            Point p2 = new Point(pt.X + SELEBOX, pt.Y + SELEBOX);
            a = new GeometryName(DimTypeS, projMatrax, modelMatrax, this.ClientRectangle.Width, this.ClientRectangle.Height, false, p1, p2);
            e.Draw(a);
            if (a.DataList.Count > 0)
                return a.DataList;
            else return null;
        }
        /// <summary>
        /// 获取指定实体序列的包围盒
        /// </summary>
        /// <param name="es"></param>
        /// <param name="minPoint"></param>
        /// <param name="maxPoint"></param>
        public static void GetListBoundingBox(List<Entity> es, ref Point3d minPoint, ref Point3d maxPoint)
        {
            Entity e = null;
            GeometryRegion pt = null;
            if (es.Count == 0)
                return;
            pt = new GeometryRegion(null);
            foreach (Entity e1 in es)
            {
                e = e1;
                if (e.GetType() == typeof(UnknownEntity))
                    continue;
                e.Draw(pt);
            }
            Point3d p1 = new Point3d(pt.X1, pt.Y1, pt.Z1);
            minPoint = p1;
            Point3d p2 = new Point3d(pt.X2, pt.Y2, pt.Z2);
            maxPoint = p2;
        }
        /// <summary>
        /// 指定的实体与无限宽的线交点对象
        /// </summary>
        public List<Point2d> Intersect(IList<Entity> es, Line2d lx)
        {
            IEnumerator<Entity> e1;
            Entity e = null;
            IntersectGeometry pt = null;
            e = null;
            pt = new IntersectGeometry(DimTypeS, lx);
            e1 = es.GetEnumerator();
            try
            {
                while (e1.MoveNext())
                {
                    e = e1.Current;
                    if (e.GetType() == typeof(UnknownEntity))
                        continue;
                    e.Draw(pt);
                }
            }
            finally
            {
                e1.Dispose();
            }
            return pt.PointS;
        }
        /// <summary>
        /// 图型打印
        /// </summary>
        public void PrintingEntity(System.Drawing.Graphics g, List<Entity> es, Point2d minPt, Point2d maxPt, Rectangle size, bool zoom, int ColorMode, float LineW, float textLineW)
        {
            double width, height;
            double width2, height2;
            Entity e;
            double zoom2;
            PrintingGeometry p = null;
            e = null;
            width2 = maxPt.X - minPt.X;  //CAD图形宽度       
            height2 = maxPt.Y - minPt.Y; //CAD图形高度
            width = size.Width / width2;
            height = size.Height / height2;
            if (zoom)
            {
                g.IntersectClip(size);
                g.TranslateTransform(size.X, size.Y);
            }
            else
            {
                if (width < height)
                    zoom2 = width;
                else zoom2 = height;
                width2 = width2 * zoom2;
                height2 = height2 * zoom2;
                int left = size.X + (int)((size.Width - width2) * 0.5);
                int top = size.Y + (int)((size.Height - height2) * 0.5);
                var rt = new Rectangle(left, top, (int)width2, (int)height2);
                g.IntersectClip(rt);
                g.TranslateTransform(left, top);
                height = zoom2;
                width = height;
            }
            var scale = new Point2d(width, height);
            p = new PrintingGeometry(g, minPt, maxPt, scale, ColorMode, LineW, textLineW, DimTypeS);
            if (es == null)
                es = EntityS;
            foreach (Entity e1 in es)
            {
                e = e1;
                if (e.GetType() == typeof(UnknownEntity))
                    continue;
                p.SetColor(e.color);
                e.Draw(p);
            }
        }
        /// <summary>
        /// 设置光标
        /// </summary>
        unsafe public void SetCursor(int n)
        {
            if (n == -2)//设置最近的光标类型
            {
                SetCursor(Module1.vj);
                return;
            }
            if (n != -3)
                Module1.vj = n;
            if (n == -1)
                this.Cursor = Cursors.Default;
            else
                if (n == 0)
                {
                    if (CrossBoxCursor == null) CrossBoxCursor = GetCursor(0);
                    this.Cursor = CrossBoxCursor;
                }
                else
                    if (n == 1)
                    {
                        if (BoxCursor == null) BoxCursor = GetCursor(1);
                        this.Cursor = BoxCursor;
                    }
                    else
                        if (n == 2)
                        {
                            if (CrossCursor == null) CrossCursor = GetCursor(2);
                            this.Cursor = CrossCursor;
                        }
                        else
                            if (n == -3)
                            {
                                if (PickBoxCursor == null) PickBoxCursor = GetCursor(-3);
                                Cursor = PickBoxCursor;
                            }
        }
        #endregion
        #region - 鼠标事件 -
        /// <summary>
        /// Renders through Draw before base painting raises the Paint event.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            Draw();
            base.OnPaint(e);
        }
        /// <summary>
        /// Records the click position and the pan anchor first. A right click sends Coomad(4) to
        /// the tool, and if command-line text is pending, submits it and stops there. A left click
        /// goes to the text box when one is open, otherwise to the tool.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            Point3d p1;
            RevokeModify re = null;
            Point ppp, pp, ms;
            MousePt = e.Location;
            ms = e.Location;
            MousePt2 = ms;
            if (e.Button == MouseButtons.Right)
            {
                if (tool != null)
                    tool.Coomad(4);
                if (CoomString != null && CoomString != "" && tool != null)
                {
                    tool.InputString(CoomString);
                    SetMouseString("", 0);
                    return;
                }
            }
            if (e.Button == MouseButtons.Left)
            {
                if (textBox != null)
                {
                    p1 = GetPoint(MousePt);
                    // A click inside the box goes to the editor; a click outside ends the edit.
                    if (textBox.Find(p1) == true)
                    {
                        textBox.LMouseDown(p1);
                    }
                    else
                    {
                        // Ending the edit: a RevokeModify is created in a new record group but
                        // added only if the text changed. Then the entity is shown again, the
                        // display list discarded, the visible list rebuilt and the text tool
                        // installed.
                        StartRecord();
                        re = new RevokeModify(textBox.entity);
                        var isc = textBox.isChange();
                        if (isc == true)
                            AddRecord(re);
                        textBox.entity.Visible = false;
                        Created(null);
                        Commit();
                        textBox = null;
                        setTool(new TooL_EditText());
                    }
                }
                else
                    if (tool != null)
                    {
                        ppp = e.Location;
                        tool.LMouseDown(ppp);
                    }
                Draw();
            }
            else if (e.Button == MouseButtons.Right)
            {
                if (textBox == null)
                    if (tool != null)
                    {
                        pp = e.Location;
                        tool.RMouseDown(pp);
                    }
            }
        }
        protected override void OnMouseUp(MouseEventArgs e)
        {
            Point pt;
            if (tool != null)
            {
                pt = e.Location;
                tool.MouseUp(e.Button, pt);
            }
            base.OnMouseUp(e);
        }
        /// <summary>
        /// 当鼠标移动时
        /// </summary>
        unsafe protected override void OnMouseMove(MouseEventArgs e)
        {
            int xxc, xxd;
            Point pt;
            Point3d p;
            MousePt = e.Location;
            if (textBox != null && e.Button == MouseButtons.Left)
            {
                p = GetPoint(MousePt);
                textBox.MouseMove(p);
                Draw();
            }
            else
            {
                #region -捕捉最近点-
                if (e.Button == MouseButtons.None && openFindPoint && AllowFindPoint)
                {
                    FindPoint_Elapsed(null, null);
                    Draw();
                }
                #endregion
                #region - 平移激活 -
                else if (e.Button == MouseButtons.Middle)
                {
                    // Screen y grows downward while the view's y grows upward, hence the reversed
                    // subtraction. From (100,100) to (110,95), xxd is 10 and xxc is 5, and the
                    // model moves by 10 and 5 times ZoomNum.
                    xxd = e.X - MousePt2.X;
                    xxc = MousePt2.Y - e.Y;
                    // Moves under 3 pixels on both axes are ignored without moving the anchor, so
                    // slow drags add up until they pass the threshold; this early return also
                    // skips tool.MouseMove.
                    if (Module1.abs(xxd) < 3 && Module1.abs(xxc) < 3)//可能为点击
                        return;
                    MousePt2 = e.Location;
                    modelMatrax.Move(ZoomNum * xxd, ZoomNum * xxc, 0);
                    Draw();
                    Commit();
                }
                #endregion
                if (tool != null)      //只要当前工具不为空
                {
                    pt = e.Location;
                    tool.MouseMove(pt);

                }
                if (DynamicEntity != null || DynamicEntityS != null || BitmapData != null || BitmapData2 != null || BitmapData3 != null || (openFindPoint && AllowFindPoint))
                {
                    Draw();
                }
                base.OnMouseMove(e);
            }
        }
        /// <summary>
        /// Zooms around the cursor; u1 and u2 are the cursor's offset from the view center in model
        /// units. Zooming in multiplies ZoomNum by 0.67 and moves the model by -0.33 of that
        /// offset; zooming out uses 1.5 and +0.5. With ZoomNum 1 and the cursor 100 pixels right of
        /// center, zooming in moves by -33, leaving 67 units at 0.67 units per pixel, still 100
        /// pixels.
        /// </summary>
        protected override void OnMouseWheel(MouseEventArgs e)
        {
            double u1, u2, w1, w2, ss;
            w1 = this.ClientRectangle.Width;
            w2 = this.ClientRectangle.Height;
            u1 = ZoomNum * (e.X - w1 * 0.5);
            u2 = ZoomNum * (w2 * 0.5 - e.Y);
            ss = 0;
            if (e.Delta > 0)
            {
                ZoomNum = ZoomNum * 0.67;
                ss = -0.33;
            }
            else
            if (e.Delta < 0)
            {
                ZoomNum = ZoomNum * 1.5;
                ss = 0.5;
            }
            modelMatrax.Move(u1 * ss, u2 * ss, 0);
            Draw();
            Commit();
            base.OnMouseWheel(e);
        }
        /// <summary>
        /// Deletes the display list with the GL context current, and resets the id.
        /// </summary>
        unsafe protected virtual void OnClosed(EventArgs e)
        {
            if (DrawID != 0)
            {
                Module1.wglMakeCurrent(contextDC, hrenderRC);
                Module1.glDeleteLists(DrawID, 1);
                DrawID = 0;
            }
        }
        protected override void OnMouseEnter(EventArgs e)
        {
            // Takes focus on hover, so OnKeyDown receives keys without a prior click.
            this.Focus();
            base.OnMouseEnter(e);
        }
        /// <summary>
        /// Delete, with a selection and no text edit or chosen grip, starts the "deleteentity"
        /// command, but only while the default tool is active. Escape sends Coomad(0) to the tool,
        /// then fully resets. Other keys go to the text box (Ctrl+C, V and X become codes 1, 2 and
        /// 3) or, while input is accepted, build the command line: Enter submits and Backspace
        /// deletes.
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            bool flax;
            string str = null;
            Entity eeq = null;
            if (e.KeyData == Keys.Delete && this.textBox == null && this.seleGrip == null && this.SeleEntityS.Count > 0)
            {
                flax = false;
                foreach (Entity eeq1 in SeleEntityS)
                {
                    eeq = eeq1;
                    if (eeq.isSelected)
                    {
                        flax = true;
                        break;
                    }
                }
                if (flax && tool.GetType() == defaultTool)
                    Command("deleteentity");
            }
            else
                if (e.KeyData == Keys.Escape)
                {
                    if (tool != null)
                        tool.Coomad(0);
                    this.Reduction();
                }
                else
                {
                    if (textBox != null)
                    {
                        if (e.Control && e.KeyCode == Keys.C)
                        {
                            textBox.KeyDown(1);
                            return;
                        }
                        if (e.Control && e.KeyCode == Keys.V)
                        {
                            textBox.KeyDown(2);
                            Draw();
                            return;
                        }
                        if (e.Control && e.KeyCode == Keys.X)
                        {
                            textBox.KeyDown(3);
                            Draw();
                            return;
                        }
                    }
                    else
                        if (this.isAcceptInput == true)
                        {
                            if (e.KeyValue == 13)
                            {
                                if (CoomString != "" && tool != null)
                                    tool.InputString(CoomString);
                                SetMouseString("", 0);
                            }
                            else
                                if (e.KeyValue == 8)
                                {
                                    SetMouseString("", 2);
                                }
                                else
                                    if (Char.IsNumber((char)e.KeyValue) || Char.IsLetter((char)e.KeyValue) || Char.IsSymbol((char)e.KeyValue) || Char.IsPunctuation((char)e.KeyValue) || e.KeyValue == 32)
                                    {
                                        char ch;
                                        // MapVirtualKeyW with map type 2 turns the virtual-key
                                        // code into its unshifted character value.
                                        int vk = (int)Module1.MapVirtualKeyW((uint)e.KeyValue, 2);
                                        ch = Convert.ToChar(vk);
                                        str = ch.ToString();
                                        SetMouseString(str, 1);
                                    }
                        }
                    base.OnKeyDown(e);
                }
        }
        /// <summary>
        /// 预处理快捷键
        /// </summary>
        protected override void OnPreviewKeyDown(PreviewKeyDownEventArgs e)
        {
            // Left and Right would otherwise be used for focus navigation; marking them as input
            // keys sends them to OnKeyDown.
            if (e.KeyCode == Keys.Left || e.KeyCode == Keys.Right)
                e.IsInputKey = true;
            base.OnPreviewKeyDown(e);
        }
        /// <summary>
        /// A middle double-click fits the whole drawing, while other buttons go to the tool; base
        /// handling is skipped while a text edit is open.
        /// </summary>
        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Middle)
                this.ShowAll();
            else
                if (tool != null)
                    tool.MouseDoubleClick(e);
            if (textBox != null)
                return;
            base.OnMouseDoubleClick(e);
        }
        unsafe protected override void WndProc(ref Message m)
        {
            // 0x281 is WM_IME_SETCONTEXT; when the window becomes active (wParam 1), the IME
            // context saved at load is associated with it again.
            if (m.Msg == 0x281)
            {
                if (m.WParam.ToInt32() == 1)
                    Module1.ImmAssociateContext(this.Handle.ToInt32(), Module1.vh);
            }
            // The text box sees every message first and asks for a redraw when it used one; the
            // message still reaches base handling.
            if (this.textBox != null)
                if (this.textBox.WndProc(ref m) == true)
                    Draw();
            base.WndProc(ref m);
        }
        /// <summary>
        /// The client size feeds the projection and pick rectangles, so a resize rebuilds the
        /// visible list.
        /// </summary>
        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            Commit();
        }
        protected override void OnMouseHover(EventArgs e)
        {
        }
        /// <summary>
        /// 是否能够寻找到绘图空间的文字对象可供修改
        /// </summary>
        /// <returns></returns>
        public bool FindTextBox()
        {
            GeometryEdit re;
            Entity bv = null;
            re = null;
            if (this.SeleEntityS.Count == 0)
                return false;
            foreach (Entity bv1 in SeleEntityS)
            {
                bv = bv1;
                re = new GeometryEdit(DimTypeS, projMatrax, modelMatrax, this.ClientRectangle.Width, this.ClientRectangle.Height, this.MousePt);
                re.SetColor(bv.color);
                bv.Draw(re);
                if (re.END == true)
                {
                    this.Reduction();
                    textBox = new EditTextBox(bv, re);
                    SetCursor(-1);
                    Created(null);
                    Draw();
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// 双击编辑
        /// </summary>
        public void DoubleClickEdit()
        {
            int i;
            //优先修改_textbox的值
            if (textBox != null)
            {
                Point3d pt = GetPoint(MousePt);
                if (textBox.Find(pt) == true)
                {
                    textBox.SelectionAll();
                    Draw();
                    return;
                }
            }
            //优先修改已选择的对象,然后才进入_tool
            if (SeleEntityS.Count == 0)
                return;
            if (this.FindTextBox() == false)
            {
                for (i = 0; i < this.SeleEntityS.Count; i++)
                    if (SeleEntityS[i].DoubleClickEdit())
                        break;
                Reduction();
                Draw();
            }
        }
        /// <summary>
        /// 设置屏幕上的比例尺或输入窗口的值
        /// </summary>
        unsafe public void SetMouseString(string txt, int n)
        {
            if (BitmapData != null)
            {
                Module1.free(BitmapData);
                BitmapData = (float*)0;
            }
            if (isAcceptInput != true)
                return;

            if (n == 0)
                CoomString = txt;
            if (n == 1)
                CoomString += txt;
            if (n == 2 && CoomString.Length > 0 && CoomString[CoomString.Length - 1] != '\n')
                CoomString = CoomString.Remove(CoomString.Length - 1);
            if (CoomString != "")
            {
                if (BitmapData != null)
                    Module1.delete(BitmapData);
                BitmapData = Module1.ayq(CoomString.Replace('\n', ' '), ref BitmapData_W, ref BitmapData_H);
            }
            Draw();
        }
        /// <summary>
        /// Cursor label for the snap point name; null or empty text just clears it.
        /// </summary>
        unsafe public void SetMouseString2(string txt)
        {
            if (BitmapData2 != null)
            {
                Module1.free(BitmapData2);
                BitmapData2 = (float*)0;
            }
            if (txt != null && txt != "")
            {
                if (BitmapData2 != null)
                    Module1.delete(BitmapData2);
                BitmapData2 = Module1.ayq(txt, ref BitmapData_W2, ref BitmapData_H2);
            }
            Draw();
        }
        /// <summary>
        /// Third cursor label, handled the same way as SetMouseString2.
        /// </summary>
        unsafe public void SetMouseString3(string txt)
        {
            if (BitmapData3 != null)
            {
                Module1.free(BitmapData3);
                BitmapData3 = (float*)0;
            }
            if (txt != null && txt != "")
            {
                if (BitmapData3 != null)
                    Module1.delete(BitmapData3);
                BitmapData3 = Module1.ayq(txt, ref BitmapData_W3, ref BitmapData_H3);
            }
            Draw();
        }
        /// <summary>
        /// Turns command-line input on or off; either way the typed text and its image are cleared.
        /// </summary>
        unsafe internal void SetAcceptInput(bool tf)
        {
            isAcceptInput = tf;
            if (BitmapData != null)
            {
                Module1.free(BitmapData);
                BitmapData = (float*)0;
            }
            CoomString = "";
        }
        /// <summary>
        /// Sends 0x201, WM_LBUTTONDOWN, with zero parameters to this control, which handles it as a
        /// left press at client position (0,0).
        /// </summary>
        unsafe public void Awaken()
        {
            Module1.SendMessage(this.Handle.ToInt32(),  0x201, 0,  0);
        }
        #endregion
        /// <summary>
        /// Blocks the caller and pumps window messages until the prompt's Event becomes null or the
        /// control is disposed; UGetPoint and UGetEntityS wait this way for their tools.
        /// </summary>
        public void CoomWhile(PromptResult op)
        {
            while (op.Event != null)
            {
                if (this.IsDisposed) break;
                Application.DoEvents();
            }
        }
        #region -向CAD核心提出用户请求_Command方式-
        /// <summary>
        /// 获取点资源
        /// </summary>
        public PromptPointResult UGetPoint(string txt, Point3d sp)
        {
            // Installs a Result_GetPoint tool bound to pr and waits in CoomWhile; pr is returned
            // once that tool has cleared its Event.
            PromptPointResult pr = null;
            pr = new PromptPointResult(new AutoResetEvent(false));
            setTool(new Result_GetPoint(pr, txt, sp));
            CoomWhile(pr);
            return pr;
        }
        public PromptPointResult UGetPoint(string txt)
        {
            PromptPointResult pr = null;
            pr = new PromptPointResult(new AutoResetEvent(false));
            setTool(new Result_GetPoint(pr, txt));
            CoomWhile(pr);
            return pr;
        }
        /// <summary>
        /// 选择多个实体
        /// </summary>
        public PromptEntitySResult UGetEntityS(string txt, Func<Entity, bool> filter)
        {
            PromptEntitySResult pr = null;
            // The selection is cleared first so the new pick starts empty.
            ClearSeleEntityS();
            pr = new PromptEntitySResult(new AutoResetEvent(false));
            setTool(new Result_SelectEntityS(pr, txt, filter));
            CoomWhile(pr);
            return pr;
        }
        /// <summary>
        /// Runs a named command. A running command thread is aborted first, even when the new name
        /// is blank or unknown. Names are trimmed and lower-cased, so " Line " finds "line", and
        /// unknown names do nothing. Otherwise state is reset by _Reduction, the name stored in
        /// ThePreviousTool, and the delegate started on a new thread; parameterized delegates get a
        /// fresh Editor.
        /// </summary>
        public void Command(string n)
        {
            object p;
            ThreadStart e;
            ParameterizedThreadStart y = null;
            e = null;
            if (this.Command_Thread != null)
            {
                Command_Thread.Abort();
                Command_Thread = null;
            }
            if (string.IsNullOrWhiteSpace(n))
                return;
            n = n.Trim().ToLower();
            if (CommandList.ContainsKey(n) == false)
                return;
            _Reduction();
            this.ThePreviousTool = n;
            p = CommandList[n];
            if (p.GetType() == typeof(ParameterizedThreadStart))
            {
                y = (ParameterizedThreadStart)p;
                Command_Thread = new Thread(y);
                Command_Thread.Start(this.GetEditor);
            }
            else
            {
                e = (ThreadStart)p;
                Command_Thread = new Thread(e);
                Command_Thread.Start();
            }
        }
        /// <summary>
        /// Names are normalized the same way as in Command, and a new entry replaces any existing
        /// one of the same name; blank names and null delegates are ignored.
        /// </summary>
        static void RegisterCommand(string name, ThreadStart F)
        {
            if (string.IsNullOrWhiteSpace(name) || F == null)
                return;
            name = name.Trim().ToLower();
            if (CommandList.ContainsKey(name))
                CommandList[name] = F;
            else
                CommandList.Add(name, F);
        }
        public static void RegisterCommand(string name, ParameterizedThreadStart F)
        {
            if (string.IsNullOrWhiteSpace(name) || F == null)
                return;
            name = name.Trim().ToLower();
            if (CommandList.ContainsKey(name))
                CommandList[name] = F;
            else
                CommandList.Add(name, F);
        }
        /// <summary>
        /// Built-in command table; values are ParameterizedThreadStart or ThreadStart, which
        /// Command tells apart by runtime type.
        /// </summary>
        class CommandDictionary : Dictionary<string, object>
        {
            public CommandDictionary()
            {
                this.Add("line", new ParameterizedThreadStart(__DrawLine));
                this.Add("polyline", new ParameterizedThreadStart(__DrawPolyline));
                this.Add("deleteentity", new ParameterizedThreadStart(__DeleteEntity));
                this.Add("rotateentity", new ParameterizedThreadStart(__RotateEntity));
                this.Add("moveentity", new ParameterizedThreadStart(__MoveEntity));
                this.Add("copyentity", new ParameterizedThreadStart(__CopyEntity));
                this.Add("zoomentity", new ParameterizedThreadStart(__ZoomEntity));
                this.Add("explodeentity", new ParameterizedThreadStart(__ExplodeEntity));
                this.Add("drawrectangle", new ParameterizedThreadStart(__DrawRectangle));
                this.Add("drawmeasure", new ParameterizedThreadStart(__DrawMeasure));
            }
        }
        /// <summary>
        /// Static, so a registration made through any instance applies to every SnowDraw.
        /// </summary>
        static CommandDictionary CommandList =
        new CommandDictionary();
        /// <summary>
        /// Lighter reset used before commands. Selection flags are cleared but SeleEntityS keeps
        /// its entries, so a command can still read the earlier selection through _PresentSele. The
        /// tool stays installed, and beginPoint is cleared.
        /// </summary>
        unsafe void _Reduction()
        {
            Entity e = null;
            MouseEntity = null;
            if (propertyGrid != null)
                SnowDraw.propertyGrid.SelectedObject = null;
            this.SetCursor(0);
            foreach (Entity e1 in SeleEntityS)
            {
                e = e1;
                e.isSelected = false;
            }
            Grips.Clear();
            DynamicEntity = null;
            this.DynamicEntityS = null;
            this.seleGrip = null;
            if (FindPointTimer != null)
            {
                this.FindPointTimer.Stop();
                this.FindPointTimer = null;
                this.findPoint = null;
            }
            beginPoint = null;
            if (this.textBox != null)
            {
                textBox.entity.Visible = false;
                Created(null);
                textBox = null;
            }
            if (BitmapData != null)
            {
                Module1.free(BitmapData);
                CoomString = "";
                BitmapData = (float*)0;
            }
            if (BitmapData2 != null)
            {
                Module1.free(BitmapData2);
                BitmapData2 = (float*)0;
            }
            if (BitmapData3 != null)
            {
                Module1.free(BitmapData3);
                BitmapData3 = (float*)0;
            }
            Draw();
        }
        #endregion
        #region - 内部使用的函数 -
        /// <summary>
        /// The internal static helpers below each forward to the matching member of doc.
        /// </summary>
        internal static void _AddEntity(SnowDraw doc, Entity e)
        {
            doc.AddEntity(e);
        }
        internal static void _AddEntitys(SnowDraw doc, IList<Entity> es)
        {
            doc.AddEntityS(es);
        }
        internal static void _Remove(SnowDraw doc, Entity e)
        {
            doc.Remove(e);
        }
        internal static void _Removes(SnowDraw doc, IList<Entity> es)
        {
            doc.Remove(es);
        }
        /// <summary>
        /// Like setTool, but the old tool gets LoseFocus before the new one initializes, and
        /// neither ThePreviousTool nor beginPoint is touched.
        /// </summary>
        internal static void _SetTool(SnowDraw doc, ToolBase t)
        {
            doc.MouseEntity = null;
            doc.SetAcceptInput(false);
            doc.OpenFindPoint(false);
            doc.DynamicEntityS = null;
            doc.DynamicEntity = null;
            doc.SetMouseString2("");
            doc.SetMouseString3("");
            doc.SetCursor(0);
            if (doc.tool != null)
                doc.tool.LoseFocus();
            if (t != null)
            {
                t.doc = doc;
                if (t.Initialization() == false)
                    t = null;
            }
            if (t == null)
            {
                t = (ToolBase)Activator.CreateInstance(doc.defaultTool, true);
                t.doc = doc;
                t.Initialization();
            }
            doc.tool = t;
        }
        internal static void _Draw(SnowDraw doc)
        {
            doc.Draw();
        }
        internal static void _Commit(SnowDraw doc)
        {
            doc.Commit();
        }
        internal static void _StartRecord(SnowDraw doc)
        {
            doc.StartRecord();
        }
        internal static void _EndRecord(SnowDraw doc)
        {
            doc.EndRecord();
        }
        internal static void _AddRecord(SnowDraw doc, Revoke r)
        {
            doc.AddRecord(r);
        }
        internal static void _ClearSeleEntityS(SnowDraw doc)
        {
            doc.ClearSeleEntityS();
        }
        internal static void _RemoveSeleEntityS(SnowDraw doc, Entity e)
        {
            doc.ClearSeleEntityS(e);
        }
        /// <summary>
        /// 迭代
        /// </summary>
        /// <param name="F"></param>
        internal static void _ForEach(SnowDraw doc, Action<Entity> F)
        {
            doc.ForEach(F);
        }
        internal static Point3d _FindPoint(SnowDraw doc)
        {
            Point3d pt = doc.FindPoint();
            return pt;
        }
        internal static void _SetBeginPoint(SnowDraw doc, CatchPoint pt)
        {
            doc.beginPoint = pt;
        }
        internal static List<Entity> _FindEntityAll(SnowDraw doc, Point3d spt, Point3d ept, bool isL, Func<Entity, bool> filter)
        {
            System.Collections.Generic.List<Entity> es = doc.SeleEntity2(spt, ept, isL, filter);
            return es;
        }
        internal static void _Created(SnowDraw doc, Entity e)
        {
            doc.Created(e);
        }
        /// <summary>
        /// Returns null for an empty selection, otherwise an array copy that later changes to
        /// SeleEntityS do not affect.
        /// </summary>
        internal static Entity[] _PresentSele(SnowDraw doc)
        {
            int i;
            Entity[] ts = null;
            if (doc.SeleEntityS.Count == 0)
                return null;
            ts = new Entity[doc.SeleEntityS.Count];
            for (i = 0; i < doc.SeleEntityS.Count; i++)
                ts[i] = doc.SeleEntityS[i];
            return ts;
        }
        internal static void _ClearBeginPoint(SnowDraw doc)
        {
            doc.beginPoint = null;
        }
        #region - Command commands -
        /// <summary>
        /// Line command: after the first point, each accepted point adds a DbLine from the previous
        /// point and becomes the new start. All segments share one record group. A point within 10
        /// units of the previous one, such as (5,5) after (0,0) at 7.07, is ignored. Any status
        /// other than OK or Keyword ends the command.
        /// </summary>
        internal static void __DrawLine(object dc)
        {
            Editor doc = null;
            PromptPointResult pr;
            pr = null;
            doc = (Editor)dc;
            doc.ClearSeleEntityS();
            var pt1 = doc.GetPoint("指定起点"); //人机交互请求第一个点
            if (pt1.Status != PromptStatus.OK && pt1.Status != PromptStatus.Keyword)
                return;
            var pt2 = pt1.Value;
            doc.StartRecord();
            while (true)
            {
                pr = doc.GetPoint("指下一点", pt2);
                if (pr.Status != PromptStatus.OK && pr.Status != PromptStatus.Keyword)
                    break;
                Point3d ep = pr.Value;
                Vector3d vc = pt2 - ep;
                if (vc.Length() <= 10)    
                    continue;
                Point3d sp = pr.Value;    
                doc.AddEntity(new DbLine(pt2, sp));
                doc.Commit();
                pt2 = pr.Value;
            };
            doc.EndRecord();
        }
        /// <summary>
        /// Preview callback: the polyline's last vertex follows the cursor.
        /// </summary>
        internal static void __MovePolyline(Entity e, Point3d pt)
        {
            DbPolyline d = null;
            d = (DbPolyline)e;
            int n = d.PointCount;
            Point2d pt1;
            pt1 = pt.To2d();
            d.SetPoint(n - 1, pt1);
        }
        /// <summary>
        /// Polyline command with a rubber-band last vertex. It starts as [S, S] and the preview
        /// moves the last vertex; each accepted point appends a new last vertex, so clicking A
        /// gives [S, A, A]. On cancel the trailing vertex is dropped: [S, A] is added, while
        /// cancelling at once leaves [S], which is not added.
        /// </summary>
        internal static void __DrawPolyline(object dc)
        {
            Editor doc = null;
            DbPolyline y;
            PromptPointResult pr;
            Point2d[] ps; 
            PromptPointResult ws = null;
            ps = null;
            y = null;
            Action<Entity, Point3d> mf = null;
            pr = null;
            doc = (Editor)dc;
            doc.ClearSeleEntityS();
            ws = doc.GetPoint("指定起点");    //向国产CAD索取点
            if (ws.Status != PromptStatus.OK && ws.Status != PromptStatus.Keyword)
                return;
            var pt = ws.Value;
            var pt1 = pt.To2d();//转换坐标系
            ps = new Point2d[2];
            ps[0] = pt1;
            ps[1] = pt1;
            y = new DbPolyline(ps, 0, false);//两个顶点的多段线
            mf += __MovePolyline;
            doc.StartRecord();
            while (true)
            {
                //根据基点,绘制，多线段
                pr = doc.GetPoint("指下一点", y, mf); //向国产CAD索取点
                if (pr.Status != PromptStatus.OK && pr.Status != PromptStatus.Keyword)
                {
                    y.RemoveAt(y.PointCount - 1);
                    if (y.PointCount > 1)
                    {
                        doc.AddEntity(y);
                        doc.Commit();
                    }
                    break;
                }
                var ep = pr.Value;
                var p2 = ep.To2d();
                y.AddPoint(p2);
            };
            doc.EndRecord();
            doc.Draw();
        }

        /// <summary>
        /// Deletes the current selection if there is one, otherwise asks the user to pick; the
        /// removal forms one undo group.
        /// </summary>
        internal static void __DeleteEntity(object dc)
        {
            Editor p = null;
            PromptEntitySResult pr;
            Entity[] es = null;
            pr = null;
            p = (Editor)dc;
            es = p.PresentSele();
            if (es != null)
            {
                p.StartRecord();
                p.Remove(es);
                p.EndRecord();
                p.ClearSeleEntityS();
            }
            else
            {
                pr = p.SelectEntityS("选择对象", null);
                if (pr.Status == PromptStatus.OK)
                {
                    p.StartRecord();
                    p.Remove(pr.Value);
                    p.EndRecord();
                    p.ClearSeleEntityS();
                }
            }
            p.Commit();
            p.Draw();
        }
        /// <summary>
        /// Rotates picked entities about a base point. A typed angle in degrees becomes radians (90
        /// gives π/2) around the Z axis. Otherwise two reference points give the angle between
        /// base→ref1 and base→ref2, with nn % n1 as the axis. The matrix T(base)·R·T(-base) turns
        /// around the base point.
        /// </summary>
        internal static void __RotateEntity(object dc)
        {
            PromptPointResult ptr;
            Editor doc = null;
            Vector3d v3, n1, nn, v4, v5;
            Matrax3d mx1, mx3, mx4, mx;
            double b;
            int i;
            PromptPointResult pr2;
            Entity e;
            Entity[] es;
            PromptPointResult pv;
            PromptInputString inp = null;
            PromptEntitySResult pr1;
            ptr = null;
            inp = null;
            pr2 = null;
            pv = null;
            es = null;
            e = null;
            doc = (Editor)dc;
            pr1 = doc.SelectEntityS("选择要旋转的对象", null);
            if (pr1.Status != PromptStatus.OK)
                return;
            ptr = doc.GetPoint("指定基点");
            if (ptr.Status == PromptStatus.OK)
            {
                bool ready = false;
                b = 0;
                mx = new Matrax3d();
                inp = doc.InputString("旋转角度或参照:");
                if (inp.Status == PromptStatus.OK)
                {
                    double aa = SnowTool.Val(inp.Value);
                    if (aa != 0)
                    {
                        b = aa / 180.0 * Math.PI;
                        Vector3d vw = new Vector3d(0, 0, 1);
                        Matrax3d mm2 = Matrax3d.CreateRotate(vw, b);
                        Point3d p = ptr.Value;
                        Vector3d vrr;
                        vrr = new Vector3d(p.X, p.Y, ptr.Value.Z);
                        mx = Matrax3d.CreateTranslated(vrr) * mm2;
                        Point3d q = ptr.Value;
                        Vector3d vt = new Vector3d(-q.X, -q.Y, -ptr.Value.Z);
                        mx4 = Matrax3d.CreateTranslated(vt);
                        mx = mx * mx4;
                        ready = true;
                    }
                }
                else
                {
                    pv = doc.GetPoint("指定参照点1");
                    if (pv.Status == PromptStatus.OK)
                    {
                        pr2 = doc.GetPoint("指定参照点2", pv.Value);
                        if (pr2.Status == PromptStatus.OK)
                        {
                            nn = pv.Value - ptr.Value;
                            n1 = pr2.Value - ptr.Value;
                            v3 = nn % n1;
                            b = nn.Angle(n1);
                            // Angles smaller than 1e-07 in magnitude count as no rotation, and
                            // nothing is changed.
                            if (!(Module1.fabs(b) < 1e-07))
                            {
                                mx1 = Matrax3d.CreateRotate(v3, b);
                                Point3d ii = ptr.Value;
                                v4 = new Vector3d(ii.X, ii.Y, ptr.Value.Z);
                                mx = Matrax3d.CreateTranslated(v4) * mx1;
                                Point3d pp = ptr.Value;
                                v5 = new Vector3d(-pp.X, -pp.Y, -ptr.Value.Z);
                                mx3 = Matrax3d.CreateTranslated(v5);
                                mx = mx * mx3;
                                ready = true;
                            }
                        }
                    }
                }
                if (ready && b != 0)
                {
                    doc.StartRecord();
                    es = pr1.Value;
                    for (i = 0; i < es.Length; i++)
                    {
                        e = es[i];
                        // The RevokeModify is created before Transform, while the entity still has
                        // its old geometry.
                        doc.AddRecord(new RevokeModify(e));
                        e.Transform(mx);
                    }
                    doc.Created(null);
                    doc.EndRecord();
                    doc.Commit();
                }
            }
            doc.ClearSeleEntityS();
            doc.Draw();
        }
        /// <summary>
        /// Move and copy preview: each selected entity is copied and shifted by the vector from
        /// beginPoint to the current FindPoint result; beginPoint must be non-null here.
        /// </summary>
        internal static void __MoveEntityFn(SnowDraw doc, Point3d pt)
        {
            Matrax3d mx;
            Entity e = null;
            Entity e1 = null;
            mx = Matrax3d.CreateTranslated(doc.FindPoint() - doc.beginPoint.getPoint());
            doc.DynamicEntityS = new System.Collections.Generic.List<Entity>();
            foreach (Entity e2 in doc.SeleEntityS)
            {
                e1 = e2;
                e = e1.Copy();
                e.Transform(mx);
                doc.DynamicEntityS.Add(e);
            }
        }
        /// <summary>
        /// Move command: it uses the current selection or asks for one, and previews copies during
        /// the second pick. The final translation is second point minus base point: base (10,10)
        /// and second (40,30) move by (30,20).
        /// </summary>
        internal static void __MoveEntity(object dc)
        {
            Editor doc = null;
            PromptPointResult pr1, pr2;
            Entity[] es = null;
            Entity e;
            Entity[] ts;
            Action<SnowDraw, Point3d> mf = null;
            PromptEntitySResult pr3 = null;
            pr1 = null; mf = null;
            ts = null;
            e = null;
            doc = (Editor)dc;
            es = doc.PresentSele();
            if (es == null)
            {
                pr3 = doc.SelectEntityS("选择对象", null);
                if (pr3.Status != PromptStatus.OK)
                    return;
                es = pr3.Value;
            }
            pr2 = doc.GetPoint("指定基点");
            if (pr2.Status == PromptStatus.OK)
            {
                mf += __MoveEntityFn;
                pr1 = doc.GetPoint("指定第二点", mf, pr2.Value);
                if (pr1.Status == PromptStatus.OK)
                {
                    doc.StartRecord();
                    Matrax3d mx = Matrax3d.CreateTranslated(pr1.Value - pr2.Value);
                    ts = es;
                    for (int i = 0; i < ts.Length; i++)
                    {
                        e = ts[i];
                        doc.AddRecord(new RevokeModify(e));
                        e.Transform(mx);
                    }
                    doc.Created(null);
                    doc.EndRecord();
                    doc.Commit();
                }
            }
            doc.ClearSeleEntityS();
            doc.Draw();
        }
        /// <summary>
        /// Copy command: each accepted point adds translated copies of every entity, repeating
        /// until a non-OK status; all copies share one record group.
        /// </summary>
        internal static void __CopyEntity(object dc)
        {
            Editor doc = null;
            PromptPointResult pr1, pr2;
            Entity[] es = null;
            Entity e, e2;
            Entity[] ts;
            Action<SnowDraw, Point3d> mf = null;
            PromptEntitySResult pr3 = null;
            pr1 = null; mf = null;
            ts = null;
            e = null;
            e2 = null;
            doc = (Editor)dc;
            es = doc.PresentSele();
            if (es == null)
            {
                pr3 = doc.SelectEntityS("选择对象", null);
                if (pr3.Status != PromptStatus.OK)
                    return;
                es = pr3.Value;
            }
            pr2 = doc.GetPoint("指定基点");
            if (pr2.Status == PromptStatus.OK)
            {
                mf += __MoveEntityFn;
                doc.StartRecord();
                while (true)
                {
                    pr1 = doc.GetPoint("指定第下一点", mf, pr2.Value);
                    if (pr1.Status != PromptStatus.OK)
                        break;
                    Matrax3d mx = Matrax3d.CreateTranslated(pr1.Value - pr2.Value);
                    ts = es;
                    for (int i = 0; i < ts.Length; i++)
                    {
                        e = ts[i];
                        e2 = e.Copy();
                        e2.Transform(mx);
                        doc.AddEntity(e2);
                    }
                    doc.Commit();
                }
            }
            doc.ClearSeleEntityS();
            doc.Draw();
        }
        /// <summary>
        /// Scales picked entities about a base point, in X and Y only. The factor is kept in
        /// Module1.vi and shown as the default: a None status keeps it, while a value ≤ 0 or
        /// another non-OK status cancels. Factor 2 about (10,10) maps (15,10) to (20,10).
        /// </summary>
        internal static void __ZoomEntity(object dc)
        {
            Editor doc = null;
            PromptPointResult pr3;
            PromptInputString pip;
            int i;
            Matrax3d m1, m2, m;
            Entity e;
            Entity[] es;
            PromptEntitySResult pr;
            pr = null;
            pip = null;
            es = null;
            e = null;
            doc = (Editor)dc;
            pr = doc.SelectEntityS("选择缩放对象", null);
            if (pr.Status != PromptStatus.OK)
                return;
            pr3 = doc.GetPoint("指定基点");
            if (pr3.Status == PromptStatus.OK)
            {
                bool ready = true;
                pip = doc.InputString("缩放倍数:<" + Module1.vi.ToString() + ">");
                if (pip.Status == PromptStatus.OK)
                {
                    double vvv = SnowTool.Val(pip.Value);
                    if (vvv <= 0)
                        ready = false;
                    else
                        Module1.vi = vvv;
                }
                else if (pip.Status != PromptStatus.None)
                    ready = false;
                if (ready && !(Module1.vi <= 0))
                {
                    double g = Module1.vi;
                    m1 = Matrax3d.CreateScaled(g, g, 1);
                    Point3d p1 = pr3.Value;
                    Vector3d v1;
                    v1 = new Vector3d(p1.X, p1.Y, pr3.Value.Z);
                    m2 = Matrax3d.CreateTranslated(v1) * m1;
                    Point3d p2 = pr3.Value;
                    Vector3d v2 = new Vector3d(-p2.X, -p2.Y, -pr3.Value.Z);
                    m = Matrax3d.CreateTranslated(v2);
                    m2 = m2 * m;
                    doc.StartRecord();
                    es = pr.Value;
                    for (i = 0; i < es.Length; i++)
                    {
                        e = es[i];
                        doc.AddRecord(new RevokeModify(e));
                        e.Transform(m2);
                    }
                    doc.Created(null);
                    doc.EndRecord();
                    doc.Commit();
                }
            }
            doc.ClearSeleEntityS();
            doc.Draw();
        }
        /// <summary>
        /// Explode command: Explode appends pieces to ss and returns true for entities to remove.
        /// Pieces are added and originals removed in one record group, only when either list is
        /// non-empty.
        /// </summary>
        internal static void __ExplodeEntity(object dc)
        {
            Editor doc = null;
            int i;
            PromptEntitySResult pr = null;
            List<Entity> fs = null, ss = null;
            doc = (Editor)dc;
            pr = doc.SelectEntityS("选择对象", null);
            if (pr.Status != PromptStatus.OK)
                return;
            ss = new List<Entity>();
            fs = new List<Entity>();
            for (i = 0; i < pr.Value.Length; i++)
            {
                if (pr.Value[i].Explode(ss) == true)
                    fs.Add(pr.Value[i]);
            }
            if (fs.Count != 0 || ss.Count != 0)
            {
                doc.StartRecord();
                doc.AddEntitys(ss);
                doc.Remove(fs);
                doc.EndRecord();
                doc.Commit();
            }
            doc.ClearSeleEntityS();
            doc.Draw();
        }
        /// <summary>
        /// Preview callback: the rectangle's second corner follows the cursor.
        /// </summary>
        internal static void __MoveRectangle(Entity e, Point3d pt)
        {
            DbRectangle d = null;
            d = (DbRectangle)e;
            d.SetEndPoint(pt);
        }
        /// <summary>
        /// Rectangle command: the DbRectangle preview takes its end from the cursor, and the result
        /// is a closed four-vertex DbPolyline. The size test is signed, so a polyline is added only
        /// when the end exceeds the start by more than 10 on both axes. From (0,0) to (50,30) it
        /// adds (0,0), (50,0), (50,30), (0,30); from (0,0) to (-50,30) it adds nothing.
        /// </summary>
        internal static void __DrawRectangle(object dc)
        {
            Editor doc = null;
            Point2d[] ps;
            DbRectangle y;
            PromptPointResult pr = null;
            y = null;
            PromptPointResult pr2;
            Action<Entity, Point3d> mf = null;
            pr2 = null;
            ps = null;
            DbPolyline wqiarer = null;
            doc = (Editor)dc;
            doc.ClearSeleEntityS();
            pr = doc.GetPoint("指定起点");    //向CAD代理类获取点
            if (pr.Status != PromptStatus.OK && pr.Status != PromptStatus.Keyword)
                return;
            var va = pr.Value.To2d().To3d();           //三维点转为2d点
            y = new DbRectangle(va, va);
            mf += __MoveRectangle;
            doc.StartRecord();
            // Clearing the begin point removes the orthogonal constraint and preview base from the
            // second pick.
            doc.ClearBeginPoint();
            pr2 = doc.GetPoint("指下一点", y, mf);
            if (pr2.Status == PromptStatus.OK || pr2.Status == PromptStatus.Keyword)
            {
                var spt = y.startPoint();
                var ept = y.endPoint();
                if (ept.X - spt.X > 10 && ept.Y - spt.Y > 10)
                {
                    ps = new Point2d[4];
                    var r1 = spt.To2d();
                    ps[0] = r1;
                    var r2 = new Point2d(ept.X, spt.Y);
                    ps[1] = r2;
                    var r3 = ept.To2d();
                    ps[2] = r3;
                    var r4 = new Point2d(spt.X, ept.Y);
                    ps[3] = r4;
                    wqiarer = new DbPolyline(ps, 0, true);
                    doc.AddEntity(wqiarer);
                    doc.Commit();
                }
            }
            doc.EndRecord();
            doc.Draw();
        }
        /// <summary>
        /// Preview callback: the dimension line position PT_3 follows the cursor.
        /// </summary>
        internal static void __MoveMeasure(Entity e, Point3d pt)
        {
            MeasureTool v = null;
            v = (MeasureTool)e;
            Point2d vw = pt.To2d();
            v.PT_3 = vw;
        }
        /// <summary>
        /// Dimension command: after two points, a MeasureTool preview tracks the placement point. A
        /// DbRotatedDim is added only when the measured points are more than 10 units apart, with
        /// the placement point as FangPoint and the preview's angle.
        /// </summary>
        internal static void __DrawMeasure(object dc)
        {
            Editor doc = null;
            MeasureTool mt;
            PromptPointResult pr = null;
            DbRotatedDim dim;
            PromptPointResult pr1;
            PromptPointResult pv;
            mt = null;
            Action<Entity, Point3d> mf = null;
            pr1 = null;
            dim = null;
            Point2d ts;
            doc = (Editor)dc;
            doc.ClearSeleEntityS();
            pr = doc.GetPoint("指定起点");
            if (pr.Status != PromptStatus.OK && pr.Status != PromptStatus.Keyword)
                return;
            var pt1 = pr.Value;
            pv = doc.GetPoint("指下终点", pt1);
            if (pv.Status != PromptStatus.OK && pv.Status != PromptStatus.Keyword)
                return;
            var fff = pv.Value.To2d();
            mt = new MeasureTool(pr.Value.To2d(), fff);
            mf += __MoveMeasure;
            doc.ClearBeginPoint();
            pr1 = doc.GetPoint("指下位置", mt, mf);
            if (pr1.Status == PromptStatus.OK || pr1.Status == PromptStatus.Keyword)
            {
                Vector2d vs = mt.PT_1 - mt.PT_2;
                if (vs.Length() > 10)
                {
                    doc.StartRecord();
                    dim = new DbRotatedDim(mt.PT_1, mt.PT_2);
                    ts = pr1.Value.To2d();
                    dim.FangPoint = ts;
                    dim.Angle = mt.Angle();
                    doc.AddEntity(dim);
                    doc.Commit();
                    doc.EndRecord();
                }
            }
            doc.Draw();
        }
        /// <summary>
        /// Opens the text editor for a DbText without hit testing: the GeometryEdit is filled
        /// directly from the text's fields, then the view is reset and the edit box installed as in
        /// FindTextBox. e must be a DbText.
        /// </summary>
        internal static void _EditText(SnowDraw doc, Entity e)
        {
            GeometryEdit re;
            DbText text = null;
            re = null;
            if (e == null)
                return;
            text = (DbText)e;
            re = new GeometryEdit(null, new Matrax3d(), new Matrax3d(), 0, 0, new Point());
            re.SetColor(e.color);
            re.Data = null;
            re.END = true;
            re.Text = text.Text;
            var p = text.Point;
            re.point = p;
            re.height = text.Height;
            re.text_a = text.Angle;
            re.xscale = text.XScale;
            re.alignment = text.Alignment;
            re.text_inde = 0;
            re.Multi = false;
            doc.Reduction();
            doc.textBox = new EditTextBox(e, re);
            doc.SetCursor(-1);
            doc.Created(null);
            doc.Draw();
        }
        /// <summary>
        /// Converts the model point to client pixels, then collects names within the 12-pixel box
        /// around it.
        /// </summary>
        internal static List<object> _PickName(SnowDraw doc, Entity e, Point3d pt)
        {
            List<object> r;
            Point p = doc.FormPoint(pt);
            r = doc.PickName(e, p);
            return r;
        }
        #endregion
        #endregion
    }
}

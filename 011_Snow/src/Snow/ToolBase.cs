/*
 * A default drawing tool that turns mouse and keyboard events into selection, grip editing and
 * hover highlighting on the owning SnowDraw. A left click goes first to SeleGrip, which starts,
 * finishes or cancels a grip drag. Only when no grip takes the click does it reach SeleEntity,
 * which picks at the cursor or drives a two-click selection box held in Doc.DynamicEntity.
 * MouseMove updates whichever of these is in progress; when nothing is, it queues a hover hit test
 * to the thread pool. Grip moves are committed between StartRecord and EndRecord, with a
 * RevokeModify snapshot taken before the move, and TooL_EditText overrides the clicks to pick
 * text.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Drawing;

namespace Snow
{
    public class ToolBase
    {
        /// <summary>
        /// Every handler reaches this through Doc and expects it to be set before any event
        /// arrives.
        /// </summary>
        internal SnowDraw doc;
        /// <summary>
        /// The last pick area in model 2D coordinates, written by SeleEntity.
        /// </summary>
        public Rectang Box;
        internal virtual void  Coomad(int v)
        {
        }
        public ToolBase()
        {
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool Initialization()
        {
            return true;
        }
        public virtual void LoseFocus()
        {
        }
        /// <summary>
        /// A click consumed by a grip stops here. Otherwise the property grid is cleared and shows
        /// an entity only when exactly one is selected.
        /// </summary>
        public virtual void LMouseDown(System.Drawing.Point pt)
        {
            if (SeleGrip(pt))
            {
                return;
            }
            SeleEntity(pt,null,true);
            if (SnowDraw.propertyGrid!=null)
            {
               
                SnowDraw.propertyGrid.SelectedObject = null;
                if (Doc.SeleEntityS.Count == 1) {
                    SnowDraw.propertyGrid.SelectedObject= Doc.SeleEntityS[0];
                }

                
            }
            doc.Draw();
            
        }
        /// <summary>
        /// With a grip active, the drag is cancelled and nothing is recorded. Otherwise the
        /// previous tool is resumed, run as a command when it is stored as a string. The check
        /// compares exact types, so a plain ToolBase is never resumed but a subclass is.
        /// </summary>
        public virtual void RMouseDown(System.Drawing.Point pt)
        {
            if (doc.getSeleGrip() != null)
            {
                Doc.DynamicEntity =null;
                Doc.setSeleGrip (null);
                Doc.SetCursor (0);
                SetInput(false);
                Doc.OpenFindPoint(false);
                Doc.Draw();
            }
            else if (Doc.ThePreviousTool != null && Doc.ThePreviousTool.GetType() != typeof(ToolBase))
            {
                if (Doc.ThePreviousTool.GetType() == typeof(string))
                {
                    Doc.Command((string)Doc.ThePreviousTool);
                }
                else
                {
                    Doc.setTool((ToolBase)Doc.ThePreviousTool);
                }
            
            }
            
        }
        
        public virtual void MouseUp(System.Windows.Forms.MouseButtons button, System.Drawing.Point pt)
        {
        }
        public virtual void MouseMove(System.Drawing.Point pt)
        {
            Entity v=null;
            Vector3d vv;
            System.Drawing.Point pt4;
            DbSelectionBox sbox=null;
            if (Doc.getSeleGrip() != null) 
            {
                // Button grips get the raw screen point together with the grip's own screen
                // position.
                if (Doc.getSeleGrip().isButton)
                {
                    
                    pt4 = doc.FormPoint(doc.getSeleGrip().Point);
                    if (doc.getSeleGrip().Pick(pt, pt4))
                    {
                        doc.getSeleGrip().MouseMove(pt, pt4);
                        doc.Draw();
                    }
                }
                else
                {
                    vv = Doc.FindPoint() - Doc.getSeleGrip().Point;
                    // Without a custom MoveGripPoints handler, the move is previewed on a copy
                    // placed in DynamicEntity, and the real entity stays untouched until the
                    // commit in SeleGrip. With a handler, the handler receives the real entity.
                    if (Doc.getSeleGrip().MoveGripPoints == null)
                    {
                        v = Doc.getSeleGrip().entity.Copy();
                        v.MoveGripPoints(Doc.getSeleGrip(), vv);
                        Doc.DynamicEntity = v;
                    }
                    else
                    {
                        Doc.getSeleGrip().MoveGripPoints(Doc.getSeleGrip().entity, Doc.getSeleGrip(), vv);
                    }
                }
                
            }
            else if (Doc.DynamicEntity != null)
            {

                if (Doc.DynamicEntity.GetType() == typeof(DbSelectionBox))
                {
                    sbox = (DbSelectionBox)Doc.DynamicEntity;
                    Point3d p3 = Doc.GetPoint(pt);
                    sbox.SetEndPoint(p3);
                }
                else if (Doc.DynamicEntity.GetType() == typeof(DbShirrLine))
                {
                    Point3d pt3 = Doc.FindPoint();
                    ((DbShirrLine)Doc.DynamicEntity).EndPoint(pt3);
                }
            }//end if
            else if (Doc.textBox == null)
            {
                // Hover detection is queued to the thread pool instead of running inside this
                // handler. MouseEntity hands its redraw back through Doc.Invoke.
                System.Threading.ThreadPool.QueueUserWorkItem(new System.Threading.WaitCallback(MouseEntity));
            }
        }//end sub
        /// <summary>
        /// Only a left double click starts DoubleClickEdit.
        /// </summary>
        public virtual void MouseDoubleClick(System.Windows.Forms.MouseEventArgs e) {
            if (e.Button == System.Windows.Forms.MouseButtons.Left)
            {
                Doc.DoubleClickEdit();
            }
            return;
        }
        /// <summary>
        /// During a grip drag, typed text sets the move distance. The offset from the grip to the
        /// current point goes through Normal() and is scaled by the typed value, then committed the
        /// same way as the second click in SeleGrip.
        /// </summary>
        public virtual void InputString(string txt)
        {
            byte[] dt = null;
            if (doc.getSeleGrip() != null)
            {

                SetInput(false);

                Vector3d  dd;
                double Val = SnowTool.Val(txt);
                Vector3d temp = Doc.FindPoint()- Doc.getSeleGrip().Point;
                dd = temp.Normal()*Val;
                Doc.OpenFindPoint(false);
                // An offset whose LengthSqrd is 1 or less is not applied, but the drag still ends
                // below. The snapshot is recorded before MoveGripPoints, so undo restores the
                // pre-move state.
                if (dd.LengthSqrd() > 1)
                {
                    Doc.StartRecord();
                    dt = Revoke.GetArray(Doc.getSeleGrip().entity);
                    Doc.AddRecord(new RevokeModify (Doc.getSeleGrip().entity, dt));
                    Doc.getSeleGrip().entity.MoveGripPoints(Doc.getSeleGrip(), dd);
                    Doc.EndRecord();
                    Doc.Created(Doc.getSeleGrip().entity);
                }



                Doc.DynamicEntity = null;
                Doc.setSeleGrip(null);
                Doc.UpdateGrips();
                Doc.Draw();
                
            }
        }
        /// <summary>
        /// Returns true when the click hit something. A miss starts a selection box and returns
        /// false; the next call, finding that box in DynamicEntity, selects inside it using the
        /// box's isL mode.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool SeleEntity(System.Drawing.Point pt, Func<Entity, bool> fn, [MarshalAs(UnmanagedType.U1)]bool grip)
        {
            int r;
            Point3d p=new Point3d(),p01=new Point3d();
            DbSelectionBox sbox=null;
            bool bv;
            if (Doc.DynamicEntity == null)
            {
                r = Doc.SeleEntity(pt,fn);
                // On a hit, Box becomes the square SELEBOX pixels on each side of the click,
                // converted to model points. If SELEBOX were 5, a click at (100,100) would give
                // the screen square from (95,95) to (105,105).
                if ((r == 0) | (r == 1))
                {
                    if (grip)
                    {
                        Doc.UpdateGrips();
                    }
                    System.Drawing.Point pt2 =new System.Drawing.Point(pt.X + SnowDraw.SELEBOX, pt.Y + SnowDraw.SELEBOX);
                    Point3d p02 = Doc.GetPoint(pt2);
                    Point2d p2 =  p02.To2d();
                    System.Drawing.Point pt1 = new System.Drawing.Point(pt.X - SnowDraw.SELEBOX, pt.Y - SnowDraw.SELEBOX);
                    Point3d p001 = Doc.GetPoint(pt1);
                    Point2d p1 = p001.To2d();


                    Rectang rt =new Rectang(p1, p2);
                    Box =rt;
                    return true;
                }
                else if (r == -1)
                {
                    // Both corners start at the click, and MouseMove then moves the end corner.
                    p = Doc.GetPoint(pt);
                    Doc.DynamicEntity =new DbSelectionBox(p, p);
                    
                }
                Doc.SetCursor (-3);
            }
            else if (Doc.DynamicEntity.GetType() == typeof(DbSelectionBox))
            {
                Doc.SetCursor (-2);
                sbox = (DbSelectionBox)Doc.DynamicEntity;
                p01 = sbox.endPoint();
                p = sbox.startPoint();
                bv = Doc.SeleEntity(p, p01, sbox.isL(),fn);
                // The box is cleared from DynamicEntity before UpdateGrips, but sbox still holds
                // its corners for Box below.
                Doc.DynamicEntity = null;
                 if (grip) {
                        Doc.UpdateGrips();
                    }
                p01 = sbox.endPoint();
                Point2d p21 = p01.To2d();
                 p01 = sbox.startPoint();
                 Point2d p11 = p01.To2d();
                 Rectang rt =new Rectang(p11, p21);
                 Box =rt;

                return bv;
            }
            return false;
        }//end sub

        public void SetInput([MarshalAs(UnmanagedType.U1)] bool tf)
        {
            Doc.SetAcceptInput(tf);
        }

        public SnowDraw Doc
        {
            get {
                return doc;
            }
        }

        
        /// <summary>
        /// Returns true whenever the click belongs to a grip, telling the caller to do nothing
        /// else.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected bool SeleGrip(System.Drawing.Point pt)
        {
            System.Drawing.Point pt2;
            byte[] dt = null;
            System.Drawing.Point pt3;
            if (doc.getSeleGrip() != null)
            {
                // A click off an active button grip calls Reduction. A click on it goes to the
                // grip, whose MouseDown result decides between Reduction and a plain redraw.
                if (doc.getSeleGrip().isButton)
                {
                    pt2 = doc.FormPoint(doc.getSeleGrip().Point);
                    if (doc.getSeleGrip().Pick(pt,pt2))
                    {
                        if (doc.getSeleGrip().MouseDown (pt, pt2))
                        {
                            Doc.Reduction();
                        }
                        else
                        {
                            Doc.Draw();
                        }
                        return true;
                    }
                    else
                    {
                        Doc.Reduction();
                        return true;
                    }
                }
                else
                {
                    // The second click of a normal grip drag commits it. Like InputString, it
                    // records a RevokeModify before the move and always ends the drag.
                    Doc.SetCursor (0);
                    SetInput(false);
                    Vector3d dd = Doc.FindPoint() - Doc.getSeleGrip().Point;
                    Doc.OpenFindPoint(false);

                    if (dd.LengthSqrd() > 1)
                    {
                        Doc.StartRecord();
                        dt = Revoke.GetArray(Doc.getSeleGrip().entity);
                        Doc.AddRecord(new RevokeModify (Doc.getSeleGrip().entity, dt));
                        Doc.getSeleGrip().entity.MoveGripPoints(Doc.getSeleGrip(), dd);
                        Doc.EndRecord();
                        Doc.Created(Doc.getSeleGrip().entity);
                    }



                    Doc.DynamicEntity = null;
                    Doc.setSeleGrip(null);
                    Doc.UpdateGrips ();
                    Doc.Draw();
                    return true;
                }
            }
            if (doc.SeleGrip(pt))
            {
                if (doc.getSeleGrip().isButton)
                {
                    pt3 = doc.FormPoint(doc.getSeleGrip().Point);

                    if (doc.getSeleGrip().MouseDown(pt, pt3))
                    {
                        Doc.Reduction();
                    }
                    else
                    {
                        Doc.Draw();
                    }
                }
                else
                {
                    // First click on a normal grip: typed input is accepted and point finding is
                    // switched on, so MouseMove can preview and the next click or InputString can
                    // commit.
                    SetInput(true);
                    Doc.SetCursor (2);
                    doc.OpenFindPoint(true);
                }
                return true;
            }
            return false;
        }//end sub
        /// <summary>
        /// Hover hit test run on a thread pool thread. It walks ShowEntityS from the end, stops
        /// after about 10 ms of TickCount, and also stops if the count changes or indexing throws
        /// while the list is being read. A redraw is requested when an entity is found or when one
        /// was hovered before, so an old highlight can also be cleared.
        /// </summary>
        private void MouseEntity(object ob)
        {
            Entity e;
            e = null;
            int ll;
            GeometryPick g = null;
            ll = 0;
            int stm, num;
            System.Drawing.Point pt, pt2;
            System.Drawing.Rectangle rt1, rt2;
            
            

            bool suc = Doc.MouseEntity != null;
            Doc.MouseEntity = null;
            object[] obs = null;
            System.Action< SnowDraw> fn = null;

            System.Drawing.Point pt0 = Doc.MousePt;
            
            pt2 = new System.Drawing.Point(pt0.X + SnowDraw.SELEBOX, pt0.Y + SnowDraw.SELEBOX);
            pt = new System.Drawing.Point(pt0.X - SnowDraw.SELEBOX, pt0.Y - SnowDraw.SELEBOX);
            rt2 = Doc.ClientRectangle;
            rt1 = Doc.ClientRectangle;
            


            g = new GeometryPick(Doc.DimTypeS, Doc.projMatrax, Doc.modelMatrax, rt1.Width, rt2.Height, false, pt, pt2);
            stm = System.Environment.TickCount + 10;

            num = Doc.ShowEntityS.Count;
            for (ll = num - 1; ll >= 0; ll--)
            {
                if (System.Environment.TickCount > stm)
                {
                    break;
                }
                if (num != Doc.ShowEntityS.Count)
                {
                    break;
                }
                try
                {
                    e = Doc.ShowEntityS[ll];
                }
                catch
                {
                    break;
                }
                if (e == null)
                {
                    break;
                }
                if (e.Visible)
                {
                    continue;
                }
                // The entity draws into a GeometryPick built from the pick square, and isOK
                // reports whether that counted as a hit.
                e.Draw(g);
                if (g.isOK())
                {
                    Doc.MouseEntity = e;
                    suc = true;
                    break;
                }
            }
            if (suc)
            {
                // Combining with a null delegate yields just SnowDraw._Draw, which Doc.Invoke then
                // runs with Doc as its single argument.
                fn = (System.Action< SnowDraw>)System.Delegate.Combine(fn, new System.Action<SnowDraw>(SnowDraw._Draw));
                obs = new object[] { Doc };
                Doc.Invoke(fn, obs);

            }



        }

        
        

    }//end of class



    /// <summary>
    /// Text editing tool. A left click selects at the point and calls Reduction unless FindTextBox
    /// reports a text box, and a right click calls Reduction. The empty overrides switch off the
    /// base tool's grip, double-click and typed-input handling while this tool is active.
    /// </summary>
    class TooL_EditText : ToolBase
    {
        public TooL_EditText()
        {
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Initialization()
        {
            // Sets cursor 1 and the prompt shown while waiting for a text pick.
            Doc.SetCursor (1);
            Doc.SetMouseString3("选择文字");
            return true;
        }
        public override  void LMouseDown(Point pt)
        {
             

             Doc.SeleEntity(pt,null);
            
            if( Doc.FindTextBox()==false ){
                Doc.Reduction();
            }


        }

        public override void RMouseDown(Point pt)
        {
            Doc.Reduction();
        }

        public override void LoseFocus()
        {
        }

        public override void MouseDoubleClick(System.Windows.Forms.MouseEventArgs e)
        {
        }

        public override void InputString(string txt)
        {
        }
    }
    

}//end of namespace

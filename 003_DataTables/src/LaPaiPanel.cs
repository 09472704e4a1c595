/*
 * An interactive canvas that draws a white page sized by CRegBox with a list of LaPaiMember shapes
 * on it, and supports panning, cursor-anchored zoom, selection, drag editing, placing a new
 * member, and binary save and load. Screen and page coordinates are linked by the scale s and the
 * translation offset of mtrx, and FormToPoint and PointToForm convert between them. Mouse-down
 * picks the mode (placing showmember, picking a member, or grabbing the selection's handle),
 * mouse-move applies it, and mouse-up commits a placed member. Most changes end with Draw, which
 * paints straight to the screen through a buffer. A linked PropertyGrid shows the selection, or
 * CRegBox when nothing is selected, and its edits trigger a redraw.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.IO;

namespace DataTables
{
    public class LaPaiPanel : UserControl
    {
        public CRegBox CRegBox = new CRegBox();
        
        /// <summary>
        /// Page-space corners of the placement rectangle: gsspoint stays at the press point while
        /// gseepoint follows the drag, and Draw outlines the box between them.
        /// </summary>
        PointF gsspoint, gseepoint;
        
        /// <summary>
        /// Write-only. Assigning the same grid again changes nothing; any other value is stored
        /// and, if non-null, subscribed to so that property edits redraw the canvas.
        /// </summary>
        public PropertyGrid PropertyGrid 
        { 
            set 
            { 
                if (t == null || value == null || !t.Equals(value)) 
                {
                    t = value;
                    if (t != null) t.PropertyValueChanged += new PropertyValueChangedEventHandler(PropertyGrid_PropertyValueChanged);
                }
            } 
        }
        PropertyGrid t;
        
        /// <summary>
        /// Holds only translations (identity, ShowAll's centring, pan and zoom shifts); the scale
        /// lives in s, so the coordinate helpers read only OffsetX and OffsetY.
        /// </summary>
        Matrix mtrx = new Matrix();
        
        float s = 1;
        
        public List<LaPaiMember> MemberS = new List<LaPaiMember>();
        
        LaPaiMember showmember = null;
        public LaPaiMember ShowMember { 
            get {
                return showmember;
            }
            // The redraw runs before the new value is stored, so it clears the selection
            // highlight, and the new member first appears on the next Draw. Both corners collapse
            // to the member's Spoint, so no outline shows until a drag.
            set { 
                actionfun = null;
                if (SelectObj != null) SelectObj.Sele = false;
                SelectObj = null;
                Draw(); 
                showmember = value; 
                gsspoint = gseepoint = showmember != null ? showmember.Spoint : new PointF(); 
            } 
        }
        
        Point staPoint = new Point();
        
        /// <summary>
        /// Screen anchor of a left-button drag; it is advanced as offsets are applied, so each move
        /// uses only the distance not yet applied.
        /// </summary>
        PointF gsPoint = new PointF();
        
        public LaPaiMember selectObj = null;
        
        /// <summary>
        /// Handle action returned by GetFunc for the grabbed part of the selection; it takes a
        /// page-space offset and may change it to report how much it used.
        /// </summary>
        Action<MPoint> actionfun = null;
        
        private IContainer components = null;
        
        public LaPaiPanel()
        {
            InitializeComponent();
            
            // Opaque stops background erasing, because Draw clears and repaints the whole client
            // area itself.
            this.SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.Opaque, true);
        }
        
        void PropertyGrid_PropertyValueChanged(object sender, PropertyValueChangedEventArgs e)
        {
            Draw();
        }
        
        public void Draw()
        {
            // Tiny sizes are skipped; ShowAll uses the same limit so that its 20-pixel margin
            // cannot give a zero or negative scale.
            if (Width < 50 || Height < 50) return;
            
            // A fresh buffer over CreateGraphics is filled and rendered in one step, so Draw can
            // be called from mouse and key handlers, not only from Paint.
            using (BufferedGraphics bg = BufferedGraphicsManager.Current.Allocate(CreateGraphics(), ClientRectangle))
            {
                Graphics g = bg.Graphics;
                g.Clear(BackColor);
                
                g.Transform = mtrx;
                GraphicsContainer s1 = g.BeginContainer();
                
                // Geometry is multiplied by s by hand (members get s too), because the transform
                // only translates.
                g.FillRectangle(new SolidBrush(Color.White), 0, 0, CRegBox.width * s, CRegBox.height * s);
                
                foreach (LaPaiMember m in MemberS)
                {
                    m.Draw(g, s);
                }
                
                if (showmember != null) 
                {
                    showmember.Draw(g, s);
                    
                    // Normalises the two corners to a top-left point and a size, so a drag in any
                    // direction works: (30,10) and (10,40) give origin (10,10) and size 20×30.
                    float Sx = Math.Min(gseepoint.X, gsspoint.X), Sy = Math.Min(gseepoint.Y, gsspoint.Y);
                    float Ex = Math.Max(gseepoint.X, gsspoint.X) - Sx, Ey = Math.Max(gseepoint.Y, gsspoint.Y) - Sy;
                    if (Ex > 0 || Ey > 0) 
                    {
                        g.DrawRectangle(new Pen(Color.FromArgb(105, 105, 105), 2), Sx * s, Sy * s, Ex * s, Ey * s);
                    }
                }
                
                g.EndContainer(s1);
                
                bg.Render();
            }
        }

        public void ShowAll()
        {
            if (Width < 50 || Height < 50) return;
            
            // Fits the page inside the control with a 10-pixel margin on each side, then centres
            // it with a translation.
            s = Math.Min((Width - 20) / CRegBox.width, (Height - 20) / CRegBox.height);
            mtrx = new Matrix();
            
            float x = (Width - CRegBox.width * s) * 0.5f, y = (Height - CRegBox.height * s) * 0.5f;
            mtrx.Translate(x, y);
        }
        
        void LaPaiPanel_Paint(object sender, PaintEventArgs e)
        {
            Draw();
        }
        
        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            
            // Zoom keeps the page point under the cursor fixed. At offset 0, s 1 and cursor
            // (100,50), zooming in to s 1.5 maps that point to (150,75), so a (-50,-25) shift
            // brings it back under the cursor. As 1.5×0.67 is 1.005, zooming in and out again
            // leaves a slight drift.
            PointF ptf = FormToPoint(e.Location);
            
            s *= (e.Delta > 0 ? 1.5f : 0.67f);
            
            Point pt = PointToForm(ptf);
            Matrix m1 = new Matrix(1, 0, 0, 1, e.X - pt.X, e.Y - pt.Y);
            mtrx.Multiply(m1, MatrixOrder.Prepend);
            
            Draw();
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            // Only a middle-button double-click resets the view; other buttons only reach the base
            // handler.
            bool showbool = !(e.Button == MouseButtons.Middle);
            
            if (!showbool)
            {
                ShowAll();
                Draw();
            }
            
            base.OnMouseDoubleClick(e);
        }
        
        LaPaiMember SelectObj { 
            get { 
                return selectObj;
            } 
            // Mirrors the selection into the grid, showing CRegBox when nothing is selected.
            // Writing the field selectObj directly skips this.
            set {
                selectObj = value;
                
                if (t == null) return;
                
                t.SelectedObject = (selectObj == null ? (object)CRegBox : selectObj);
            }
        }
        
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            
            if (e.Button == MouseButtons.Middle)
            {
                // Stores the pan anchor; OnMouseMove moves the view by the distance from it.
                staPoint = e.Location;
            }
            
            if (e.Button == MouseButtons.Left)
            {
                if (showmember == null)
                {
                    actionfun = null;
                    gsPoint = e.Location;
                    
                    PointF pt = FormToPoint(e.Location);
                    // Hit tolerance of 10 screen pixels in page units, e.g. 5 units at s = 2.
                    float w1 = 10 / s;
                    
                    // With no selection, the topmost hit is selected. A hit on the current
                    // selection grabs the handle action for that spot without redrawing. A miss
                    // deselects and tries a new pick.
                    if (SelectObj == null)
                    {
                        SelectObj = FindMember(pt, w1);
                        if (SelectObj != null) SelectObj.Sele = true;
                        Draw();
                    }
                    else if (SelectObj.Select(pt, w1))
                    {
                        actionfun = SelectObj.GetFunc(pt, w1);
                    }
                    else
                    {
                        SelectObj.Sele = false;
                        SelectObj = FindMember(pt, w1);
                        if (SelectObj != null) SelectObj.Sele = true;
                        Draw();
                    }
                }
                else
                {
                    // Placement mode: the rectangle collapses to the press point before the drag
                    // grows it.
                    gseepoint = FormToPoint(e.Location);
                    gsspoint = gseepoint;
                    Draw();
                }
                return;
            }
            
            if (e.Button == MouseButtons.Right)
            {
                // Right button cancels a pending placement.
                if (showmember != null) ShowMember = null;
            }
        }
        
        LaPaiMember FindMember(PointF pt, float w)
        {
            // Searches from the end, because Draw paints in list order and the last member lies on
            // top.
            for (int i = MemberS.Count - 1; i >= 0; i--)
            {
                if (MemberS[i].Select(pt, w)) return MemberS[i];
            }
            return null;
        }
        
        void UpdateCursor(PointF pt, float w)
        {
            // Only sets SizeAll; OnMouseMove resets the cursor to Default first.
            if (FindMember(pt, w) != null) this.Cursor = Cursors.SizeAll;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Middle)
            {
                Matrix m1 = new Matrix(1, 0, 0, 1, e.X - staPoint.X, e.Y - staPoint.Y);
                mtrx.Multiply(m1, MatrixOrder.Prepend);
                staPoint = e.Location;
                Draw();
            }
            else if (e.Button == MouseButtons.Left)
            {
                if (showmember != null)
                {
                    // The member moves so its Spoint follows the cursor, keeping its size, while
                    // gsspoint stays put, so the outline spans from the press point to the cursor.
                    gseepoint = FormToPoint(e.Location);
                    showmember.Epoint = new PointF(gseepoint.X + showmember.Width, gseepoint.Y + showmember.Heigth);
                    showmember.Spoint = gseepoint;
                    Draw();
                }
                else
                {
                    // Offsets in page units; moves of 2 units or less are ignored, which is 8
                    // screen pixels at s = 4.
                    float x = (e.X - gsPoint.X) / s, y = (e.Y - gsPoint.Y) / s;
                    if (Math.Abs(x) > 2 || Math.Abs(y) > 2)
                    {
                        if (actionfun != null)
                        {
                            MPoint mpt = new MPoint(x, y);
                            actionfun(mpt);
                            // The anchor advances only by the part the action used, so the rest
                            // carries to the next move.
                            gsPoint.X += mpt.X * s;
                            gsPoint.Y += mpt.Y * s;
                            Draw();
                        }
                        else if (SelectObj != null)
                        {
                            SelectObj.Move(x, y);
                            // A plain move applies the whole offset, so the anchor jumps to the
                            // cursor.
                            gsPoint = e.Location;
                            Draw();
                        }
                    }
                }
            }
            else if (showmember != null)
            {
                // With no button held, the pending member follows the cursor as a preview.
                PointF pt = FormToPoint(e.Location);
                showmember.Epoint = new PointF(pt.X + showmember.Width, pt.Y + showmember.Heigth);
                showmember.Spoint = pt;
                Draw();
            }
            else
            {
                this.Cursor = Cursors.Default;
                
                PointF pt = FormToPoint(e.Location);
                float w = 10 / s;
                if (SelectObj != null && SelectObj.Select(pt, w))
                {
                    this.Cursor = SelectObj.GetCursor(pt, w);
                }
                else UpdateCursor(pt, w);
            }
            
            base.OnMouseMove(e);
        }
        
        protected override void OnMouseUp(MouseEventArgs e)
        {
            // Setting the grid's object to itself makes it show values changed by a drag.
            if (t != null) t.SelectedObject = t.SelectedObject;
            
            if (showmember != null)
            {
                // A temporary member measures the dragged rectangle: if it spans more than 10 page
                // units either way, the member takes that rectangle, otherwise it keeps its own
                // size where it was dropped. It is then added and selected.
                LaPaiMember member = new LaPaiMember(gsspoint, gseepoint);
                if (member.Width > 10.0f || member.Heigth > 10.0f) 
                {
                    showmember.SetPoint(gsspoint, gseepoint);
                }
                
                MemberS.Add(showmember);
                SelectObj = showmember;
                SelectObj.Sele = true;
                showmember = null;
                Draw();
            }

            base.OnMouseUp(e);
        }
        
        public PointF FormToPoint(Point pt)
        {
            // Inverse of PointToForm; it uses only the offset and s, so any scale inside mtrx
            // would be ignored.
            return new PointF((pt.X - mtrx.OffsetX) / s, (pt.Y - mtrx.OffsetY) / s);
        }
        
        public Point PointToForm(PointF pt)
        {
            // Truncates to whole pixels, so a round trip through FormToPoint can shift by less
            // than one pixel.
            return new Point((int)(pt.X * s + mtrx.OffsetX),(int)(pt.Y * s + mtrx.OffsetY));
        }
        
        public void Save(string path, string str)
        {
            // Layout: an int 0, CRegBox, the member count, each member, then a trailing string.
            // OpenFile reads it in the same order.
            FileStream file = new FileStream(path, FileMode.Create);
            inFile.WriteInt32(file, 0);
            CRegBox.Write(file);
            inFile.WriteInt32(file, MemberS.Count);
            
            foreach (LaPaiMember m in MemberS)
            {
                m.Write(file);
            }
            inFile.WriteString(file, nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(76396));
            file.Close();
        }
        
        public void OpenFile(string path)
        {
            List<LaPaiMember> members = new List<LaPaiMember>();
            
            FileStream file = new FileStream(path, FileMode.Open);
            
            inFile.ReadInt32(file);
            CRegBox box = new CRegBox(file);
            
            int type, count = inFile.ReadInt32(file);
            for (int i = 0; i < count;i++ )
            {
                // OpenFile expects every member record to start with an int type tag; an unknown
                // tag adds nothing and reads no more bytes.
                type = inFile.ReadInt32(file);
                switch (type)
                {
                    case (int)LaPaiType.Rectangle:
                        members.Add(new LaPai_Rectangle(file));
                        break;
                    case (int)LaPaiType.Line:
                        members.Add(new LaPai_Line(file));
                        break;
                    case (int)LaPaiType.String:
                        members.Add(new LaPai_String(file));
                        break;
                    case (int)LaPaiType.Image:
                        members.Add(new LaPai_Image(file));
                        break;
                }
            }
            // The trailing string is read and thrown away.
            inFile.ReadString(file);
            file.Close();
            
            // Members and box replace the current ones only once the whole file is read; then the
            // view is refitted.
            MemberS = members;
            CRegBox = box;
            SelectObj = null;
            showmember = null;
            ShowAll();
            Draw();
        }
        
        protected override bool ProcessDialogKey(Keys keyData)
        {
            bool ret = false;
            
            bool bl = (keyData == Keys.Up) || (keyData == Keys.Down) || (keyData == Keys.Left) || (keyData == Keys.Right); 
            // Keys other than arrows, and any key with nothing selected, go to the base handling.
            if (SelectObj == null || !bl)
            {
                ret = base.ProcessDialogKey(keyData);
                return ret;
            }
            
            switch (keyData)
            {
                // Arrows move the selection by one page unit, whatever the zoom.
                case Keys.Up: { selectObj.Move(0, -1); break; }
                case Keys.Down: { selectObj.Move(0, 1); break; }
                case Keys.Left: { selectObj.Move(-1, 0); break; }
                case Keys.Right: { selectObj.Move(1, 0); break; }
            }
            
            Draw();
            
            return ret;
        }
        
        public void Delete()
        {
            if (selectObj == null) return;
            
            MemberS.Remove(selectObj);
            selectObj.Sele = false;
            // The drag action is cleared too, so a drag in progress cannot act on the removed
            // member.
            actionfun = null;
            SelectObj = null;
            
            Draw();
        }
        
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        
        /// <summary>
        /// Paint is routed to Draw, which repaints the whole canvas.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new SizeF(6F, 12F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Name = nqpOtXOo470rCyblmb.qAu11ncqB4T8O9KPkm.Y1F3i8yoos(76406);
            this.Size = new Size(569, 355);
            this.Paint += new PaintEventHandler(this.LaPaiPanel_Paint);
            this.ResumeLayout(false);
        }
    }
}

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;

namespace Snow
{
    /// <summary>
    /// 实体基类. Visible true means hidden (the draw loops skip it). The base file data is the
    /// colour and the layer; subclasses write theirs after calling the base.
    /// </summary>
    public class Entity
    {
        protected Color mColor = Color.White;
        string mLayer = "";
        SnowDraw doc;

        [Category("基本"), DisplayName("颜色")]
        public Color color
        {
            get { return mColor; }
            set { mColor = value; }
        }

        [Category("基本"), DisplayName("图层"), TypeConverter(typeof(WuliliangConverter))]
        public string Layer
        {
            get { return mLayer; }
            set { mLayer = value ?? ""; }
        }

        [Browsable(false)]
        public bool Visible { get; set; }

        [Browsable(false)]
        public bool isSelected { get; set; }

        public SnowDraw Doc()
        {
            return doc;
        }

        public void setDoc(SnowDraw d)
        {
            doc = d;
        }

        /// <summary>通知文档本实体已改变</summary>
        public void Created()
        {
            if (doc != null)
                doc.Created(this);
        }

        /// <summary>A new entity of the same type and state, by a file round trip.</summary>
        public Entity Copy()
        {
            SnowFile f = new SnowFile();
            WriteFiele(f);
            Entity e = (Entity)Activator.CreateInstance(GetType(), true);
            f.Position = 0;
            e.ReadFiele(f);
            e.doc = doc;
            e.CreatedEvent();
            return e;
        }

        public virtual void Draw(Geometry g)
        {
        }

        public virtual void GetGripPoints(List<Grip> grips)
        {
        }

        public virtual void MoveGripPoints(Grip g, Vector3d v)
        {
        }

        public virtual void Transform(Matrax3d m)
        {
        }

        public virtual void WriteFiele(SnowFile f)
        {
            f.WriteColor(mColor);
            f.WriteString(mLayer);
        }

        public virtual void ReadFiele(SnowFile f)
        {
            mColor = f.ReadColor();
            mLayer = f.ReadString();
        }

        /// <summary>输入的文字 for the text tag data; true when taken</summary>
        public virtual bool ReceiveInput(string txt, object data)
        {
            return false;
        }

        public virtual bool DoubleClickEdit()
        {
            return false;
        }

        /// <summary>Rebuilds what is derived from the entity's data.</summary>
        public virtual void CreatedEvent()
        {
        }

        /// <summary>分解 into the primitives it draws; false when it is one already.</summary>
        public virtual bool Explode(List<Entity> es)
        {
            ExplodeGeometry g = new ExplodeGeometry(doc == null ? null : doc.DimTypeS);
            g.SetColor(mColor);
            Draw(g);
            if (g.EntityS.Count == 0 || (g.EntityS.Count == 1 && g.EntityS[0].GetType() == GetType()))
                return false;
            foreach (Entity e in g.EntityS)
                e.Layer = mLayer;
            es.AddRange(g.EntityS);
            return true;
        }
    }

    /// <summary>A stored entity of an unregistered type: kept in place, never drawn.</summary>
    public class UnknownEntity : Entity
    {
    }
}

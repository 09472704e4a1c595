/*
 * Undo records for drawing entities. Each Revoke subclass captures one change, and its Fallback
 * applies the reverse change to the document and returns a new record that would redo it.
 * RevokeModify keeps the entity's serialized bytes, RevokeRemove re-inserts an entity at its old
 * index, and RevokeAdd removes it again. RevokeList holds one batch together with the view matrix
 * and zoom, and Pop replays the batch from last to first, collecting the inverse records into a
 * new list that can be popped the same way.
 */
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Snow
{
    public class Revoke
    {

        internal Entity entity;

        internal Revoke()
        {
        }
        
        /// <summary>
        /// The base record changes nothing and answers with another empty record, so undoing a
        /// no-op stays a no-op.
        /// </summary>
        internal  virtual Revoke  Fallback(SnowDraw doc)
        {
            return new Revoke();
        }

        /// <summary>
        /// Serializes the entity with WriteFiele into a fresh SnowFile and returns the stream's
        /// buffer. Callers take this snapshot before editing, so a RevokeModify can later restore
        /// it.
        /// </summary>
        public static byte[] GetArray(Entity e) {
            SnowFile file = null;

            byte[] dt = null;
            file = new SnowFile();

            e.WriteFiele(file);
            dt=file.GetBuffer();

            file.Close();
            
            if (file != null) {
                (file as IDisposable)?.Dispose();
            }
            return dt;
        }


    }

    public class RevokeModify:Revoke
    {
        internal byte[] Data;
        public RevokeModify(Entity  e,byte[] dt)
        {
            entity = e;
            Data = dt;
        }
        public RevokeModify(Entity e) {
            SnowFile file=null;
            entity = e;
            file = new SnowFile();

            e.WriteFiele(file);

            Data = file.GetBuffer();
            file.Close();
            if (file != null)
            {
                (file as IDisposable)?.Dispose();
            }
            
        }
        /// <summary>
        /// The current state is captured into rev before Data is read back into the entity. In the
        /// other order the redo record would hold the restored state instead of the one being
        /// undone.
        /// </summary>
        internal override Revoke Fallback(SnowDraw doc)
        {
            SnowFile file;
            file = null;
            RevokeModify rev=null;
            rev = new RevokeModify(entity);

            file = new SnowFile(Data);
            entity.ReadFiele(file);
            entity.CreatedEvent();
            file.Close();
            if (file != null) {
                (file as IDisposable)?.Dispose();
            }
            return rev;

        }


    }

    class RevokeRemove:Revoke
    {
        public int Index;
        public RevokeRemove(Entity e,int i)
        {
            entity = e;
            Index = i;
        }
        internal override Revoke Fallback(SnowDraw doc)
        {
            doc.Revoke_AddEntity(entity, Index);
            return new RevokeAdd(entity);
        }
    }

    class RevokeAdd:Revoke
    {
        public RevokeAdd(Entity e)
        {
            entity = e;
        }
        internal override Revoke Fallback(SnowDraw doc)
        {
            int v;
            v = doc.Revoke_Remove(entity);
            // A negative index means Revoke_Remove did not remove the entity, so an empty record
            // is returned instead of one that would re-insert it.
            if (v < 0)
            {
                return  new Revoke();
            }
            else
            {
                return new RevokeRemove(entity,v);
            }
        }
    }

    [DefaultMember("Item")]
    class RevokeList:List<Revoke>
    {
        public Matrax3d modelMatrax;
        public double ZoomNum;
        public RevokeList(Matrax3d m, double z)
        {
            modelMatrax = m;
            ZoomNum = z;
        }
        public RevokeList Pop(SnowDraw doc)
        {
            
            int cc ;
            RevokeList v=null;
            if (Count == 0)
            {
                return null;
            }
            else
            {
                 v = new RevokeList(modelMatrax, ZoomNum);

                 // Walks backward so the newest change is undone first; the inverses land in v in
                 // reverse order, which is the order a later Pop of v needs.
                 for (cc = Count - 1; cc >=0; cc--)
                 {
                     v.Add(this[cc].Fallback(doc));
                 }
                return v;
            }
        }
    }



}//end

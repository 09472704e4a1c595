/*
 * Supplies a property grid's drop-down list of strings, fetched at run time from the document of
 * the entity being edited. GetStandardValues treats context.Instance as an Entity, and GetListAll
 * uses reflection to find a public GetListAll(List<string>) method on that entity's document and
 * calls it to fill the list. With no document, or no such method, the list stays empty.
 */
namespace Snow
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing.Design;
    using System.IO.Compression;
    using System.Runtime.InteropServices;
    using System.Runtime.Versioning;

    internal class WuliliangConverter : StringConverter
    {

        /// <summary>
        /// Returning true tells the grid to show a drop-down for this property.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            bool supported = true;
            return supported;
        }

        /// <summary>
        /// Looks the method up on the document's runtime type, so any document type that has a
        /// matching public method can supply the entries.
        /// </summary>
        public void GetListAll(Entity e, List<string> ls)
        {
            Type[] paraTypes;
            System.Reflection.MethodInfo me;
            paraTypes=null;
            me = null;
            object[] paras;
            paras = null;
            if (e.Doc() == null)
                return;
            paraTypes = new Type[1] { typeof(List<string>) };
            me = e.Doc().GetType().GetMethod("GetListAll", paraTypes);
            if (me != null)
            {
                paras = new object[1] { ls };
                me.Invoke(e.Doc(), paras);
            }
        }
        
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            List<string> list;
            Entity em=null;
            list = null;
            // The edited instance must be an Entity, or the cast fails.
            em = (Entity)context.Instance;
            list = new List<string>();
            this.GetListAll(em, list);
          
            var values = new TypeConverter.StandardValuesCollection(list.ToArray());
            return values;
        }
        //组合框是否可修改
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
        {
            bool exclusive = true;
            return exclusive;
        }
    }

}

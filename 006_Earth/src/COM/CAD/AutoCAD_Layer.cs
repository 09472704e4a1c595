/*
 * Wraps a CAD layer collection and single layers as late-bound objects. The C_Layers indexers look
 * a layer up by position or by name through the COM Item call. Each access builds a new C_Layer
 * around the returned object. C_Layer.Color decodes the layer's color object much as
 * C_Entity.Color does, minus the layer lookup.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace Earth.COM.CAD
{
    public class C_Layer : C_Object
    {
    #region Ctor
        internal C_Layer(object c)
            : base()
        {
            this.CadObj = c;
        }
    #endregion
        public EntityColor Color
        {
            get
            {
                object c = GetObject("Color");
                int v = Conversions.ToInteger(NewLateBinding.LateGet(c, null, "ColorMethod", null, null, null, null));
                long l = Conversions.ToLong(NewLateBinding.LateGet(c, null, "Color", null, null, null, null));
                // Method 195 is mapped through C_Utility.ColorIndexes; 194 and all others keep the
                // raw Color value narrowed to int.
                switch (v)
                {
                    case 194: return new EntityColor(194, (int)l);
                    case 195:
                        int index = Conversions.ToInteger(NewLateBinding.LateGet(c, null, "ColorIndex", null, null, null, null));
                        return new EntityColor(195, C_Utility.ColorIndexes[index]);
                    default: return new EntityColor(v, (int)l);
                }
            }
        }
    }
    public class C_Layers : C_Object
    {
        internal C_Layers(object c) : base() { this.CadObj = c; }
        public int Count { get { return Conversions.ToInteger(LateGet("Count")); } }
        /// <summary>
        /// Each indexer call performs a fresh COM lookup, so two reads of one index give two
        /// distinct wrapper objects.
        /// </summary>
        public C_Layer this[int index]
        {
            get { return new C_Layer(GetObject("Item", index)); }
        }
        public C_Layer this[string index]
        {
            get { return new C_Layer(GetObject("Item", index)); }
        }
    }
}

/*
 * Starts a startup routine and serves bitmaps from the embedded resource set
 * "Properties.LocalizedResources". AppBootstrap and the static constructor of LocalizedResources
 * both run AppLauncher.LicenseInitializer.kLjw4iIsCLsZtxc4lksN0j before their other members are
 * used. Every bitmap accessor shares one lazily created ResourceManager and one culture field,
 * looks up its image by a fixed key and casts the result to Bitmap. Calling SetCulture changes the
 * culture used by every later lookup.
 */
using System.Runtime.CompilerServices;
using System.Resources;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using System.Globalization;
using FilesList;
using Properties;
using DataTables;

namespace Startup
{
    /// <summary>
    /// The static constructor guarantees the startup call runs once, before the first access to any
    /// static member of this class.
    /// </summary>
    internal static class AppBootstrap
    {  [ MethodImpl ( MethodImplOptions.NoInlining ) ]
        static AppBootstrap()
        {
            Initialize();
        }

        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
    internal static void Initialize()
        {
            // This is the same call InitializeModule makes, so whichever of the two classes is
            // touched first triggers it.
            AppLauncher.LicenseInitializer.kLjw4iIsCLsZtxc4lksN0j();
        }
    }
}


namespace Properties
{
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    internal partial class LocalizedResources
    {
          /// <summary>
          /// Typed as object and cast back on each read, so the getter keeps returning the
          /// ResourceManager it created on first access.
          /// </summary>
          private static object _resourceMan;
        /// <summary>
        /// Stays null until SetCulture is called; a null culture makes ResourceManager.GetObject
        /// use the current UI culture.
        /// </summary>
        private static object xyzCulture;
        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
    internal LocalizedResources()
        {
            // InitializeCore runs before c7d7iRNf0tCcBObSaC receives this instance, so that order
            // holds for every new instance.
            InitializeCore();
            c7d7iRNf0tCcBObSaC ( this ) ;
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager
        {    [ MethodImpl ( MethodImplOptions.NoInlining ) ]
            get
            {
                  // Only the first access creates the manager, and later calls reuse it; the check
                  // has no lock, so simultaneous first accesses can each build one.
                  if ( object.ReferenceEquals ( _resourceMan , null ) )
                {
                    // The base name must match the embedded resource's name and the assembly that
                    // holds it, or every later lookup fails with MissingManifestResourceException.
                    _resourceMan = new global::System.Resources.ResourceManager ( "Properties.LocalizedResources" , typeof ( LocalizedResources ).Assembly ) ;
                }
                return (global::System.Resources.ResourceManager)_resourceMan;
            }
        }
        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
        internal static global::System.Globalization.CultureInfo GetCulture()
        {
            // Returns null before SetCulture is called; if a non-CultureInfo value was stored,
            // this cast throws InvalidCastException.
            return (global::System.Globalization.CultureInfo)xyzCulture;
        }
        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
        internal static void SetCulture(object value)
        {
            // Any object is accepted here, but each lookup casts it to CultureInfo, so only a
            // CultureInfo or null keeps the bitmap accessors working.
            xyzCulture = value;
        }
        internal static Bitmap 删除
        {  [ MethodImpl ( MethodImplOptions.NoInlining ) ]
            get
            {
                // GetObject returns null for a missing key, and the cast then yields null; a
                // non-Bitmap resource under the key makes the cast throw instead.
                object obj = ResourceManager.GetObject("删除", (CultureInfo)xyzCulture);
                return ((Bitmap)(obj));
            }
        }
        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
        internal static Bitmap LoadBitmap8()
        {
            // The LoadBitmap methods differ from the named properties only in calling style; each
            // performs the same lookup and cast, with its own fixed key.
            object obj = ResourceManager.GetObject("按栋生成号", (CultureInfo)xyzCulture);
            return ((Bitmap)(obj));
        }
        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
        internal static Bitmap LoadBitmap18()
        {
            object obj = ResourceManager.GetObject("按楼层生成号", (CultureInfo)xyzCulture);
            return ((Bitmap)(obj));
        }
        internal static Bitmap 复制
        {  [ MethodImpl ( MethodImplOptions.NoInlining ) ]
            get
            {
                object obj = ResourceManager.GetObject("复制", (CultureInfo)xyzCulture);
                return ((Bitmap)(obj));
            }
        }
        internal static Bitmap 新增栋号
        {  [ MethodImpl ( MethodImplOptions.NoInlining ) ]
            get
            {
                object obj = ResourceManager.GetObject("新增栋号", (CultureInfo)xyzCulture);
                return ((Bitmap)(obj));
            }
        }
        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
        internal static Bitmap LoadBitmap48()
        {
            object obj = ResourceManager.GetObject("按面生成号", (CultureInfo)xyzCulture);
            return ((Bitmap)(obj));
        }
        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
        internal static Bitmap LoadBitmap56()
        {
            object obj = ResourceManager.GetObject("部件缩略图标01", (CultureInfo)xyzCulture);
            return ((Bitmap)(obj));
        }
        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
        internal static Bitmap LoadBitmap66()
        {
            object obj = ResourceManager.GetObject("插入开关-00", (CultureInfo)xyzCulture);
            return ((Bitmap)(obj));
        }
        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
        internal static Bitmap LoadBitmap76()
        {
            object obj = ResourceManager.GetObject("插入开关-01", (CultureInfo)xyzCulture);
            return ((Bitmap)(obj));
        }
        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
        internal static Bitmap LoadBitmap86()
        {
            object obj = ResourceManager.GetObject("插入开关-02", (CultureInfo)xyzCulture);
            return ((Bitmap)(obj));
        }
        internal static Bitmap 粘贴
        {  [ MethodImpl ( MethodImplOptions.NoInlining ) ]
            get
            {
                object obj = ResourceManager.GetObject("粘贴", (CultureInfo)xyzCulture);
                return ((Bitmap)(obj));
            }
        }
        internal static Bitmap 统计
        {  [ MethodImpl ( MethodImplOptions.NoInlining ) ]
            get
            {
                object obj = ResourceManager.GetObject("统计", (CultureInfo)xyzCulture);
                return ((Bitmap)(obj));
            }
        }
        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
        internal static Bitmap LoadBitmap112()
        {
            object obj = ResourceManager.GetObject("统计-00", (CultureInfo)xyzCulture);
            return ((Bitmap)(obj));
        }
        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
        internal static Bitmap LoadBitmap120()
        {
            object obj = ResourceManager.GetObject("统计-01", (CultureInfo)xyzCulture);
            return ((Bitmap)(obj));
        }
        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
        static LocalizedResources()
        {
            // Because this runs before any static member is first used, the startup call has
            // already happened when ResourceManager is first read.
            InitializeModule();
        }

        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
    internal static void InitializeCore()
        {
            // Runs at the start of every instance construction, not once per type like
            // InitializeModule.
            ApplicationBootstrap.ControlSetup.fMoNlwZzycM84();
        }

        [ MethodImpl ( MethodImplOptions.NoInlining ) ]
        internal static void InitializeModule()
        {
            AppLauncher.LicenseInitializer.kLjw4iIsCLsZtxc4lksN0j();
        }
    }
}

/*
 * Holds two integer values, Num and Name, each read and written straight through a property.
 * Before any instance exists, the static constructor runs InitializeType. Each new object then
 * runs InitializeInstance and after that NvqBQgVQNQmWwp7A7V2.
 */
using System.Data.OleDb;

public partial class model
{
    int num;

    /// <summary>
    /// Despite its name, name stores an int, so Name exposes a number.
    /// </summary>
    int name;

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public model()
    {
        InitializeInstance();



        // Receives the instance while num and name still hold their default 0, since the
        // constructor sets neither.
        NvqBQgVQNQmWwp7A7V2(this);
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    static model() => InitializeType();

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    internal static bool IsEnabled() => true;

    public int Name
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        get
        {
            return name;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        set
        {
            // Stores any int, including zero or negatives, without checks.
            name = value;
        }
    }

    public int Num
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        get
        {
            return num;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        set
        {
            num = value;
        }
    }
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    internal static bool IsDisabled() => false;

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    internal static void InitializeInstance()
    {
        EpkahdCADRClmWgnBj.GkVowXBPnTbBoKFRY0.WV3fgx4ze5QjN();
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    internal static void InitializeType()
    {
        sq7VOL7ehuVG45IX8w.H2Lqfk3fCQ95a2vEtd.kLjw4iIsCLsZtxc4lksN0j();
    }
}

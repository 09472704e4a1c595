// Stand-in of the licence module that 010_Publics (and 008_E) load from their own resources with
// Assembly.Load; the original is not in the repo. It holds only the members their code calls, and
// answers every licence question as unlicensed: nothing here passes a check.

/// <summary>
/// Registration questions (010 Methods.getInof).
/// </summary>
public class PrimaryType
{
    /// <summary>
    /// The registration fields: [0] the registration state, [1] the registration code.
    /// Unlicensed: state 0 and no code.
    /// </summary>
    public string[] InForm()
    {
        return new string[] { "0", "" };
    }
}

/// <summary>
/// What 010 Methods.ComputeStatusCode runs when the licence server answers 2; no server answers.
/// </summary>
public class SecondaryType
{
    public void SecondaryMethod()
    {
    }
}

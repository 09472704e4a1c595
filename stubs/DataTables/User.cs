// Stand-in of the outside helper class `User` that 003_DataTables names once
// (TableSetupForm.DesignerWrappers.cs, in a wrapper nothing calls). It takes no grid, so it has
// nothing to act on: it does nothing.
public static class User
{
    public static void DataGridViewWhiteSelection() { }
}

/*
 * Gives Acad the short method names used by 008_E, each forwarding its arguments unchanged to a
 * longer-named method and returning that method's result.
 */
using System.Collections;

namespace Publics
{
    public partial class Acad : Methods
    {
        // Names of two voice prompts; their texts are not in the repo.
        private static string NowfontVersion, NowsexType;

        /// <summary>
        /// The list arrives typed as object and is cast here; anything other than an ArrayList
        /// throws InvalidCastException.
        /// </summary>
        internal static void AddToArrayList(object list, object value)
        {
            ((ArrayList)list).Add(value);
        }

        #region the names 008_E calls
        public bool Activate(GlobalSetup Gsetup)
        {
            return ConnectCAD(Gsetup);
        }

        public int GetInt(string info, int num)
        {
            return PromptInputNumber(info, num);
        }

        public string GetString(string info, string str)
        {
            return PromptInputString(info, str);
        }

        public string[] GetStrings(float bl, float lineW, int color, float bzzg)
        {
            return MB_GetPolyLine_GetAreaLength(bl, lineW, color, bzzg);
        }

        public void Status(int wid)
        {
            SetWindow(wid);
        }
        #endregion
    }
}

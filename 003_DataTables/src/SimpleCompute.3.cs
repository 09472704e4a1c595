using System;
using System.Windows.Forms;
using Publics;
using System.Web.Script.Serialization;
using System.Web;

using nqpOtXOo470rCyblmb;
namespace DataTables
{
    public partial class SimpleCompute : System.Windows.Forms.Form
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void IHpCRhm14(object e, EventArgs f)
        {
            // The same value is checked against three texts in turn. The first match decides, and
            // each branch returns, so only one result is ever written.
            if (nG07ssIC11GJPqlip5L(RGFCiGIJZR4YElaLqR8(NSLO8CbAy), qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3652)))
            {
                JEo4Jd1CZg9qsmaq6fS(zZqeOBenH, "");
                return;
            }

            if (nG07ssIC11GJPqlip5L(RGFCiGIJZR4YElaLqR8(NSLO8CbAy), qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3660)))
            {
                JEo4Jd1CZg9qsmaq6fS(zZqeOBenH, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3668));
                return;
            }

            // Any value other than the three leaves the result untouched.
            if (!nG07ssIC11GJPqlip5L(RGFCiGIJZR4YElaLqR8(NSLO8CbAy), qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3678)))
            {
                return;
            }

            int rowIndex = a54tLEISDQWgk6n2kqF(T1LbqoIR3A4cB56GkRQ(Nw8aHb7YI7));
            // A null at rowIndex returns early, so the result keeps its earlier text.
            if (Rpk0eCIldoJ5J4prrxb(UHRPMaIonc39cdwgiju(Nw8aHb7YI7, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3686), rowIndex)) == null)
            {
                return;
            }

            JEo4Jd1CZg9qsmaq6fS(zZqeOBenH, sVvuG9I09ZpUXrnB4vK((object)WKiB3CIURGITuyj3AsD(VVaaFTHTUm, sVvuG9I09ZpUXrnB4vK(Rpk0eCIldoJ5J4prrxb(UHRPMaIonc39cdwgiju(Nw8aHb7YI7, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3714), rowIndex))), RGFCiGIJZR4YElaLqR8(HSh9cuNPv), ITaHltIpuS5TnwQcNwq(RGFCiGIJZR4YElaLqR8(mO4GC0UFE)))));
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void j2ONQa11R(object e, EventArgs f)
        {
            // Only an exact match takes the first branch. Any other current text goes to the else
            // branch.
            if (nG07ssIC11GJPqlip5L(RGFCiGIJZR4YElaLqR8(A26MxQPI2), qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3742)))
            {
                JEo4Jd1CZg9qsmaq6fS(A26MxQPI2, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3752));
            }
            else
            {
                JEo4Jd1CZg9qsmaq6fS(A26MxQPI2, qAu11ncqB4T8O9KPkm.Y1F3i8yoos(3762));
            }
        }
    }
}

/*
 * Collects bar entries into a list and sends it to another process over a named pipe. Callers call
 * Start, fill the current Block through the setters and the Add/Set methods, then call End, which
 * turns the block into a Hashtable and appends it after a leading marker string. SendOut passes
 * the whole list to a background thread that serializes it with BinaryFormatter to the pipe
 * "Earth.BarDraw.OutData". Every setter and Add method writes to the current block, so each must
 * come between Start and End; only Name may come earlier.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;
using System.IO.Pipes;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security.Principal;
using System.Runtime.CompilerServices;
using Earth.Steel;

namespace Earth.Book
{
    public class BookOutput
    {
        private List<Object> arrL;
        private Block TU;
        private string GJM;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public BookOutput()
        {
            arrL = new List<Object>();
            GJM = "";
            // This marker is always element 0, so a list holding only the marker has no entries.
            arrL.Add("Earth.BookOutput2.0");//起始标志
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Start()
        {
            TU = new Block();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void End()
        {
            if (TU == null) return;
            if (GJM != "")
                TU.GJM = GJM;
            // GetData returns null for an incomplete block, which is then dropped; in that case a
            // pending name stays in GJM for the next block.
            System.Collections.Hashtable n = TU.GetData();
            if (n != null)
            {
                arrL.Add(n);
                GJM = "";
            }
            TU = null;
        }

        public string Name
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                // Set after Start, the name goes to the block at once; set before Start, it waits
                // in GJM and End applies it.
                if (TU != null) { TU.GJM = value; GJM = ""; }
                else GJM = value;
            }
        }
        public JBZJ2 JBZJ
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { TU.JBZJ = value; } 
        }
        public SLJBZJ SLJBZJ
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { TU.JBZJ = value.JBZJ2; TU.SL = value.SL; } 
        }
        public int SL
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { TU.SL = value; }
        }
        public int JSL
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { TU.JSL = value; }
        }
        public string BeiZhu
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { if (TU.BZ == "") TU.BZ = value.Trim(); else TU.BZ += value.TrimEnd(); }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SetLwg(string t, params int[] ls)
        {
            TU.SPoint = new Book.TypePoint(t, ls);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SetRwg(string t, params int[] ls)
        {
            TU.EPoint = new Book.TypePoint(t, ls);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void AddLength(LENGTH len)
        {
            TU.AddLength(len);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void AddBH(string t)
        {
            TU.BH = t;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void AddLength(int len1, int len2)
        {
            TU.AddLength(len1, len2);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void AddJentou(string typ, int len = 0)
        {
            if (typ != null && typ.Length > 0)
                if (typ[0] == 'T') typ = Text.Replace(typ, 0, '套');
                else if (typ[0] == 'S') typ = Text.Replace(typ, 0, '丝');
                else if (typ[0] == 'F') typ = Text.Replace(typ, 0, '反');
            TU.AddJentou(typ, len);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void AddPoint(double x, double y, double t = 0)
        {
            TU.Points.AddPoint(x, y, t);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SendOut()
        {
            // A count below 2 means only the marker is present, so nothing is sent.
            if (arrL.Count < 2) return;
            Thread th = new Thread(WriteRoes);
            th.IsBackground = true;
            // The thread receives the same list object that End keeps appending to; as a
            // background thread it does not keep the process alive.
            th.Start(arrL);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void WriteRoes(Object data)
        {
            try
            {
                // The server name comes from the "Earth.BarDraw" app setting and defaults to "."
                // for the local machine.
                NamedPipeClientStream PipeClient = new NamedPipeClientStream(System.Configuration.ConfigurationManager.AppSettings["Earth.BarDraw"] ?? ".", "Earth.BarDraw.OutData",
                    PipeDirection.Out, PipeOptions.None, TokenImpersonationLevel.Impersonation);
                // Connect waits up to 5000 ms for the reading side; a timeout or any other error
                // is caught below and dropped, so the caller gets no notice.
                PipeClient.Connect(5000);
                BinaryFormatter f = new BinaryFormatter();
                f.Serialize(PipeClient, data);
                // WaitForPipeDrain blocks until the reader has taken every byte written, before
                // the pipe is disposed.
                PipeClient.WaitForPipeDrain();
                PipeClient.Dispose();
            }
            catch { }
        }
    }
}

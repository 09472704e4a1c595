/*
 * Wraps one native PolyLine2d pointer and releases it through Module1.aym on Dispose.
 * ReleasePolyLine nulls the field afterwards, so further Dispose calls pass nothing on.
 */
using System;

namespace Snow
{
    public class Polygon2d : IDisposable
    {
        private unsafe CALVITOR.PolyLine2d* PL;

        private unsafe void ReleasePolyLine()
        {
            if (PL != null)
            {
                CALVITOR.PolyLine2d* tmp0 = PL;
                if (tmp0 != null)
                    Module1.aym(tmp0, 1u);
                PL = null;
            }
        }

        /// <summary>
        /// Only the disposing path releases the pointer; with false, nothing is freed.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                ReleasePolyLine();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            // 取消对终结器的需要(如果在上面重写了终结器)。
            GC.SuppressFinalize(this);
        }
    }
}

/*
 * Builds one text report of an exception and its whole InnerException chain by recursion. Each
 * level appends a block with its nesting depth, message, stack trace and any Data entries to the
 * text built so far. It then passes that text and the depth plus one to the inner exception, and
 * the innermost level returns the finished string.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
namespace DataTables
{
    /// <summary>
    /// 异常扩展方法
    /// </summary>
    public static class CeShi
    {


        #region ==Exception 扩展方法==

        /// <summary>
        /// 获取异常及其内部异常 StackTrace 信息字符串。
        /// </summary>
        /// <param name="exception">异常</param>
        /// <param name="lastStackTrace">上次追加的 StackTrace 信息字符串。</param>
        /// <param name="exCount">异常计数器，每次递归加 1。</param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string ExtractAllStackTrace(this Exception exception,
       string lastStackTrace = null, int exCount = 1)
        {
            Exception ex = exception;
            // A null starting text becomes empty, so the first call can omit it.
            lastStackTrace = lastStackTrace ?? string.Empty;

            //异常输出样式：
            //[nested depth： 1]
            //Exception Message：...
            //Stack Trace：...
            lastStackTrace += string.Format(
                "\r\n[nested depth： {0}]\r\n" +
                "Exception Message：{1}\r\n" +
                "Stack Trace： \r\n{2}\r\n", exCount, ex.Message, ex.StackTrace);

            //添加 Data 自定义信息
            if (ex.Data != null && ex.Data.Count > 0)
            {
                lastStackTrace += "Exception Data：\r\n";
                IDictionaryEnumerator enumerator = ex.Data.GetEnumerator() as IDictionaryEnumerator;
                {
                    while (enumerator.MoveNext())
                    {
                        DictionaryEntry de = (DictionaryEntry)enumerator.Current;
                        // Each value is read back from Data by its key rather than taken from the
                        // entry.
                        lastStackTrace += string.Format("{0}：{1}\r\n", de.Key, ex.Data[de.Key]);
                    }
                }
            }

            ex = exception.InnerException;

            if (ex != null)
            {
                // Each inner block is preceded by "Inner @ ", and the depth rises by one per
                // level: outer 1, its inner 2.
                return ExtractAllStackTrace(ex, string.Format("{0}\r\nInner @ ", lastStackTrace)
                    , exCount: exCount += 1);
            }

            // Only the innermost exception reaches here.
            return lastStackTrace;
        }

        #endregion
    }
}

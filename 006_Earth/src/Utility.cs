/*
 * Static helpers for late-bound calls through the Visual Basic runtime binder, a generic swap, and
 * arrays that grow or shrink by reallocation. The array helpers build a new array and hand it back
 * through the ref parameter, so the caller's variable changes while the old array keeps its
 * contents. ArrayInsertAdd passes out-of-range positions to ArrayFistAdd or ArrayLastAdd. Sort and
 * Distinct work from a caller-supplied predicate.
 */
using System;
using System.Collections.Generic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;

namespace Earth
{
    public static class Utility
    {
        /// <summary>
        /// 调用方法，过程中要注意是否对原有对象进行了引用，如果没有，对象将被垃圾回收，而调用方法中自动添加的对内存添加的特性则不会家长给对象
        /// </summary>
        /// <param name="f">实例对象</param>
        /// <param name="name">方法名</param>
        /// <param name="vs">方法参数</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void LateCall(this object f, string name, params object[] vs)
        {
            // The final argument is IgnoreReturn, so any return value is discarded; GetCall passes
            // false to keep it.
            NewLateBinding.LateCall(f, null, name, vs, null, null, null, true);
        }

        /// <summary>
        /// 获得对象方法的返回值
        /// </summary>
        /// <param name="f">实例对象</param>
        /// <param name="name">方法名</param>
        /// <param name="vs">方法参数</param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object GetCall(this object f, string name, params object[] vs)
        {
            return NewLateBinding.LateCall(f, null, name, vs, null, null, null, false);
        }

        /// <summary>
        /// 交换两个对象引用
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="a"></param>
        /// <param name="b"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Swap<T>(ref T a, ref T b)
        {
            T t = a;
            a = b;
            b = t;
        }

        /// <summary>
        /// 像数组头插入元素，数组大小+1
        /// 慎用，频繁使用数组扩增将频繁分配内存
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="arr"></param>
        /// <param name="value"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ArrayFistAdd<T>(ref T[] arr, T value)
        {
            // The new array is one slot longer and every old element shifts right by one, e.g.
            // [a,b] plus x becomes [x,a,b].
            var na = new T[arr.Length + 1];
            na[0] = value;
            for (int i = 0; i < arr.Length; i++)
                na[i + 1] = arr[i];
            // Only the caller's variable is replaced; other references still point at the old,
            // unchanged array.
            arr = na;
        }

        /// <summary>
        /// 向数组尾部插入元素，数组大小+1
        /// 慎用，频繁使用数组扩增将频繁分配内存
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="arr"></param>
        /// <param name="value"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ArrayLastAdd<T>(ref T[] arr, T value)
        {
            var na = new T[arr.Length + 1];
            for (int i = 0; i < arr.Length; i++)
                na[i] = arr[i];
            na[arr.Length] = value;
            arr = na;
        }
        /// <summary>
        /// 向数组位置 h 插入元素
        /// 慎用，频繁使用数组扩增将频繁分配内存
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="arr"></param>
        /// <param name="h"></param>
        /// <param name="value"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ArrayInsertAdd<T>(ref T[] arr, int h, T value)
        {
            // Any h at or beyond the end appends, so h equal to Length and an empty array both end
            // up in ArrayLastAdd.
            if (h >= arr.Length)
            {
                ArrayLastAdd(ref arr, value);
                return;
            }
            // Zero or negative positions prepend.
            if (h <= 0)
            {
                ArrayFistAdd(ref arr, value);
                return;
            }
            var na = new T[arr.Length + 1];
            int i = 0;
            for (; i < h; i++)
                na[i] = arr[i];
            na[h] = value;
            // Elements from h onward move one slot right: [a,b,c] with h=1 gives na[0]=a,
            // na[1]=value, then b and c land at 2 and 3.
            i = h;
            h = h + 1;
            for (; i < arr.Length; i++)
                na[h++] = arr[i];
            arr = na;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ArrayRemoveAt<T>(ref T[] arr, int n)
        {
            // An out-of-range index leaves arr untouched without any error.
            if (n < 0 || n >= arr.Length)
                return;
            // A one-element array becomes a new empty array.
            if (arr.Length == 1)
            {
                arr = new T[0];
                return;
            }
            var na = new T[arr.Length - 1];
            for (int i = 0; i < n; i++)
                na[i] = arr[i];
            // Elements after n shift left one slot, so [a,b,c] with n=1 becomes [a,c].
            for (int i = n + 1; i < arr.Length; i++)
                na[i - 1] = arr[i];
            arr = na;
        }

        /// <summary>
        /// 插入排序
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="ps"></param>
        /// <param name="F"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Sort<T>(IList<T> ps, Func<T, T, bool> F)
        {
            // Insertion sort in place: an earlier item moves right while F(earlier, current) is
            // true. With F = (x,y) => x > y the list ends ascending, and equal items keep their
            // order because the scan stops at the first false.
            for (int i = 0; i < ps.Count; i++)
            {
                T temp = ps[i];
                int j = i - 1;
                for (; j >= 0; j--)
                {
                    if (!F(ps[j], temp))
                        break;
                    ps[j + 1] = ps[j];
                }
                ps[j + 1] = temp;
            }
        }

        /// <summary>
        /// 去除重复元素
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="pts"></param>
        /// <param name="F"></param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static T[] Distinct<T>(IList<T> pts, Func<T, T, bool> F)
        {
            // The input is copied, so pts itself is never modified.
            List<T> pers = new List<T>(pts);
            for (int i = 1; i < pers.Count; i++)
            {
                var v = i - 1;
                while (v >= 0)
                {
                    // Each item is compared with every earlier kept item. On a match it is removed
                    // and i steps back so the next item, now at the same index, is checked. The
                    // first occurrence survives: [a,b,a] becomes [a,b].
                    if (F(pers[i], pers[v]))
                    {
                        pers.RemoveAt(i--);
                        break;
                    }
                    v--;
                }
            }
            return pers.ToArray();
        }
    }
}

/*
 * Holds one static, mutable dictionary from characters to integers, created empty.
 */
using System.Collections.Generic;

namespace Earth
{
    public class Class1
    {
        public static Dictionary<char, int> FUN=new Dictionary<char, int>();
    }



}

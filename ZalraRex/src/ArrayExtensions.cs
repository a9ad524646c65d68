using System;

namespace ZalraRex
{
    public  static class ArrayExtensions
    {
        /// <summary>
        /// Returns a sub array given the start index and length
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="data"></param>
        /// <param name="index"></param>
        /// <param name="length"></param>
        /// <returns></returns>
        public static T[] SubArray<T>(this T[] data, int index, int length)
        {
            // Array.Copy throws when index or length is negative or index plus length exceeds
            // data.Length. Elements are copied shallowly.
            T[] result = new T[length];
            Array.Copy(data, index, result, 0, length);
            return result;
        }
        public static T[] SubArray<T>(this T[] data, int index)
        {
            // For a 10-element array and index 3 this copies 7 elements. Index equal to Length
            // gives an empty array; a larger index makes the length negative and the allocation
            // throws OverflowException.
            int length = data.Length - index;
            T[] result = new T[length];
            Array.Copy(data, index, result, 0, length);
            return result;
        }
    }
}

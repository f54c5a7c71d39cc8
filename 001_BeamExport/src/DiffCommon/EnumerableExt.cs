/*
 * Sequence helpers: one joins elements into a string with a separator, the other skips the unused
 * index 0 of a 1-based array.
 */
using System.Collections.Generic;
using System.Linq;

namespace DiffCommon
{
    /// <summary>
    /// Enumerable 拡張メソッド
    /// </summary>
    public static class EnumerableExt
    {
        /// <summary>
        /// 指定した区切り文字で各要素を結合する
        /// </summary>
        /// <param name="separator">区切り文字</param>
        /// <returns>指定した区切り文字で各要素を結合した文字列</returns>
        public static string ConcatWith<T>(this IEnumerable<T> source, string separator)
        {
            // Each element is turned into text by ToString, and an empty sequence yields an empty
            // string.
            return string.Join(separator, source);
        }

        /// <summary>
        /// 1始まりの配列の、使われない先頭要素を除く
        /// </summary>
        public static IEnumerable<T> Remove0<T>(this IEnumerable<T> source)
        {
            return source.Skip(1);
        }
    }
}

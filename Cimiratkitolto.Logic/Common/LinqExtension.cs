/*
 * Adds a lazy Chunk extension that yields consecutive groups of at most chunksize items, so five
 * items with size 2 give groups of 2, 2 and 1.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Cimiratkitolto.Logic.Common
{
  public static class LinqExtension
  {
    public static IEnumerable<IEnumerable<T>> Chunk<T>(this IEnumerable<T> source, int chunksize) 
    {
        if (source == null)
            throw new ArgumentNullException("source");

        while (source.Any()) {
            yield return source.Take(chunksize);
            source = source.Skip(chunksize);
        }
    }
  }
}

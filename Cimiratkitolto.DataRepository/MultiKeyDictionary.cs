/*
 * A dictionary keyed by two keys, stored as an outer dictionary of inner dictionaries; an inner
 * one is created on the first write for each first key. Inherited members such as Count and Remove
 * work on first keys only, and inner dictionaries are never removed.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Cimiratkitolto.DataRepository
{
    /// <summary>
    /// Multikey dictionary
    /// </summary>
    /// <typeparam name="K1"></typeparam>
    /// <typeparam name="K2"></typeparam>
    /// <typeparam name="V"></typeparam>
    public class MultiKeyDictionary<K1, K2, V> : Dictionary<K1, Dictionary<K2, V>>
    {
        /// <summary>
        /// Dictionary indexes operato
        /// </summary>
        public V this[K1 key1, K2 key2]
        {
            get
            {
                // A missing first or second key throws ArgumentOutOfRangeException, not
                // KeyNotFoundException.
                if (!this.ContainsKey(key1) || !this[key1].ContainsKey(key2))
                    throw new ArgumentOutOfRangeException();
                return this[key1][key2];
            }
            set
            {
                if (!this.ContainsKey(key1))
                    this[key1] = new Dictionary<K2, V>();
                this[key1][key2] = value;
            }
        }

        /// <summary>
        /// Values kulcsok
        /// </summary>
        public IEnumerable<V> Values
        {
            get
            {
                // Hides the inherited Values and flattens all inner values in enumeration order;
                // e.g. {a:{x:1,y:2}, b:{z:3}} can yield 1, 2, 3.
                return base.Values.SelectMany(
                    baseDict => baseDict.Keys,
                    (baseDict, baseKey) =>
                    baseDict[baseKey]);
            }
        }

        /// <summary>
        /// Addshoz
        /// </summary>
        public void Add(K1 key1, K2 key2, V value)
        {
            // Unlike Dictionary.Add, a duplicate key pair overwrites the old value instead of
            // throwing.
            if (!this.ContainsKey(key1))
                this[key1] = new Dictionary<K2, V>();
            this[key1][key2] = value;
        }

        /// <summary>
        /// ContainersKey
        /// </summary>
        public bool ContainsKey(K1 key1, K2 key2)
        {
            return this.ContainsKey(key1) && this[key1].ContainsKey(key2);
        }
    }
}

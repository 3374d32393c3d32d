using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;

namespace Galvator.Risk.Schedule
{
    /// <summary>
    /// Represents a collection of keyed items that are accessible by 
    /// both index and number key.
    /// </summary>
    /// <typeparam name="T">Type of the item.</typeparam>
    /// <remarks>
    /// This class is useful to combine
    /// the functionality of <see cref="KeyedCollection{TKey, TItem}"/>
    /// with <see cref="System.Collections.IList"/>.
    /// </remarks>
    public abstract class NumericallyKeyedCollection<T> : KeyedCollection<int, T>
    {
        #region Public Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="NumericallyKeyedCollection{T}"/> class.
        /// </summary>
        public NumericallyKeyedCollection()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="NumericallyKeyedCollection{T}"/> class
        /// that contains the specified items.
        /// </summary>
        public NumericallyKeyedCollection(IEnumerable<T> items)
        {
            // Items are added one at a time through Add, so a duplicate key stops the constructor
            // partway through with an ArgumentException.
            this.AddRange(items);
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Gets the item for the associated key. Null if no item 
        /// found for key.
        /// </summary>
        /// <param name="key">The key of the item to get.</param>
        /// <returns>The item for the associated key. 
        /// Null if no item found for key.</returns>
        public T TryGetByKey(int key)
        {
            // When the key is missing this returns default(T), which is null for reference types
            // and zero or empty for value types. A stored default value therefore cannot be told
            // apart from a missing key.
            return this.Contains(key) ? this.GetByKey(key) : default(T);
        }

        /// <summary>
        /// Gets the item for the associated key.
        /// </summary>
        /// <param name="key">The key of the item to get.</param>
        /// <returns>The element with the specified key.</returns>
        /// <exception cref="T:System.Collections.Generic.KeyNotFoundException">
        /// An element with the specified key does not exist in the 
        /// collection.</exception>
        [DebuggerStepThrough]
        public T GetByKey(int key)
        {
            try
            {
                // Uses the base key lookup, because this class's own indexer always throws.
                return base[key];
            }
            catch (KeyNotFoundException)
            {
                var message = this.GetKeyNotFoundMessage(key);
                // The original exception is replaced without keeping it as the inner exception, so
                // only the key appears in the new message.
                throw new KeyNotFoundException(message);
            }
        }

        /// <summary>
        /// Disabled indexer; use <see cref="GetByKey"/> or <see cref="GetByIndex"/> instead.
        /// </summary>
        /// <exception cref="T:System.InvalidOperationException">
        /// Always thrown.</exception>
        public virtual T this[int key]
        {
            // KeyedCollection<int, T> has both an index indexer and a key indexer over int, which
            // makes this[n] ambiguous. Blocking it forces every caller to say which lookup it
            // means.
            get
            {
                var message = "Using the indexer is disabled " +
                              "because both access through index and item key take the same type.";
                message += " Use the GetByKey or GetByIndex methods instead.";
                throw new InvalidOperationException(message);
            }
        }

        /// <summary>
        /// Gets the message to return when the specified key is not found.
        /// </summary>
        protected virtual string GetKeyNotFoundMessage(int key)
        {
            var message = "No matching item found for key '{0}'.";
            return string.Format(message, key);
        }

        /// <summary>
        /// Gets the item at the specified index.
        /// </summary>
        /// <param name="index">The zero-based index of 
        /// the item to get.</param>
        /// <returns>The item at the specified index.</returns>
        [DebuggerStepThrough]
        public virtual T GetByIndex(int index)
        {
            // The index is zero-based, and an index out of range throws
            // ArgumentOutOfRangeException from the underlying list.
            return this.Items[index];
        }

        /// <summary>
        /// Adds the items contained in the specified collection
        /// to the current collection.
        /// </summary>
        /// <param name="items">The collection whose items should be added to the
        /// current collection.</param>
        public void AddRange(IEnumerable<T> items)
        {
            foreach (var item in items)
                this.Add(item);
        }

        /// <summary>
        /// Adds an item to the keyed collection.
        /// The argument must not be null.
        /// </summary>
        public new void Add(T item)
        {
            try
            {
                base.Add(item);
            }
            catch (ArgumentException e)
            {
                // The key is recomputed here to tell a duplicate key apart from other argument
                // failures. Only the duplicate case is rewrapped with the key in its message; any
                // other failure is rethrown unchanged.
                var key = this.GetKeyForItem(item);
                if (this.Contains(key))
                {
                    var message = "An item with key '{0}' has already been added.";
                    message = string.Format(message, key);
                    throw new ArgumentException(message, "item", e);
                }
                throw;
            }
        }

        #endregion
    }
}

/*
 * Lets many XAML references to the same dictionary Uri share one loaded instance on each thread.
 * The first instance whose Source is set to a Uri loads that Uri and is cached under the current
 * managed thread id. Later instances on the same thread merge the cached dictionary instead of
 * loading the Uri again. ClearForCurrentThread drops that thread's cache.
 */
using System;
using System.Collections.Concurrent;
using System.Windows;

namespace LorviLin.Common.Wpf
{
    public class SharedResourceDictionary : ResourceDictionary
    {
        private Uri _sourceUri;

        private static readonly ConcurrentDictionary<int, ConcurrentDictionary<Uri, ResourceDictionary>> SharedDictionariesByThreadId =
            new ConcurrentDictionary<int, ConcurrentDictionary<Uri, ResourceDictionary>>();

        /// <summary>
        /// Every constructor call sets this, so it reads true once any instance has been created.
        /// </summary>
        public static bool WpfTaxWasPaid;

        public new Uri Source
        {
            // Returns the stored Uri even when the contents came from the cache and base.Source
            // was never set.
            get => _sourceUri;
            set
            {
                _sourceUri = value;
                // A null value makes ContainsKey throw ArgumentNullException.
                var resourceDictionaries = GetResourceDictionariesForCurrentThread();
                if (!resourceDictionaries.ContainsKey(value))
                {
                    base.Source = value;                    
                    resourceDictionaries.TryAdd(value, this);
                }
                else
                {
                    MergedDictionaries.Add(resourceDictionaries[value]);
                }
            }
        }
        
        private static ConcurrentDictionary<Uri, ResourceDictionary> GetResourceDictionariesForCurrentThread()
        {
           int threadId = System.Environment.CurrentManagedThreadId;           
           // TryAdd does nothing when the thread already has a cache, so the indexer then returns
           // the existing one.
           SharedDictionariesByThreadId.TryAdd(threadId, new ConcurrentDictionary<Uri, ResourceDictionary>());
           return SharedDictionariesByThreadId[threadId];           
        }

        public static void ClearForCurrentThread()
        {
            int threadId = System.Environment.CurrentManagedThreadId;
            ConcurrentDictionary<Uri, ResourceDictionary> dummy;
            // Later Source assignments on this thread load their dictionaries again.
            SharedDictionariesByThreadId.TryRemove(threadId, out dummy);
        }
        
        public SharedResourceDictionary()
        {
            WpfTaxWasPaid = true;
        }
    }
}

/*
 * Provides a process-wide ISharePointService built lazily from a factory that callers must
 * register with SetFactoryMethod before the first read of Instance. Once the instance exists,
 * later factory changes have no effect on it. Instances otherwise just carry a
 * SharePointContextFactory.
 */
using System;

namespace LorviLin.Common.SharePoint.DocumentLibrary
{
    public class SharePointService : ISharePointService
    {
        /// <summary>
        /// Lazy runs the factory at most once. With the default thread-safety mode, an exception
        /// thrown by the factory is cached and rethrown on every later access.
        /// </summary>
        private static readonly Lazy<ISharePointService> LazyInstance = new Lazy<ISharePointService>(() =>
        {
            return _factoryMethod();
        });
        
        private static Func<ISharePointService> _factoryMethod;

        public static void SetFactoryMethod(Func<ISharePointService> factoryMethod)
        {
            _factoryMethod = factoryMethod;
        }

        public static ISharePointService Instance
        {
            get
            {
                // Gives a clear error instead of invoking a null delegate when no factory has been
                // registered yet.
                if (!LazyInstance.IsValueCreated && _factoryMethod == null)
                {
                    throw new InvalidOperationException(
                        "Instance cannot be initialized because no factory method has been provided yet.");
                }
 
                return LazyInstance.Value;
            }
        }

        public SharePointContextFactory SharePointContextFactory { get; }
        
        public SharePointService(SharePointContextFactory sharePointContextFactory)
        {
            SharePointContextFactory = sharePointContextFactory;
        }
    }
}

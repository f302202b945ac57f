using log4net;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Threading;
using LorviLin.Common.Extensions;
using LorviLin.Common.Logging;

namespace LorviLin.Common.Helpers.Tools
{
    /// <summary>
    /// Enclose function that can result in some transient exception, like on PowerPoint COM API.
    /// You can specify the HResult of the exception to get, but by default the RetryWrapper retries on any exception
    /// </summary>
    /// <typeparam name="TEx">The type of exception we want to catch</typeparam>
    public class RetryWrapper<TEx> where TEx : Exception
    {
        /// <summary>
        /// Custom exception for result which is null
        /// </summary>
        private class NullResultException : Exception
        {
            public NullResultException(string message) : base(message)
            {
            }
        }

        // the number of retry we will perform, before giving up
        protected readonly int MaxNumberOfTries;

        // the time to wait when there is a failure
        private readonly Dictionary<int, int> WaitTimeInMs;

        // the HResult of the exception to be catch -- by default the retry occur on any exception
        private readonly int? _hresult;

        /// <summary>
        /// Six tries by default, waiting 10, 20, 50, 100, 200 and 500 ms after each failure, so up
        /// to 880 ms of waiting in total.
        /// </summary>
        public RetryWrapper() : this(10, 20, 50, 100, 200, 500)
        {
        }

        /// <summary>
        /// Keeps the default wait times and adds only the HResult.
        /// </summary>
        public RetryWrapper(int hresult) : this()
        {
            _hresult = hresult;
        }

        public RetryWrapper(params int[] waitTimeInMs)
        {
            // One try per wait time. An empty array gives zero tries, and the function is never
            // called.
            MaxNumberOfTries = waitTimeInMs.Length;
            // Keys are 1-based try numbers, so (10, 20, 50) becomes {1: 10, 2: 20, 3: 50} and
            // WaitTimeInMs[tryNumber] needs no offset.
            WaitTimeInMs = waitTimeInMs.Select((ms, index) => (ms, index)).ToDictionary(tuple => tuple.index + 1, tuple => tuple.ms);
        }

        /// <summary>
        /// Execute the function until it succeed
        /// </summary>
        /// <param name="act">the function to execute</param>
        public void RetryAction(Action act)
        {
            // Null checking is off, so only an exception from act counts as a failure.
            RetryFunction(() =>
            {
                act();
                // The lambda expression must return a value, so we cannot use it with void or Action
                // We use the return type of int as 0, which is totally arbitrary
                return 0;
            }, false);
        }

        /// <summary>
        /// Execute the function until it succeed
        /// </summary>
        /// <param name="act">the function to execute</param>
        public async Task RetryActionAsync(Action act)
        {
            // Only the waits between tries are asynchronous; act itself still runs synchronously
            // on the calling thread.
            await RetryFunctionAsync(() =>
            {
                act();
                // The lambda expression must return a value, so we cannot use it with void or Action
                // We use the return type of int as 0, which is totally arbitrary
                return 0;
            }, false);
        }

        /// <summary>
        /// Execute the function until it succeed
        /// </summary>
        /// <param name="fun">The function to execute</param>
        /// <param name="throwIfResultIsNull">Throw exception if the function return null</param>
        public T RetryFunction<T>(Func<T> fun, bool throwIfResultIsNull = true)
        {
            // The iterator is lazy. Each attempt is yielded before the next one runs, so the wait
            // in HandleFailure falls between attempts.
            foreach (var (result, success, tryNumber) in RunSuccessiveAttempts(fun, throwIfResultIsNull))
            {
                if (success)
                {
                    return result;
                }
                else
                {
                    // The wait also happens after the last failed try, before the loop ends.
                    HandleFailure(tryNumber);
                }
            }

            // Reached only when no try succeeded, including when there are zero tries.
            throw new Exception();
        }

        /// <summary>
        /// Execute the function until it succeed
        /// </summary>
        /// <param name="fun">the function to execute</param>
        public async Task<T> RetryFunctionAsync<T>(Func<T> fun, bool throwIfResultIsNull = true)
        {
            foreach (var (result, success, tryNumber) in RunSuccessiveAttempts(fun, throwIfResultIsNull))
            {
                if (success)
                {
                    return result;
                }
                else
                {
                    // Task.Delay frees the calling thread while waiting, unlike Thread.Sleep in
                    // HandleFailure.
                    await HandleFailureAsync(tryNumber);
                }
            }

            throw new Exception();
        }

        /// <summary>
        /// Run successive attempts for the given function.
        /// Return the result of the function, whether it was a failure or not and the number of the attempt
        /// </summary>

        private IEnumerable<(T result, bool success, int tryNumber)> RunSuccessiveAttempts<T>(Func<T> fun, bool throwIfResultIsNull = true)
        {
            for (var tryNumber = 1; tryNumber <= MaxNumberOfTries; tryNumber++)
            {
                // Reset on each try so a failed attempt yields default(T) with success false.
                T result = default;
                var success = false;
                try
                {
                    result = Invoke(fun, throwIfResultIsNull);
                    success = true;
                }
                catch (NullResultException)
                {
                }
                catch (Exception ex)
                {
                    // A subclass can stop retrying by throwing from here. If it returns, the
                    // attempt counts as a failed try.
                    RethrowWithSpecificException(ex);
                }

                // Yielded before the success check so the caller also receives the successful
                // result.
                yield return (result, success, tryNumber);

                if (success)
                {
                    yield break;
                }
            }
        }

        /// <summary>
        /// Rethrow exception in case is something specific
        /// If we only want some specific exception use HResult ex.HResult == _hresult
        /// If we want to retry on any exception, process here.
        /// </summary>
        /// <param name="exception">the exception</param>
        protected virtual void RethrowWithSpecificException(Exception exception)
        {
            if (!(exception is TEx) || (_hresult.HasValue && exception.HResult != _hresult.Value))
            {
                throw exception.Capture();
            }
            LogAttempt(MaxNumberOfTries);
        }

        /// <summary>
        /// Instructions to perform when there is a failure
        /// </summary>
        /// <param name="tryNumber">the number of the failure</param>
        protected virtual void HandleFailure(int tryNumber)
        {
            LogAttempt(tryNumber);
            // PrepareRetry runs before the wait, so a subclass can reset state ahead of the next
            // attempt.
            PrepareRetry(tryNumber);
            Thread.Sleep(WaitTimeInMs[tryNumber]);
        }

        /// <summary>
        /// Instructions to perform when there is a failure
        /// </summary>
        /// <param name="tryNumber">the number of the failure</param>
        protected virtual async Task HandleFailureAsync(int tryNumber)
        {
            LogAttempt(tryNumber);
            PrepareRetry(tryNumber);
            await Task.Delay(WaitTimeInMs[tryNumber]);
        }

        private void LogAttempt(int tryNumber)
        {
            Log.Info($"Operation failed try #{tryNumber} out of {MaxNumberOfTries}");
        }

        /// <summary>
        /// Custome operation to perform to make a retry possible
        /// </summary>
        /// <param name="tryNumber"></param>
        protected virtual void PrepareRetry(int tryNumber)
        {
        }

        private static T Invoke<T>(Func<T> fun, bool nullIsFail)
        {
            var result = fun();

            // For non-nullable value types result is never null, so nullIsFail has no effect
            // there.
            if (result is null && nullIsFail)
            {
                // The message names the return type, for example String.
                throw new NullResultException($"Operation returned no {fun.Method.ReturnType.Name}.");
            }

            return result;
        }
    }

    /// <summary>
    /// Retries on any exception.
    /// </summary>
    public class RetryWrapper : RetryWrapper<Exception>
    {
        public RetryWrapper()
        {
        }

        public RetryWrapper(params int[] waitTimeInMs) : base(waitTimeInMs)
        {
        }
    }
}

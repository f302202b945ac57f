using System;
using System.Collections.Generic;
using System.IO;
using LorviLin.Common.Event;
using LorviLin.Common.Helpers.Tools;
using Xunit;

namespace LorviLin.Tests.Common
{
    public class RetryAndEventTests
    {
        [Fact]
        public void AFailingActionIsTriedAgainUntilItWorks()
        {
            var tries = 0;
            var result = new RetryWrapper(1, 1, 1).RetryFunction(() => ++tries < 3 ? throw new IOException("locked") : "done");
            Assert.Equal("done", result);
            Assert.Equal(3, tries);

            tries = 0;
            Assert.ThrowsAny<Exception>(() => new RetryWrapper(1, 1).RetryAction(() => { tries++; throw new IOException("locked"); }));
            Assert.Equal(2, tries);
        }

        [Fact]
        public void OnlyTheAwaitedExceptionIsRetried()
        {
            var tries = 0;
            Assert.Throws<InvalidOperationException>(() => new RetryWrapper<IOException>(1, 1, 1).RetryAction(() => { tries++; throw new InvalidOperationException(); }));
            Assert.Equal(1, tries);
        }

        private class Started : IEvent
        {
        }

        private class Stopped : IEvent
        {
        }

        private class Recorder : IEventProcessor
        {
            public readonly List<IEvent> Received = new List<IEvent>();
            public bool Fails;

            public void Initialize()
            {
            }

            public void Process(IEvent e)
            {
                if (Fails)
                {
                    throw new InvalidOperationException();
                }
                Received.Add(e);
            }
        }

        [Fact]
        public void AnEventReachesTheProcessorsSubscribedToItsTypeEvenIfOneFails()
        {
            var dispatcher = new EventDispatcher();
            var failing = new Recorder { Fails = true };
            var onStart = new Recorder();
            var onStop = new Recorder();
            dispatcher.Subscribe<Started>(failing);
            dispatcher.Subscribe<Started>(onStart);
            dispatcher.Subscribe<Started>(onStart);
            dispatcher.Subscribe<Stopped>(onStop);

            var started = new Started();
            dispatcher.Dispatch(started);

            Assert.Equal(new IEvent[] { started }, onStart.Received);
            Assert.Empty(onStop.Received);
        }
    }
}

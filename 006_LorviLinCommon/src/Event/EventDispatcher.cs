using System;
using System.Collections.Generic;
using System.Linq;
using LorviLin.Common.Logging;

namespace LorviLin.Common.Event
{
    /// <summary>
    /// Hands each dispatched event to every processor subscribed to its type (or to a type it derives
    /// from), in the order of subscription. A processor subscribed twice to a type gets it once.
    /// A failing processor is logged and does not stop the others.
    /// </summary>
    public class EventDispatcher : IEventDispatcher
    {
        private readonly List<KeyValuePair<Type, IEventProcessor>> _subscriptions = new List<KeyValuePair<Type, IEventProcessor>>();
        private readonly object _lock = new object();

        public void Subscribe<TEvent>(IEventProcessor processor) where TEvent : IEvent
        {
            lock (_lock)
            {
                if (!_subscriptions.Any(s => s.Key == typeof(TEvent) && ReferenceEquals(s.Value, processor)))
                {
                    _subscriptions.Add(new KeyValuePair<Type, IEventProcessor>(typeof(TEvent), processor));
                }
            }
        }

        public void Dispatch(IEvent e)
        {
            List<IEventProcessor> processors;
            lock (_lock)
            {
                processors = _subscriptions.Where(s => s.Key.IsInstanceOfType(e)).Select(s => s.Value).Distinct().ToList();
            }
            foreach (var processor in processors)
            {
                try
                {
                    processor.Process(e);
                }
                catch (Exception ex)
                {
                    Log.Error($"Event {e.GetType().Name} failed in {processor.GetType().Name}", ex);
                }
            }
        }
    }
}

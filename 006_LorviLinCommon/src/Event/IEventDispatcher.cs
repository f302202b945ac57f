namespace LorviLin.Common.Event
{
    public interface IEventDispatcher
    {
        void Subscribe<TEvent>(IEventProcessor processor) where TEvent : IEvent;
        void Dispatch(IEvent e);
    }
}

namespace LorviLin.Common.Event
{
    /// <summary>
    /// Reacts to the events it subscribed to when initialized.
    /// </summary>
    public interface IEventProcessor
    {
        void Initialize();
        void Process(IEvent e);
    }
}

namespace LorviLin.Common.Event
{
    /// <summary>
    /// Something that happened, handed by an IEventDispatcher to the processors subscribed to its type.
    /// </summary>
    public interface IEvent
    {
    }
}

namespace LorviLin.Common.Event
{
    /// <summary>
    /// Turns outside happenings (host events...) into IEvents sent to a dispatcher, once initialized.
    /// </summary>
    public interface IEventSource
    {
        void Initialize();
    }
}

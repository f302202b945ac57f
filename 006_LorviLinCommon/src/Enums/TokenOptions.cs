using System;

namespace LorviLin.Common.Enums
{
    /// <summary>
    /// How a token may be obtained: silently from the cache only (TryCacheOrThrow), or prompting the
    /// user when needed (CanInteract, also named Ui, Token and Any by the callers that ask for any token).
    /// </summary>
    [Flags]
    public enum TokenOptions
    {
        TryCacheOrThrow = 0,
        CanInteract = 1,
        ForceRefresh = 2,
        DisplayAccountSelector = 4,
        ReturnDummyTokenIfEmpty = 8,
        Ui = CanInteract,
        Token = CanInteract,
        Any = CanInteract
    }
}

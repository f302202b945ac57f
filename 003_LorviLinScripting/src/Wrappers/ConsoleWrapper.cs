/*
 * Exposes log to scripts, writing one value to the debug log.
 */
using LorviLin.Common.Logging;

namespace LorviLin.Scripting.Wrappers
{
	public class ConsoleWrapper : ValueWrapper
	{
		[ScriptVisible("log")]
		public void JsLog(ValueWrapper parts)
		{
			Log.Debug($"[Script] {parts}");
		}
	}
}

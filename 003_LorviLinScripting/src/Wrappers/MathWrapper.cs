/*
 * Exposes floor to scripts; the root scope registers one instance as Math.
 */
namespace LorviLin.Scripting.Wrappers
{
	[ScriptVisible("Math")]
	public class MathWrapper : ValueWrapper
	{
		[ScriptVisible("floor")]
		public NumberWrapper Floor(NumberWrapper number)
		{
			return new NumberWrapper((int) number.Value);
		}
	}
}

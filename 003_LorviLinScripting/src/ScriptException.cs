using System;
using Esprima;

namespace LorviLin.Scripting
{
	/// <summary>
	/// Represents an exception raised while running the script.
	/// </summary>
	public class ScriptException : Exception
	{
		/// <inheritdoc cref="ScriptException"/>
		public ScriptException(string message, Location location, Exception? innerException = null)
			: base($"{message} (line: {location.Start.Line})", innerException)
		{
		}
	}
}

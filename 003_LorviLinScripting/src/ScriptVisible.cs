using System;
using System.Linq;
using System.Reflection;

namespace LorviLin.Scripting
{
	// Add this attribute to every method in every module class which can be called by the scripting
	// Don't forget the argument as this is what FunctionObject receives to wrap the function in JavaScript
	public class ScriptVisible : Attribute
	{
		internal readonly string Name;

		public ScriptVisible(string name)
		{
			Name = name;
		}

		public static MethodInfo GetMethod(Type type, string methodName)
		{
			// Returns null when no public method carries this script name, and throws when two do.
			return type.GetMethods().SingleOrDefault(method => method.GetScriptVisibleName() == methodName);
		}

		public static PropertyInfo GetProperty(Type type, string propertyName)
		{
			// Same rule for public properties.
			return type.GetProperties().SingleOrDefault(method => method.GetScriptVisibleName() == propertyName);
		}
	}
}

/*
 * Declares an empty public class with no fields and only a parameterless constructor.
 */
using IAEngine;


namespace IAEngine.IAEngineEnum
{
	public class IAErrorObject
	{
		public IAErrorObject()
		{
		}
	}

}

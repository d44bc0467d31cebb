/*
 * Wraps a single integer position, set once by the constructor.
 */
using IARichText;

namespace BelreTec
{
	public class IAMore
	{
		public int thisPosition;
		public IAMore(int pos)
		{
			thisPosition  =  pos;
		}
	}
}

/*
 * Holds one integer position, set when the object is created.
 */
namespace TalteTo{
	public class IAMore{
		public int thisPosition;

		public IAMore(int pos){
			thisPosition = pos;
		}
	}
}

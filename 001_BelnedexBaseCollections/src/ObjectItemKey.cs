/*
 * Defines a key enum whose only member, None, equals zero.
 */
namespace Belnedex.BaseCollections
{
	//--------------------------------------
	public enum ObjectItemKey
	{
		None=0
	}
}

/*
 * Declares an empty public class with no members.
 */
namespace Belnedex.BaseCollections_VS2022 {
	public class Class1 {
	}
}

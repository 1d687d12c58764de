/*
 * Declares a public class with only an empty constructor and no other members.
 */
namespace Mapi
{
	public class Class1
	{
		public Class1()
		{
		}
	}
}

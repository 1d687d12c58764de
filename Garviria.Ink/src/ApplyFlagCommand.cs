using Garviria.Ink.Scribble;

namespace Garviria.Ink
{
	/// <summary>Apply a flag to any selected objects.</summary>
	public class ApplyFlagCommand : Command
	{
		/// <summary>
		/// The flag is fixed at construction; the Flag property has no setter.
		/// </summary>
		private Flag fFlag;

		public ApplyFlagCommand( Flag flag )
		{
			fFlag = flag;
		}

		public Flag Flag
		{
			get
			{
				return fFlag;
			}
		}
	}
}

/*
 * Declares an abstract Command base class and two parameterless subclasses that hold no state.
 */
namespace Garviria.Ink {
	public abstract class Command {
		protected Command() {
        }
	}

	public class GroupCommand : Command {
		public GroupCommand() {
		}
	}

	public class UngroupCommand : Command {
		public UngroupCommand() {
		}
	}
}

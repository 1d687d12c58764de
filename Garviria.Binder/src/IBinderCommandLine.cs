/*
 * Contract through which the host receives a database name, a faceless flag and arguments.
 */
namespace Garviria.Binder
{
    public interface IBinderCommandLine
    {
        void PassCommandLine(string database, bool faceless, string[] commandLine);
    }
}

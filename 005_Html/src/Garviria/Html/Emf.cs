namespace Garviria.Html
{
    /// <summary>
    /// Empty type with no members.
    /// </summary>
    public class Emf
    {
    }
}

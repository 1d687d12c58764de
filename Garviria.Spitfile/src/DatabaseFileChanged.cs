namespace Garviria.Spitfile
{
    /// <summary>
    /// Represents a method that is to be called when a database file is changed.
    /// </summary>
    public delegate void DatabaseFileChangedEvent(object sender, DatabaseFileChangedEventArgs args);
}

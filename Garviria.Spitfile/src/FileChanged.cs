namespace Garviria.Spitfile
{
    /// <summary>
    /// Represents a method that is to be invoked whenever a file is changed.
    /// </summary>
    public delegate void FileChangedEvent(object sender, FileChangedEventArgs args);
}

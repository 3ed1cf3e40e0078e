/*
 * Holds one exported file's name and its text content.
 */
namespace OnlineListener
{
    public class ExportFile
    {
        public string Name;
        public string Content;
    }
}

/*
 * Holds one imported file's name and its text content.
 */
namespace OnlineListener
{
    public class ImportFile
    {
        public string Name;
        public string Content;
    }
}

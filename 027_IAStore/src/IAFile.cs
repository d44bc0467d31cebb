/*
 * Plain record of a file's name, path and local flag.
 */
namespace IAStore
{
    public class IAFile
    {
        public string name;
        public string path;
        public bool local;


        public IAFile()
        {

        }
    }
}

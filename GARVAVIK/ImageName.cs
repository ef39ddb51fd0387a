using System;

namespace GARVAVIK
{
    /// <summary>
    /// File names of the user's own avatar pictures in the Avatar folder, each stored with its
    /// leading separator (for example "\me.png").
    /// </summary>
    [Serializable]
    public class ImageName : System.Collections.CollectionBase
    {
        public int Add(string name)
        {
            return List.Add(name);
        }
        public void Remove(string name)
        {
            List.Remove(name);
        }
        public bool Contains(string name)
        {
            return List.Contains(name);
        }
        public string this[int index]
        {
            get { return (string)List[index]; }
        }
    }
}

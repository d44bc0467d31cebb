/*
 * Describes a directory by name and local flag, and keeps its path ending in a backslash.
 */
using System;

namespace IAStore
{
    public class IADirectory
    {
        public IADirectory()
        {
        }

        public string name;
        public bool local;

        private string p_path;
        public string Path
        {
            get
            {
                return p_path;
            }

            set
            {
                p_path = value;
                // Appends only when missing, so "C:\dir" and "C:\dir\" both store "C:\dir\".
                if (!p_path.EndsWith("\\"))
                {
                    p_path += "\\";
                }
            }
        }
    }
}

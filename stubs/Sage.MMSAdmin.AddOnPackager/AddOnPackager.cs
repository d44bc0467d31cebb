// Stand-in for the admin framework's add-on packager (Sage.MMSAdmin.AddOnPackager and .Packager): an
// add-on package is a zip archive holding Manifest.xml and the files it names; a core-components
// package is a zip archive with one folder per component holding add-on packages. Called members only.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using Sage.MMSAdmin.ManifestSchema;

namespace Sage.MMSAdmin.AddOnPackager.Addon
{
    public abstract class AddOnFileBase : IDisposable
    {
        /// <summary>Name of the manifest entry in an add-on package.</summary>
        public const string C_MANIFEST_NAME = "Manifest.xml";

        public abstract void Dispose();
    }
}

namespace Sage.MMSAdmin.AddOnPackager
{
    /// <summary>An add-on package opened for reading.</summary>
    public class AddOnFile : Addon.AddOnFileBase
    {
        private readonly ZipArchive _archive;
        private Manifest _manifest;

        public AddOnFile(byte[] package) : this(new MemoryStream(package)) { }

        public AddOnFile(Stream package)
        {
            _archive = new ZipArchive(package, ZipArchiveMode.Read, true);
        }

        public Manifest Manifest
        {
            get
            {
                if (_manifest == null)
                    _manifest = AddOnTools.GetManifestFromBinary(GetFile(C_MANIFEST_NAME));
                return _manifest;
            }
        }

        /// <summary>The bytes of a packaged file, or null when the package lacks it.</summary>
        public byte[] GetFile(string name)
        {
            ZipArchiveEntry entry = _archive.GetEntry(name.Replace('\\', '/'));
            if (entry == null)
                return null;
            using (Stream s = entry.Open())
            using (var ms = new MemoryStream())
            {
                s.CopyTo(ms);
                return ms.ToArray();
            }
        }

        public override void Dispose() { _archive.Dispose(); }
    }

    public static class AddOnTools
    {
        public static Manifest GetManifestFromBinary(byte[] manifest)
        {
            if (manifest == null)
                return null;
            using (var ms = new MemoryStream(manifest))
                return SchemaTools.DeserializeManifest(ms);
        }

        /// <summary>Builds an add-on package from its manifest and files (name, bytes).</summary>
        public static byte[] CreatePackage(Manifest manifest, IDictionary<string, byte[]> files)
        {
            using (var ms = new MemoryStream())
            {
                using (var zip = new ZipArchive(ms, ZipArchiveMode.Create, true))
                {
                    Write(zip, Addon.AddOnFileBase.C_MANIFEST_NAME, SchemaTools.SerializeManifest(manifest));
                    if (files != null)
                        foreach (KeyValuePair<string, byte[]> f in files)
                            Write(zip, f.Key, f.Value);
                }
                return ms.ToArray();
            }
        }

        static void Write(ZipArchive zip, string name, byte[] data)
        {
            using (Stream s = zip.CreateEntry(name.Replace('\\', '/')).Open())
                s.Write(data, 0, data.Length);
        }
    }
}

namespace Sage.MMSAdmin.Packager
{
    /// <summary>A core-components package: one folder per component, each holding add-on packages.</summary>
    public class PackageFile : IDisposable
    {
        private readonly ZipArchive _archive;

        private PackageFile(string path)
        {
            _archive = ZipFile.OpenRead(path.Replace('\\', Path.DirectorySeparatorChar));
        }

        public static PackageFile Open(string path) { return new PackageFile(path); }

        public string[] GetComponents()
        {
            var names = new List<string>();
            foreach (ZipArchiveEntry e in _archive.Entries)
            {
                int slash = e.FullName.IndexOf('/');
                if (slash > 0 && !names.Contains(e.FullName.Substring(0, slash)))
                    names.Add(e.FullName.Substring(0, slash));
            }
            return names.ToArray();
        }

        /// <summary>The add-on packages of a component, by file name, with their manifests.</summary>
        public Dictionary<string, Manifest> GetAddOnFileList(string component)
        {
            var list = new Dictionary<string, Manifest>();
            foreach (ZipArchiveEntry e in _archive.Entries)
                if (e.FullName.StartsWith(component + "/") && e.Name.Length > 0)
                    using (var addOn = new AddOnPackager.AddOnFile(Read(e)))
                        list.Add(e.Name, addOn.Manifest);
            return list;
        }

        internal byte[] GetAddOn(string component, string addOnFile)
        {
            ZipArchiveEntry e = _archive.GetEntry(component + "/" + addOnFile);
            return e == null ? null : Read(e);
        }

        static byte[] Read(ZipArchiveEntry e)
        {
            using (Stream s = e.Open())
            using (var ms = new MemoryStream())
            {
                s.CopyTo(ms);
                return ms.ToArray();
            }
        }

        public void Dispose() { _archive.Dispose(); }
    }

    public static class PackageAddOn
    {
        public static byte[] GetAddOnByteArray(string packagePath, string component, string addOnFile)
        {
            using (PackageFile package = PackageFile.Open(packagePath))
                return package.GetAddOn(component, addOnFile);
        }
    }
}

// Stand-in for MSXML2's IXMLDOMNodeList (the MSXML COM interop is not served on NuGet).
// 005 names the type only in the web service interface, which nothing calls.
using System.Collections;

namespace MSXML2
{
    public interface IXMLDOMNodeList : IEnumerable { }
}

// Build helper for xsp4.sh: copies Debian's xsp4.exe and re-points its references to
// Mono.Security.Protocol.Tls types at the XspTlsShim assembly (TlsShim.cs).
using System;
using System.Linq;
using Mono.Cecil;

class Repoint
{
    static void Main(string[] args)
    {
        var module = ModuleDefinition.ReadModule(args[0]);
        var shim = new AssemblyNameReference("XspTlsShim", new Version(1, 0, 0, 0));
        module.AssemblyReferences.Add(shim);
        foreach (var t in module.GetTypeReferences().Where(t => t.Namespace == "Mono.Security.Protocol.Tls"))
            t.Scope = shim;
        module.Write(args[1]);
    }
}

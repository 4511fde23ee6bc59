using System.Reflection;
using System.Runtime.InteropServices;

[assembly: AssemblyTitle("MelmeTia")]
[assembly: AssemblyProduct("MelmeTia")]
[assembly: AssemblyVersion("1.0.0.0")]
[assembly: AssemblyFileVersion("1.0.0.0")]
[assembly: ComVisible(false)]

// Program.Main builds its single-instance mutex name from this GUID.
[assembly: Guid("6b0f2d4e-8c1a-4f3e-9a57-2d6e1c4b7f90")]

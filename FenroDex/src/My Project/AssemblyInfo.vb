Imports System.Reflection
Imports System.Runtime.InteropServices

<Assembly: AssemblyTitle("FenroDex")>
<Assembly: AssemblyDescription("")>
<Assembly: AssemblyProduct("FenroDex")>
<Assembly: ComVisible(False)>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("FenroDex.Tests")>

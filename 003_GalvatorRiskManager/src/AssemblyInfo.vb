Imports System.Reflection
Imports System.Runtime.InteropServices

<Assembly: AssemblyTitle("Galvator.Risk.Manager8")> 
<Assembly: AssemblyDescription("")> 

<Assembly: ComVisible(False)>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Galvator.Risk.Manager.Tests")>
<Assembly: Guid("1009d46d-1e5f-4e38-b9d0-981f04d0ff91")> 

<Assembly: AssemblyVersion("8.0.0.0")>
<Assembly: AssemblyFileVersion("8.0.0.0")> 

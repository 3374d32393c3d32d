Option Strict On
Imports System.Runtime.InteropServices
<Assembly: CLSCompliant(True)> 

<Assembly: PrimaryInteropAssemblyAttribute(9, 0)> 

' Risk.Progress (011) imports the Friend module Serialization.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Galvator.Risk.Progress")>

' Evolver.Progress (001) compiles the same watcher window files.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Galvator.Evolver.Progress")>

Option Strict On
Imports System.Runtime.InteropServices
<Assembly: CLSCompliant(True)> 

<Assembly: PrimaryInteropAssemblyAttribute(9, 0)> 

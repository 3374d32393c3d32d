''' <summary>
''' One Risk input found by the model scan: its cell, function and name.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskModelDefinitionInput
    Inherits RiskModelDefinitionItem

    Friend Sub New()
    End Sub

End Class

''' <summary>
''' One Risk output found by the model scan: its cell, function and name.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class RiskModelDefinitionOutput
    Inherits RiskModelDefinitionItem

    Friend Sub New()
    End Sub

End Class

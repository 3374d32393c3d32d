' Builds the Resources dropdown. The factory creates a menu from the context, then adds product
' help, web links and technical support sections in that order.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main

Friend Class EvolverResourcesMenu
    Inherits ResourcesMenu(Of EvolverContext)

    Public Sub New(ByVal p_Context As EvolverContext)
        MyBase.New(p_Context)
    End Sub

    Public Shared Function ConstructMenu(ByVal p_Context As EvolverContext) As EvolverResourcesMenu
        Dim l_ResourcesMenu As EvolverResourcesMenu = New EvolverResourcesMenu(p_Context)

        l_ResourcesMenu.ConstructProductHelpSection(False)
        l_ResourcesMenu.ConstructWebLinksSection()
        l_ResourcesMenu.ConstructTechnicalSupportSection()

        Return l_ResourcesMenu
    End Function

End Class

' Test-only: a licence as a checkout leaves it, attached by a test behind the add-in's licence check (never in product code).
' AddinContext.License is typed AddinLicense, whose only constructor checks out (refused here): it is made without it.
Friend Class AddinTestLicense
    Inherits Galvator.DT.XLUtil.AddinLicense

    Private m_TestEdition As Galvator.DT.Core.ProductEdition

    Private Sub New()
        MyBase.New(Nothing)
    End Sub

    ''' <summary>p_Permissions are the product permissions a checkout reads from the licence (its packs and limits).</summary>
    Public Shared Sub Attach(p_Context As Galvator.DT.XLUtil.AddinContext, p_Edition As Galvator.DT.Core.ProductEdition,
                             Optional p_Permissions As Galvator.DT.Core.ProductPermissions = Nothing)
        Dim l_License = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(AddinTestLicense)), AddinTestLicense)
        l_License.m_TestEdition = p_Edition
        GetType(Galvator.DT.XLUtil.AddinLicense).GetField("m_ProductPermissions", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(l_License, p_Permissions)
        p_Context.AttachLicense(l_License)
    End Sub

    Public Overrides ReadOnly Property Edition As Galvator.DT.Core.ProductEdition
        Get
            Return m_TestEdition
        End Get
    End Property

End Class

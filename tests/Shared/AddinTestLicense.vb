' Test-only: a licence as a checkout leaves it, attached by a test behind the add-in's licence check (never in product code).
' AddinContext.License is typed AddinLicense, whose only constructor checks out (refused here): it is made without it.
Friend Class AddinTestLicense
    Inherits Galvator.DT.XLUtil.AddinLicense

    Private m_TestEdition As Galvator.DT.Core.ProductEdition

    Private Sub New()
        MyBase.New(Nothing)
    End Sub

    Public Shared Sub Attach(p_Context As Galvator.DT.XLUtil.AddinContext, p_Edition As Galvator.DT.Core.ProductEdition)
        Dim l_License = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(AddinTestLicense)), AddinTestLicense)
        l_License.m_TestEdition = p_Edition
        p_Context.AttachLicense(l_License)
    End Sub

    Public Overrides ReadOnly Property Edition As Galvator.DT.Core.ProductEdition
        Get
            Return m_TestEdition
        End Get
    End Property

End Class

Imports Galvator.Risk.XDK

Public Class Test_RiskProductInformation
	Inherits TestSet

    Public Shared Sub Test_RiskProductInformation_Copyright(ByVal p_TestHelper As ITestHelper)
        ' The expected text is built from Date.Now.Year, so it follows the clock year at run time
        ' rather than a fixed year.
        p_TestHelper.Assert.EqualStrings("Copyright © " & Date.Now.Year.ToString & " Cydavio LLC",
                                         XDK.Risk.ProductInformation.Copyright, "Copyright", True)
    End Sub

    Public Shared Sub Test_RiskProductInformation_EditionAndLimitations(ByVal p_TestHelper As ITestHelper)
        Dim l_Assert As IAssert = p_TestHelper.Assert

        l_Assert.EqualEnums(RiskEdition.Professional, XDK.Risk.ProductInformation.Edition, GetType(RiskEdition), "Edition")
        l_Assert.EqualEnums(RiskProductType.RISK, XDK.Risk.ProductInformation.ProductType, GetType(RiskProductType), "ProductType")

        ' Neither a model-size limit nor watermarked graphs is expected alongside the Professional
        ' edition checked above.
        l_Assert.EqualBooleans(False, XDK.Risk.ProductInformation.LimitedModelSize, "Limited Model Size")
        l_Assert.EqualBooleans(False, XDK.Risk.ProductInformation.WatermarkedGraphs, "Watermarked Graphs")
    End Sub

    Public Shared Sub Test_RiskProductInformation_Language(ByVal p_TestHelper As ITestHelper)
        p_TestHelper.Assert.EqualEnums(RiskLanguage.English, XDK.Risk.ProductInformation.Language, GetType(RiskLanguage), "Language")
    End Sub

	Public Shared Sub Test_RiskProductInformation_Name(ByVal p_TestHelper As ITestHelper)
        p_TestHelper.Assert.EqualStrings("@RISK for Excel", XDK.Risk.ProductInformation.Name, "Name", True)
	End Sub
	
	Public Shared Sub Test_RiskProductInformation_Version(ByVal p_TestHelper As ITestHelper)
		' Compared as an exact string, so this expectation has to change whenever the reported
		' version does.
		p_TestHelper.Assert.EqualStrings("8.9.0", XDK.Risk.ProductInformation.Version, "Version", True)
	End Sub

    Public Shared Sub Test_RiskProductInformation_RegistrationInfo(ByVal p_TestHelper As ITestHelper)
        Dim l_Assert As IAssert = p_TestHelper.Assert

        Dim l_Info As String = XDK.Risk.ProductInformation.RegisteredCompany

        ' Since we don't know what the registration info will be for the computer that this is being run on, we simply make sure that the
        ' property does not crash.
    End Sub
End Class

Imports Galvator.DT.XLUtil
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.Risk.XDK

''' <summary>
''' Helper class that allows test implementation
''' </summary>
''' <remarks>
''' All the interfaces can be moved to the environment once in
''' a while, they are shielding tests from what interface implementation
''' is used
''' </remarks>
Friend Class TestHelper
    Implements ITestHelper

#Region "Declarations"

    Private ReadOnly m_ExcelApplication As Application = XDK.Risk.ExcelApplication   ' Main Excel application
    ''' <summary>
    ''' Resolved once per helper. File names passed to OpenTestFile are relative to this folder.
    ''' </summary>
    Private ReadOnly m_TestFilesPath As String = GetTestFilesPath()             ' Testing workbooks path location
    Private ReadOnly m_Assert As IAssert            ' Assert mechanism

#End Region 'Declarations

#Region "Construction"

    ''' <summary>
    ''' Creates the test helper class
    ''' </summary>
    Friend Sub New(p_Assert As IAssert)
        m_Assert = p_Assert
    End Sub

    ''' <summary>
    ''' Gets path location for the working directory.
    ''' </summary>
    Private Function GetTestFilesPath() As String
        Return ProductInfo.GalvatorSystemDirectory & "\Testing\Test Files"
    End Function

#End Region 'Construction

#Region "Helper functionality"

    ''' <summary>
    ''' Assertion interface
    ''' </summary>
    Private ReadOnly Property Assert() As IAssert Implements ITestHelper.Assert
        Get
            Return m_Assert
        End Get
    End Property

    ''' <summary>
    ''' Application
    ''' </summary>
    Private ReadOnly Property ExcelApplication() As Application Implements ITestHelper.ExcelApplication
        Get
            Return m_ExcelApplication
        End Get
    End Property

#End Region 'Helper functionality

#Region "Test helper methods"

    ''' <summary>
    ''' Opens testing workbook
    ''' </summary>
    ''' <param name="p_FileName">Desired testing file name</param>
    ''' <param name="p_WithSimulation">Should the workbook include simulation?</param>
    Private Function OpenTestFile(p_FileName As String, Optional p_WithSimulation As Boolean = False) As Workbook Implements ITestHelper.OpenTestFile
        ' Saved before the Try so that Finally restores the caller's setting even if Open,
        ' loading or the simulation throws.
        Dim oldAlerts = XDK.Risk.DisplayAlerts
        Dim wb As Workbook = Nothing
        Try
            ' Do not display irrelevant messages
            XDK.Risk.DisplayAlerts = False
            Dim fullpath = m_TestFilesPath & "\" & p_FileName
            ' Opened read-only, so a test run cannot save over the test file.
            wb = m_ExcelApplication.Workbooks.Open(fullpath, ReadOnly:=True)
            ' Automatically load Risk 
            XDK.Risk.Simulation.Settings.LoadFromWorkbook(wb)
            XDK.Risk.RefreshUI()
            If p_WithSimulation Then
                XDK.Risk.Simulation.Settings.AutomaticResultsDisplay = RiskAutomaticResultsDisplay.Complete
                ' A fixed seed gives the same simulation results on every run, so tests can
                ' assert fixed numbers.
                XDK.Risk.Simulation.Settings.RandomSeed = 1
                XDK.Risk.Simulation.Start()
            End If
            Return wb
        Catch
            If wb IsNot Nothing Then wb.Close(SaveChanges:=False)
            Throw
        Finally
            XDK.Risk.DisplayAlerts = oldAlerts
        End Try
    End Function

#End Region 'Test helper methods

End Class

' Wraps a copula type so a combo box can show it as readable text. ToString starts from the name
' given by CopulaCoreUtil and, only when the constructor's flag is set, adds " - " and a family
' description taken from the string server. The CopulaType property returns the wrapped value, so
' a selected item maps back to its enum member. The region also opens a partial ModelListDialog
' class, derived from GalvatorWindow and implementing IModelListDialog, which adds no members
' here.
#Region "Imports"

Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI

#End Region

#Region "Class CopulaTypeDisplayItem"
''' <summary>
''' Class used to display a copula type in a combo box.
''' </summary>
Public Class CopulaTypeDisplayItem

	Private m_CopulaType As CopulaType
	Private m_IncludeDescriptionsOfReflections As Boolean
	''' <summary>
	''' Source of the description strings; ToString reads it only when
	''' m_IncludeDescriptionsOfReflections is True.
	''' </summary>
	Private m_CorrelationStringServer As StringServer

	''' <summary>
	''' Creates our display item.
	''' </summary>
	Public Sub New(p_CopulaType As CopulaType, p_IncludeDescriptionsOfReflections As Boolean, p_Server As StringServer)
		m_CorrelationStringServer = p_Server
		m_CopulaType = p_CopulaType
		m_IncludeDescriptionsOfReflections = p_IncludeDescriptionsOfReflections
	End Sub

	''' <summary>
	''' Creates the display name of the copula type.
	''' </summary>
	Public Overrides Function ToString() As String
		Dim Result As String
		Result = CopulaCoreUtil.CopulaName(m_CopulaType)

		If m_IncludeDescriptionsOfReflections = True Then
			Result = Result & " - "
			' Types sharing a family share one resource key. Archimedean and elliptical types get
			' fixed text, and gross data gets the empirical-data text.
			Select Case m_CopulaType
				Case CopulaType.CT_ArchimedeanClayton, CopulaType.CT_ArchimedeanFrank, CopulaType.CT_ArchimedeanGumbel
					Result = Result & m_CorrelationStringServer.ResourceString("CopulaDescription_ArchimedeanCopula")
				Case CopulaType.CT_EllipticalGaussian, CopulaType.CT_EllipticalT
					Result = Result & m_CorrelationStringServer.ResourceString("CopulaDescription_EllipticalCopula")
				Case CopulaType.CT_ReversedClayton, CopulaType.CT_ReversedFGM, CopulaType.CT_ReversedPlackett
					' Reversed and mirror types pass the enum member's name as an extra argument
					' to the resource lookup, so one key can serve every type in its group.
					Result = Result & m_CorrelationStringServer.ResourceString("CopulaDescription_ReversedAll", m_CopulaType.ToString())
				Case CopulaType.CT_ReversedBivariateExtremeValues, CopulaType.CT_ReversedFrank, CopulaType.CT_ReversedGumbel
					Result = Result & m_CorrelationStringServer.ResourceString("CopulaDescription_ReversedX", m_CopulaType.ToString())
				Case CopulaType.CT_MirrorModelX, CopulaType.CT_MirrorModelXY
					Result = Result & m_CorrelationStringServer.ResourceString("CopulaDescription_ReversedY", m_CopulaType.ToString())
				Case CopulaType.CT_GrossData
					Result = Result & m_CorrelationStringServer.ResourceString("CopulaDescription_EmpiricalData")
			End Select
		End If
		Return Result
	End Function

	''' <summary>
	''' Our copula type.
	''' </summary>
	Public ReadOnly Property CopulaType As CopulaType
		Get
			Return m_CopulaType
		End Get
	End Property
End Class
#End Region
#Region "Class ModelListDialog"
Partial Public Class ModelListDialog
	Inherits GalvatorWindow
	Implements IModelListDialog

End Class

#End Region

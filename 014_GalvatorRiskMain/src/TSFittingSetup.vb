' Holds the settings for one time-series fit: input range, transformation options (Box-Cox
' function, detrend differencing, deseasonalizing), forecast options, fit statistic, candidate
' model types and report options. It also turns these settings into fitting-library objects. Each
' new instance first takes its context and derives a registry path, then fills its options from
' either built-in defaults or that path. SaveAsDefaults writes the current options back to the
' same path, so a later instance can pick them up. GetTransformation chains the enabled steps into
' a Transformation, and GetFitDefinition combines the data, that transformation and one model
' object per selected type into an MLE FitDefinition.
Imports System.Collections.ObjectModel
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.TimeSeries
Imports Range = Microsoft.Office.Interop.Excel.Range

Partial Public Class TSFittingSetup
	''' <summary>
	''' Kept so the copy constructor can rebuild the defaults registry path from the same context.
	''' </summary>
	Private m_Context As RiskContext

	''' <summary>
	''' CommonInitialization must run before LoadDefaultOptions, because the registry read uses
	''' m_DefaultsRegistryPath, which CommonInitialization sets; every option field is then
	''' overwritten from the chosen store, whatever the mode.
	''' </summary>
	Public Sub New(ByVal p_Context As RiskContext, ByVal p_Mode As FittingModeEnum, ByVal p_Name As String, ByVal p_InputDataRange As Range, Optional ByVal p_UseInternalDefaultOptions As Boolean = False)
		CommonInitialization(p_Context)

		m_DialogMode = p_Mode
		m_Name = p_Name
		m_InputDataRange = p_InputDataRange
        LoadDefaultOptions(p_UseInternalDefaultOptions)
    End Sub

	''' <summary>
	''' Copies every option field instead of reading a store, and recomputes the registry path from
	''' the source's context rather than copying it. m_Models is a reference type, so both setups
	''' share one model collection until either one's Models setter replaces it.
	''' </summary>
	Public Sub New(ByVal p_Source As TSFittingSetup)
		With p_Source
			CommonInitialization(p_Source.m_Context)
            m_DialogMode = .m_DialogMode
            m_Name = .m_Name
            ' Takes the Cells range of the source's range, which covers the same worksheet cells;
            ' a Nothing source range fails here.
            m_InputDataRange = .m_InputDataRange.Cells
            m_BatchTransformAutomatic = .m_BatchTransformAutomatic
            m_FunctionEnabled = .m_FunctionEnabled
            m_FunctionType = .m_FunctionType
            m_Shift = .m_Shift
            m_DetrendEnabled = .m_DetrendEnabled
            m_DetrendType = .m_DetrendType
            m_DeseasonalizeEnabled = .m_DeseasonalizeEnabled
            m_DeseasonalizeType = .m_DeseasonalizeType
            m_DeseasonalizePeriod = .m_DeseasonalizePeriod
            m_ForecastType = .m_ForecastType
            m_ForecastLength = .m_ForecastLength
            m_ForecastStartIndex = .m_ForecastStartIndex
            m_FitStatisticType = .m_FitStatisticType
            m_Models = .m_Models
            m_ReportIncludesDetailWorksheets = .m_ReportIncludesDetailWorksheets
            m_ReportIncludesCorrelations = .m_ReportIncludesCorrelations
            m_ReportPlacement = .m_ReportPlacement
		End With
	End Sub

	Private Sub CommonInitialization(ByVal p_Context As RiskContext)
		m_Context = p_Context
		' Defaults live in a subkey named by DEFAULTS_KEY_NAME under the context's settings
		' location, for example the settings path followed by a backslash and "TS Fit Definition".
		m_DefaultsRegistryPath = m_Context.SettingDefaults(False) & "\" & DEFAULTS_KEY_NAME
	End Sub

	''' <summary>
	''' Writes to the same registry path that LoadDefaultOptions(False) reads, so the saved values
	''' become the starting options of later instances created without internal defaults.
	''' </summary>
	Public Sub SaveAsDefaults()
		Dim objStore As New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
		WriteOptions(objStore)
	End Sub

#Region " Default Options "

	''' <summary>
	''' With internal defaults the store gets an empty path, and ReadOptions then relies on the
	''' default value it passes with each read; otherwise the values come from the registry path
	''' built in CommonInitialization.
	''' </summary>
	Private Sub LoadDefaultOptions(ByVal p_UseInternalDefaults As Boolean)
		Dim objStore As PersistenceStore
		If p_UseInternalDefaults Then
			objStore = New PersistenceStore(PersistenceStore.StorageLocation.InternalDefaults, "")
		Else
			objStore = New PersistenceStore(PersistenceStore.StorageLocation.Registry, m_DefaultsRegistryPath)
		End If
		ReadOptions(objStore)
	End Sub

	Private Sub WriteOptions(ByVal p_Store As PersistenceStore)
		' The batch-only fields (automatic transform and the three report options) are written
		' only in Batch mode, so a Normal-mode save does not write them. ReadOptions still reads
		' them in either mode.
		If m_DialogMode = FittingModeEnum.Batch Then p_Store.WriteValue(FIELD_BATCHTRANSFORMAUTOMATIC, Nothing, m_BatchTransformAutomatic)
		p_Store.WriteValue(FIELD_FUNCTIONENABLED, Nothing, m_FunctionEnabled)
		' Enums are stored as their integer values and come back through ReadEnum; renumbering an
		' enum member changes the meaning of values saved earlier.
		p_Store.WriteValue(FIELD_FUNCTIONTYPE, Nothing, CInt(m_FunctionType))
		p_Store.WriteValue(FIELD_SHIFT, Nothing, m_Shift)
		p_Store.WriteValue(FIELD_DETRENDENABLED, Nothing, m_DetrendEnabled)
		p_Store.WriteValue(FIELD_DETRENDTYPE, Nothing, CInt(m_DetrendType))
		p_Store.WriteValue(FIELD_DESEASONALIZEENABLED, Nothing, m_DeseasonalizeEnabled)
		p_Store.WriteValue(FIELD_DESEASONALIZETYPE, Nothing, CInt(m_DeseasonalizeType))
		p_Store.WriteValue(FIELD_DESEASONALIZEPERIOD, Nothing, m_DeseasonalizePeriod)
		p_Store.WriteValue(FIELD_FORECASTTYPE, Nothing, CInt(m_ForecastType))
		p_Store.WriteValue(FIELD_FORECASTLENGTH, Nothing, m_ForecastLength)
		p_Store.WriteValue(FIELD_FORECASTSTARTINDEX, Nothing, m_ForecastStartIndex)
		p_Store.WriteValue(FIELD_FITSTATISTICTYPE, Nothing, CInt(m_FitStatisticType))
		' Models are saved as a comma-joined list of function names with the leading "Risk"
		' removed; StringToModelTypes reverses this.
		p_Store.WriteValue(FIELD_MODELS, Nothing, ModelTypesToString(m_Models))
		If m_DialogMode = FittingModeEnum.Batch Then
			p_Store.WriteValue(FIELD_REPORTINCLUDESDETAILWORKSHEETS, Nothing, m_ReportIncludesDetailWorksheets)
			p_Store.WriteValue(FIELD_REPORTINCLUDESCORRELATIONS, Nothing, m_ReportIncludesCorrelations)
			p_Store.WriteValue(FIELD_REPORTPLACEMENT, Nothing, CInt(m_ReportPlacement))
		End If
	End Sub

	Private Sub ReadOptions(ByVal p_Store As PersistenceStore)
        ' Each read passes the value used when the field is absent: transforms off, logarithmic
        ' function, shift 0, first-order differencing, season period 2, last-value forecast of
        ' length 24 from index 0, AIC, all fittable models, both report extras on, and a new
        ' workbook.
        m_BatchTransformAutomatic = p_Store.ReadValue(FIELD_BATCHTRANSFORMAUTOMATIC, Nothing, False)
        m_FunctionEnabled = p_Store.ReadValue(FIELD_FUNCTIONENABLED, Nothing, False)
        m_FunctionType = p_Store.ReadEnum(Of FunctionTypeEnum)(FIELD_FUNCTIONTYPE, Nothing, FunctionTypeEnum.Logarithmic)
        m_Shift = p_Store.ReadValue(FIELD_SHIFT, Nothing, 0.0R)
        m_DetrendEnabled = p_Store.ReadValue(FIELD_DETRENDENABLED, Nothing, False)
        m_DetrendType = p_Store.ReadEnum(Of DetrendTypeEnum)(FIELD_DETRENDTYPE, Nothing, DetrendTypeEnum.Difference1)
        m_DeseasonalizeEnabled = p_Store.ReadValue(FIELD_DESEASONALIZEENABLED, Nothing, False)
        m_DeseasonalizeType = p_Store.ReadEnum(Of DeseasonalizeTypeEnum)(FIELD_DESEASONALIZETYPE, Nothing, DeseasonalizeTypeEnum.Difference1)
        m_DeseasonalizePeriod = p_Store.ReadValue(FIELD_DESEASONALIZEPERIOD, Nothing, 2)
        m_ForecastType = p_Store.ReadEnum(Of ForecastSyncEnum)(FIELD_FORECASTTYPE, Nothing, ForecastSyncEnum.LastValue)
        m_ForecastLength = p_Store.ReadValue(FIELD_FORECASTLENGTH, Nothing, 24)
        m_ForecastStartIndex = p_Store.ReadValue(FIELD_FORECASTSTARTINDEX, Nothing, 0)
        m_FitStatisticType = p_Store.ReadEnum(Of Statistic.StatisticType)(FIELD_FITSTATISTICTYPE, Nothing, Statistic.StatisticType.AIC)
        ' A String-typed Nothing is passed as the default, so a missing Models value comes back as
        ' Nothing and the next step maps it to every fittable model type.
        Dim strDefaultModels As String = Nothing
        Dim strModels As String = p_Store.ReadValue(FIELD_MODELS, Nothing, strDefaultModels)
		m_Models = If(strModels Is Nothing, AllModelTypes, StringToModelTypes(strModels))
        m_ReportIncludesDetailWorksheets = p_Store.ReadValue(FIELD_REPORTINCLUDESDETAILWORKSHEETS, Nothing, True)
        m_ReportIncludesCorrelations = p_Store.ReadValue(FIELD_REPORTINCLUDESCORRELATIONS, Nothing, True)
        m_ReportPlacement = p_Store.ReadEnum(Of ReportPlacementEnum)(FIELD_REPORTPLACEMENT, Nothing, ReportPlacementEnum.NewWorkbook)
    End Sub

	''' <summary>
	''' For each type, builds its model object, takes FunctionNameAtRisk and strips a leading
	''' "Risk"; a name such as RiskXyz is stored as Xyz. Order is kept, and an empty collection
	''' gives an empty string.
	''' </summary>
	Private Function ModelTypesToString(ByVal p_ModelTypes As Collection(Of Type)) As String
		Const c_MODELSEPARATOR As String = ","
		Return String.Join(c_MODELSEPARATOR, (From modelType In p_ModelTypes Select StringUtil.RemoveLeadingString(modelType.GetModelObject.FunctionNameAtRisk, "Risk")))
	End Function

	''' <summary>
	''' Splits on commas without trimming, so a space next to a comma becomes part of a name. Each
	''' piece is looked up with Model.ModelByFunctionName, and the collection holds the type of the
	''' returned model.
	''' </summary>
	Private Function StringToModelTypes(ByVal p_String As String) As Collection(Of Type)
		Const c_MODELSEPARATOR As String = ","
		Dim arrayOfStrings As String() = p_String.Split(c_MODELSEPARATOR)
		Return New Collection(Of Type)((From singleString In arrayOfStrings Select modelType = Model.ModelByFunctionName(singleString).GetType).ToList)
	End Function
	''' <summary>
	''' Takes the first item of each tuple from Model.AllFittableModelTypes and returns a new
	''' collection on every call, so callers can change it without touching the source list.
	''' </summary>
	Private Function AllModelTypes() As Collection(Of Type)
		Return New Collection(Of Type)((From item In Model.AllFittableModelTypes Select item.Item1).ToList)
	End Function
#End Region

	''' <summary>
	''' Adds steps in a fixed order: function transform, then detrending, then deseasonalizing. A
	''' disabled option adds nothing, so with all three off the Transformation gets an empty
	''' collection.
	''' </summary>
	Public Function GetTransformation() As Transformation
        Dim collSingleTransformations As New Collection(Of Galvator.DT.TimeSeries.SingleTransformation)
        If m_FunctionEnabled Then
            Dim dblA As Double
            ' The first Box-Cox argument is 0.5 for square root and 0 otherwise; a Box-Cox
            ' parameter of 0 is the log transform, so Logarithmic and any unlisted value both give
            ' a log. m_Shift is passed only when the function is enabled.
            Select Case m_FunctionType
                Case FunctionTypeEnum.SquareRoot : dblA = 0.5
                Case Else : dblA = 0
            End Select
            collSingleTransformations.Add(New TransformBoxCox(dblA, m_Shift, True))
        End If
        If m_DetrendEnabled Then
            Dim iLag As Integer
            ' Difference1 gives 1 and Difference2 gives 2; the Else branch giving 0 is reached
            ' only by a value outside the enum. The diff step gets this number first and a fixed 1
            ' second.
            Select Case m_DetrendType
                Case DetrendTypeEnum.Difference1 : iLag = 1
                Case DetrendTypeEnum.Difference2 : iLag = 2
                Case Else : iLag = 0
            End Select
            collSingleTransformations.Add(New TransformDiff(iLag, 1))
        End If
        ' Difference1 and Difference2 build the same diff step as detrending, but with the season
        ' period as the second argument; Additive uses a separate step built from the period. A
        ' value not listed here adds no step.
        If m_DeseasonalizeEnabled Then
            Select Case m_DeseasonalizeType
                Case DeseasonalizeTypeEnum.Additive : collSingleTransformations.Add(New TransformDeseasonAdditive(m_DeseasonalizePeriod))
                Case DeseasonalizeTypeEnum.Difference1 : collSingleTransformations.Add(New TransformDiff(1, m_DeseasonalizePeriod))
                Case DeseasonalizeTypeEnum.Difference2 : collSingleTransformations.Add(New TransformDiff(2, m_DeseasonalizePeriod))
            End Select
        End If
        Return New Galvator.DT.TimeSeries.Transformation(collSingleTransformations)
    End Function

	''' <summary>
	''' When p_Data is Nothing no FitInput is built, and the definition carries only the method and
	''' models. Otherwise the data is wrapped with a fresh transformation, the Name property and a
	''' final argument of 0.
	''' </summary>
	Public Function GetFitDefinition(ByVal p_Data As Double()) As DT.TimeSeries.FitDefinition
		Dim objInput As DT.TimeSeries.FitInput = Nothing
		If p_Data IsNot Nothing Then
			Dim objTransformation As Transformation = GetTransformation()
			objInput = New DT.TimeSeries.FitInput(p_Data, objTransformation, Name, 0)
		End If
		' The method is always MLE; m_FitStatisticType and the forecast options are not used in
		' building the definition.
		Dim enuMethod As DT.TimeSeries.FitDefinition.FitMethod = DT.TimeSeries.FitDefinition.FitMethod.MLE
		Dim collModels As New Collection(Of Galvator.DT.TimeSeries.Model)
		' Builds a new model object for each selected type on every call, so repeated definitions
		' do not share model instances.
		For Each mt In m_Models
			collModels.Add(mt.GetModelObject)
		Next
		Dim objFitDef As New DT.TimeSeries.FitDefinition(objInput, enuMethod, collModels)
		Return objFitDef
    End Function

#Region " Properties "

	''' <summary>
	''' The mode in which the Fitting Dialog is executing
	''' </summary>
	Public Enum FittingModeEnum
		''' <summary>
		''' Fit an individual set of data
		''' </summary>
		Normal = 0
		''' <summary>
		''' Fit all the data in a batch
		''' </summary>
		Batch = 1
	End Enum

	''' <summary>
	''' The mode using which the 'forecast' values are chosen (in terms of
	''' synchronization with an external driver)
	''' </summary>
    Public Enum ForecastSyncEnum
        ''' <summary>
        ''' The replacement value with be the first one
        ''' </summary>
        FirstValue = 0
        ''' <summary>
        ''' The replacement value will be the last value
        ''' </summary>
        LastValue = 1
        ''' <summary>
        ''' None: Any value
        ''' </summary>
        AnyValue = 2

    End Enum

    Public Enum FunctionTypeEnum
        Logarithmic = 0
        SquareRoot = 1
    End Enum


    Public Enum DetrendTypeEnum
        Difference1 = 0
        Difference2 = 1
    End Enum


    Public Enum DeseasonalizeTypeEnum
        Difference1 = 0
        Difference2 = 1
        Additive = 2
    End Enum

    ''' <summary>
    ''' Where best to place the report
    ''' </summary>
    Public Enum ReportPlacementEnum
        ''' <summary>
        ''' In the active workbook
        ''' </summary>
        ActiveWorkbook = 0
        ''' <summary>
        ''' In a new workbook
        ''' </summary>
        NewWorkbook = 1
        ''' <summary>
        ''' After the last used column
        ''' </summary>
        AfterLastUsedColumn = 2
        ''' <summary>
        ''' Query for starting cell
        ''' </summary>
        QueryForStaringCell = 3
    End Enum

    ''' <summary>
    ''' The setter is private, so the mode is fixed once a constructor has run; it decides whether
    ''' WriteOptions saves the batch-only fields.
    ''' </summary>
    Public Property DialogMode() As FittingModeEnum
        Get
            Return m_DialogMode
        End Get
        Private Set(ByVal p_Mode As FittingModeEnum)
            m_DialogMode = p_Mode
        End Set
    End Property
    ''' <summary>
    ''' The name of the current fit
    ''' </summary>
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal p_Name As String)
            m_Name = p_Name
        End Set
    End Property

    Public Property InputDataRange() As Range
        Get
            Return m_InputDataRange
        End Get
        Set(ByVal value As Range)
            m_InputDataRange = value
        End Set
    End Property

    Public Property BatchTransformAutomatic() As Boolean
        Get
            Return m_BatchTransformAutomatic
        End Get
        Set(ByVal p_TransformAutomatic As Boolean)
            m_BatchTransformAutomatic = p_TransformAutomatic
        End Set
    End Property

    Public Property FunctionEnabled() As Boolean
        Get
            Return m_FunctionEnabled
        End Get
        Set(ByVal p_FunctionEnabled As Boolean)
            m_FunctionEnabled = p_FunctionEnabled
        End Set
    End Property

    Public Property FunctionType() As FunctionTypeEnum
        Get
            Return m_FunctionType
        End Get
        Set(ByVal p_FunctionType As FunctionTypeEnum)
            m_FunctionType = p_FunctionType
        End Set
    End Property

    ''' <summary>
    ''' Passed to the Box-Cox step only when FunctionEnabled is True; it is ignored otherwise.
    ''' </summary>
    Public Property Shift() As Double
        Get
            Return m_Shift
        End Get
        Set(ByVal p_Shift As Double)
            m_Shift = p_Shift
        End Set
    End Property

    Public Property DetrendEnabled() As Boolean
        Get
            Return m_DetrendEnabled
        End Get
        Set(ByVal p_DetrendEnabled As Boolean)
            m_DetrendEnabled = p_DetrendEnabled
        End Set
    End Property

    Public Property DetrendType() As DetrendTypeEnum
        Get
            Return m_DetrendType
        End Get
        Set(ByVal p_DetrendType As DetrendTypeEnum)
            m_DetrendType = p_DetrendType
        End Set
    End Property

    Public Property DeseasonalizeEnabled() As Boolean
        Get
            Return m_DeseasonalizeEnabled
        End Get
        Set(ByVal p_DeseasonalizeEnabled As Boolean)
            m_DeseasonalizeEnabled = p_DeseasonalizeEnabled
        End Set
    End Property

    Public Property DeseasonalizeType() As DeseasonalizeTypeEnum
        Get
            Return m_DeseasonalizeType
        End Get
        Set(ByVal p_DeseasonalizeType As DeseasonalizeTypeEnum)
            m_DeseasonalizeType = p_DeseasonalizeType
        End Set
    End Property

    ''' <summary>
    ''' Used as the second argument of the deseasonalizing diff step or as the period of the
    ''' additive step, and only when deseasonalizing is enabled.
    ''' </summary>
    Public Property DeseasonalizePeriod() As Integer
        Get
            Return m_DeseasonalizePeriod
        End Get
        Set(ByVal p_DeseasonalizePeriod As Integer)
            m_DeseasonalizePeriod = p_DeseasonalizePeriod
        End Set
    End Property

    Public Property ForecastType() As ForecastSyncEnum
        Get
            Return m_ForecastType
        End Get
        Set(ByVal p_ForecastType As ForecastSyncEnum)
            m_ForecastType = p_ForecastType
        End Set
    End Property

    Public Property ForecastLength() As Integer
        Get
            Return m_ForecastLength
        End Get
        Set(ByVal p_Length As Integer)
            m_ForecastLength = p_Length
        End Set
    End Property

    Public Property ForecastStartIndex() As Integer
        Get
            Return m_ForecastStartIndex
        End Get
        Set(ByVal p_StartIndex As Integer)
            m_ForecastStartIndex = p_StartIndex
        End Set
    End Property

    Public Property FitStatisticType() As Galvator.DT.TimeSeries.Statistic.StatisticType
        Get
            Return m_FitStatisticType
        End Get
        Set(ByVal p_FitStatisticType As Galvator.DT.TimeSeries.Statistic.StatisticType)
            m_FitStatisticType = p_FitStatisticType
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the collection given, without copying it; ReadOptions always assigns a
    ''' non-Nothing collection, but assigning Nothing here makes GetFitDefinition fail when it loops
    ''' over the models.
    ''' </summary>
    Public Property Models() As Collection(Of Type)
        Get
            Return m_Models
        End Get
        Set(ByVal p_ModelTypes As Collection(Of Type))
            m_Models = p_ModelTypes
        End Set
    End Property

    Public Property ReportIncludesDetailWorksheets() As Boolean
        Get
            Return m_ReportIncludesDetailWorksheets
        End Get
        Set(ByVal p_ReportIncludesDetailWorksheets As Boolean)
            m_ReportIncludesDetailWorksheets = p_ReportIncludesDetailWorksheets
        End Set
    End Property
    Public Property ReportIncludesCorrelations() As Boolean
        Get
            Return m_ReportIncludesCorrelations
        End Get
        Set(ByVal p_ReportIncludesCorrelations As Boolean)
            m_ReportIncludesCorrelations = p_ReportIncludesCorrelations
        End Set
    End Property

    Public Property ReportPlacement() As ReportPlacementEnum
		Get
			Return m_ReportPlacement
        End Get
        Set(ByVal p_ReportPlacement As ReportPlacementEnum)
            m_ReportPlacement = p_ReportPlacement
        End Set
    End Property
#End Region


#Region " Private and Protected Members "

    ''' <summary>
    ''' Appended to the context's settings path to form the registry location for defaults.
    ''' </summary>
    Private Const DEFAULTS_KEY_NAME As String = "TS Fit Definition"

    ''' <summary>
    ''' These names are the value names in the store; renaming one means values saved under the old
    ''' name are no longer found, and the read falls back to its default.
    ''' </summary>
    Private Const FIELD_BATCHTRANSFORMAUTOMATIC As String = "BatchTransformAutomatic"
    Private Const FIELD_FUNCTIONENABLED As String = "FunctionEnabled"
    Private Const FIELD_FUNCTIONTYPE As String = "FunctionType"
	Private Const FIELD_SHIFT As String = "Shift"
    Private Const FIELD_DETRENDENABLED As String = "DetrendEnabled"
    Private Const FIELD_DETRENDTYPE As String = "DetrendType"
    Private Const FIELD_DESEASONALIZEENABLED As String = "DeseasonalizeEnabled"
    Private Const FIELD_DESEASONALIZETYPE As String = "DeseasonalizeType"
    Private Const FIELD_DESEASONALIZEPERIOD As String = "DeseasonalizePeriod"
    Private Const FIELD_FORECASTTYPE As String = "ForecastType"
    Private Const FIELD_FORECASTLENGTH As String = "ForecastLength"
    Private Const FIELD_FORECASTSTARTINDEX As String = "ForecastStartIndex"
    Private Const FIELD_FITSTATISTICTYPE As String = "FitStatisticType"
	Private Const FIELD_MODELS As String = "Models"
    Private Const FIELD_REPORTINCLUDESDETAILWORKSHEETS As String = "ReportIncludesDetailWorksheets"
    Private Const FIELD_REPORTINCLUDESCORRELATIONS As String = "ReportIncludesCorrelations"
    Private Const FIELD_REPORTPLACEMENT As String = "ReportPlacement"

    ''' <summary>
    ''' Set only in CommonInitialization and shared by SaveAsDefaults and the registry branch of
    ''' LoadDefaultOptions.
    ''' </summary>
    Private m_DefaultsRegistryPath As String
    Private m_DialogMode As FittingModeEnum
    Private m_Name As String  ' Source Name
    Private m_InputDataRange As Range


    Private m_BatchTransformAutomatic As Boolean
    Private m_FunctionEnabled As Boolean
    Private m_FunctionType As FunctionTypeEnum
    Private m_Shift As Double

    Private m_DetrendEnabled As Boolean
    Private m_DetrendType As DetrendTypeEnum

    Private m_DeseasonalizeEnabled As Boolean
    Private m_DeseasonalizeType As DeseasonalizeTypeEnum
    Private m_DeseasonalizePeriod As Integer

    Private m_ForecastType As ForecastSyncEnum
    Private m_ForecastLength As Integer
    Private m_ForecastStartIndex As Integer

    Private m_FitStatisticType As Galvator.DT.TimeSeries.Statistic.StatisticType
    Private m_Models As Collection(Of Type)

    Private m_ReportIncludesDetailWorksheets As Boolean
    Private m_ReportIncludesCorrelations As Boolean
    Private m_ReportPlacement As ReportPlacementEnum
#End Region

End Class

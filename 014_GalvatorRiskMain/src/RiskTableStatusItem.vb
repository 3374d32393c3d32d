' Describes one status marker on a risk table: its location, tooltip text, image and type. The
' first constructor takes these values directly and types the item as Default. The second derives
' location and image from an Error, Warning or Lock type, and asks RiskTable.StatusToolTip for
' text when none is given. Values are set only in the constructors and exposed through read-only
' properties.
Imports Galvator.DT.CoreUI


Public Class RiskTableStatusItem
	Public ReadOnly Property Type As RiskTableStatusItemType
		Get
			Return _Type
		End Get
	End Property

	Public ReadOnly Property Location As RiskTableStatusLocation
		Get
			Return _Location
		End Get
	End Property

	Public ReadOnly Property ToolTip As String
		Get
			Return _ToolTip
		End Get
	End Property
	Public ReadOnly Property Image As SVGButtonImage
		Get
			Return _Image
		End Get
	End Property

	Private _Type As RiskTableStatusItemType
	Private _Location As RiskTableStatusLocation
	Private _ToolTip As String
	Private _Image As SVGButtonImage

	Public Sub New(ByVal p_Location As RiskTableStatusLocation, ByVal p_ToolTip As String, ByVal p_Image As SVGButtonImage)
		If String.IsNullOrEmpty(p_ToolTip) Then Throw New ArgumentNullException("p_ToolTip")
		' The enum's zero value is refused, so an item built here never carries the value the
		' collection returns when no image is found.
		If p_Image = 0 Then Throw New ArgumentOutOfRangeException("p_Image")

		_Type = RiskTableStatusItemType.Default
		_Location = p_Location
		_ToolTip = p_ToolTip
		_Image = p_Image
	End Sub

	Public Sub New(ByVal p_Context As RiskContext, ByVal p_Type As RiskTableStatusItemType, Optional ByVal p_ToolTip As String = Nothing)
		_Type = p_Type
		' Any type other than these three, Default included, throws.
		Select Case p_Type
			Case RiskTableStatusItemType.Error
				_Location = RiskTableStatusLocation.Left
				' Only Nothing falls back to the context's text; an empty string passed in is kept
				' as is.
				_ToolTip = If(p_ToolTip, RiskTable.StatusToolTip(p_Context, RiskTableStatusItemType.Error))
				_Image = SVGButtonImage.ic_Error
			Case RiskTableStatusItemType.Warning
				_Location = RiskTableStatusLocation.Center
				_ToolTip = If(p_ToolTip, RiskTable.StatusToolTip(p_Context, RiskTableStatusItemType.Warning))
				_Image = SVGButtonImage.ic_Warning
			Case RiskTableStatusItemType.Lock
				_Location = RiskTableStatusLocation.Right
				_ToolTip = If(p_ToolTip, RiskTable.StatusToolTip(p_Context, RiskTableStatusItemType.Lock))
				_Image = SVGButtonImage.ic_Locked
			Case Else
				Throw New ArgumentOutOfRangeException("p_Type")
		End Select
	End Sub

End Class

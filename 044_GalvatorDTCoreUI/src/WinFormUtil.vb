Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports DevExpress.Utils
Imports DevExpress.Utils.Localization
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Localization
Imports DevExpress.XtraTab
Imports DevExpress.XtraTreeList.Localization
Imports System.ComponentModel

''' <summary>
''' Provides Windows Form helper functions.
''' </summary>
Public Class WinFormUtil

	''' <summary>
	''' Index passed to GetDeviceCaps to ask for logical pixels per inch along the screen width.
	''' </summary>
	Private Const LOGPIXELSX As Integer = 88

	''' <summary> 
	''' This is a Window System DPI Scale Factor. Its based on current Device Context 
	''' </summary> 
	<DllImport("gdi32.dll")>
	Private Shared Function GetDeviceCaps(ByVal hdc As IntPtr, ByVal nIndex As Integer) As Integer
	End Function

	''' <summary>
	''' Determine the Windows DPI scale factor.
	'''  - 1 indicates 100% scaling, 
	'''  - 1.5 indicates 150% , 
	'''  - 2 indicates 200% and so on. 
	''' Note that WinForms APIs such as Graphics.DpiX and Graphics.DpiY use values such as 100, 150, 200.
	''' </summary>
	''' <param name="p_Form"> Form on the screen of interest </param>
	''' <param name="p_ImageMode">
	''' If false (the default), return exact system DPI scale factor. Suitable for pixel-based operations.   
	''' If true, return the system DPI scale factor to one of the standard scaling ratios {1, 1.5, 2, 2.5, 3, ...}, suitable for looking up appropriate image to display.    
	''' </param> 
	Public Shared Function DPIScaleFactor(p_Form As Windows.Forms.Form, Optional p_ImageMode As Boolean = False) As Double
		Dim l_GraphicsHandle As IntPtr
		Dim l_DPIScaleFactor As Double

		Using l_Graphics As Graphics = p_Form.CreateGraphics()
			' The HDC is held only for the single GetDeviceCaps call. It must be released
			' before the Graphics is disposed.
			l_GraphicsHandle = l_Graphics.GetHdc

			' 96 pixels per inch is 100% scaling. For example, 144 gives 1.5 and 120 gives
			' 1.25.
			l_DPIScaleFactor = GetDeviceCaps(l_GraphicsHandle, LOGPIXELSX) / 96
			l_Graphics.ReleaseHdc(l_GraphicsHandle)
		End Using

		'round down to nearest 50% for bitmap scaling
		If p_ImageMode Then
			' This rounds down to the nearest half step: 1.25 becomes 1.0, 1.75 becomes 1.5
			' and 2.25 becomes 2.0.
			l_DPIScaleFactor = Math.Floor(l_DPIScaleFactor * 2) / 2
		End If

		Return l_DPIScaleFactor
	End Function

	''' <summary> 
	''' Scale Bitmap as per current Windows DPI Scale Factor 
	''' </summary> 
	''' <param name="p_Image">Bitmap that is to be scaled.</param> 
	Public Shared Function DPICorrectedBitmap(ByVal p_Form As Windows.Forms.Form, ByVal p_Image As Bitmap,
											  Optional p_DPIScaleFactor As Double = Double.NaN, Optional ByVal p_TargetWidth As Integer = 0, Optional ByVal p_TargetHeight As Integer = 0) As Bitmap
		' NaN marks "not supplied", because an optional Double cannot be Nothing. The result
		' is either p_Image itself (factor at or below 1 and no target size) or a new bitmap
		' the caller owns, so compare references before disposing either one.
		If Double.IsNaN(p_DPIScaleFactor) Then
			'no DPI scale factor provided, use current
			p_DPIScaleFactor = DPIScaleFactor(p_Form, False)
		End If

		'prevent OOM on 4k display users - if Windows scale is 200% or higher, no need to scale by double
		If (p_DPIScaleFactor <= 1) AndAlso (p_TargetWidth = 0) AndAlso (p_TargetHeight = 0) Then
			'change to original image, otherwise we will be charged memory for the duplicate image and never release it
			Return p_Image
		End If

		'round down to nearest 50% for bitmap scaling
		Dim l_ImageScaleFactor As Double
		' Same half-step rounding as the image mode of DPIScaleFactor. At 1.25 with a target
		' size, the copy keeps the 100% size.
		l_ImageScaleFactor = Math.Floor(p_DPIScaleFactor * 2) / 2

		Dim l_TargetWidth As Integer
		' A target size is given in 100% units and is scaled here. For example, 16 at 1.5
		' gives 24. Width and height are resolved separately, so supplying only one can change
		' the aspect ratio.
		If p_TargetWidth > 0 Then
			'adjust the target size if we are scaling for a high DPI screen
			l_TargetWidth = CInt(p_TargetWidth * l_ImageScaleFactor)
		Else
			l_TargetWidth = CInt(p_Image.Width * l_ImageScaleFactor)
		End If
		Dim l_TargetHeight As Integer
		If p_TargetHeight > 0 Then
			l_TargetHeight = CInt(p_TargetHeight * l_ImageScaleFactor)
		Else
			l_TargetHeight = CInt(p_Image.Height * l_ImageScaleFactor)
		End If

		Dim l_ScaledBitmap As New Bitmap(l_TargetWidth, l_TargetHeight)
		Using l_Graphics As Graphics = Graphics.FromImage(l_ScaledBitmap)
			' Only scales of 2 and above use nearest neighbour. At 1.5 it would duplicate
			' alternate pixels unevenly, so bicubic smoothing is used below 2.
			If l_ImageScaleFactor >= 2 Then
				'For scales 200% and higher we want to use NearestNeighbor or artifacts can appear.
				l_Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
			Else
				l_Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
			End If

			' The whole source is stretched to fill the destination rectangle.
			l_Graphics.DrawImage(p_Image, New Rectangle(0, 0, l_TargetWidth, l_TargetHeight))
		End Using

		' p_Image is left undisposed here. GetImageStretchedDPI, by contrast, disposes its
		' input.
		Return l_ScaledBitmap
	End Function

	''' <summary>
	''' Helper method used with simple buttons and HiDPI correction, see ScaleControlsForHighDPI
	''' </summary>
	''' <param name="p_Button">Button image will be added to.</param>
	''' <param name="p_Image">Image to add to the button. Null to just correct position.</param>
	''' <param name="p_DontTouchAutoSize">Do not modify AutoSize if button is docked</param>
	Public Shared Sub SetUpSimpleButtonForDPI(p_Button As SimpleButton, Optional p_Image As Bitmap = Nothing, Optional p_DontTouchAutoSize As Boolean = False,
											  Optional p_DPIScaleFactor As Double = Double.NaN, Optional ByVal p_TargetWidth As Integer = 0, Optional ByVal p_TargetHeight As Integer = 0)
		' Pass the unscaled source every time. Passing the button's current, already-scaled
		' image would scale it again.
		If p_Image IsNot Nothing Then
			'always scale the image in case the display has changed since last time
			p_Button.ImageOptions.Image = DPICorrectedBitmap(p_Button.FindForm(), p_Image, p_DPIScaleFactor, p_TargetWidth, p_TargetHeight)
		End If
		p_Button.ImageOptions.Location = ImageLocation.MiddleLeft
		' Docked buttons have AutoSize turned off unless the caller opts out. Undocked buttons
		' are never changed here.
		If p_Button.Dock <> DockStyle.None And p_DontTouchAutoSize = False Then
			p_Button.AutoSize = False
		End If
	End Sub

	''' <summary>
	'''   Alters the size of the text etc. so that it (hopefully!) works correctly (ish) 
	'''   on a "high DPI" (large scaling percentage e.g. > 100%) display. 
	'''   Also scales bitmaps by a suitable whole factor to reduce scurvyness. 
	'''   This is designed to be called for every form in the application at the end of the Form Loaded 
	'''   method, then once more for each "sub form" in the application. 
	'''   The original designer authored dimensions of the fonts/sizes of labels etc. are preserved in  
	'''   the .Tag property so they can be unscaled and rescaled if changing back and fro between different 
	'''   displays 
	'''   Adapted from "https://www.codeproject.com/Articles/20019/High-DPI-Userinterface-Best-Practice" but 
	'''   with reintroduced mangling of font sizes (yuck) to more reliably render on larger screens.Does not 
	'''   scale bitmaps though, those need to be provided at higher resolution, or maybe some fancy kind of  
	'''   variable bitmap provided. 
	''' </summary>
	Public Shared Sub ScaleControlsForHighDPI(p_Form As Windows.Forms.Form)
		' A display at 125% rounds to 1.0 and is left alone. A display at 175% is treated as
		' 150%.
		Dim l_DPIScaleFactor As Double = Math.Floor(DPIScaleFactor(p_Form, False) * 2) / 2

		If l_DPIScaleFactor <= 1 Then
			'normal DPI screen
			Exit Sub
		End If

		'call the recursive work method
		For Each l_CurrentControl As Control In p_Form.Controls
			' This overload changes only images on ButtonBase controls. Each call multiplies
			' the current images again, so call it once per form.
			ScaleControlsForHighDPI_Recursive(l_CurrentControl, l_DPIScaleFactor)
		Next
	End Sub

	''' <summary>
	''' Recursion stops at any ButtonBase, with or without an image, so a button's children are
	''' never visited.
	''' </summary>
	Private Shared Sub ScaleControlsForHighDPI_Recursive(p_Control As Control, p_ScalingFactor As Double)
		' for now just handle button images, others can be added later, e.g. ToolStrip icons...
		Dim l_ButtonBase As ButtonBase = TryCast(p_Control, ButtonBase)

		If l_ButtonBase IsNot Nothing Then
			If l_ButtonBase.Image IsNot Nothing Then
				'scale
				l_ButtonBase.Image = GetImageStretchedDPI(l_ButtonBase.Image, p_ScalingFactor)
				Exit Sub
			End If
		ElseIf p_Control.HasChildren Then
			For Each l_CurrentControl As Control In p_Control.Controls
				ScaleControlsForHighDPI_Recursive(l_CurrentControl, p_ScalingFactor)
			Next
		End If
	End Sub

	''' <summary>
	''' CInt rounds to the nearest integer. For example, 16 at 1.5 gives 24, and 15 at 1.5 gives
	''' 22 (22.5 rounds to even).
	''' </summary>
	Private Shared Function GetImageStretchedDPI(p_Image As Image, p_ScalingFactor As Double) As Image
		Dim l_NewWidth As Integer = CInt(p_Image.Width * p_ScalingFactor)
		Dim l_NewHeight As Integer = CInt(p_Image.Height * p_ScalingFactor)

		Dim l_ScaledBitmap As New Bitmap(l_NewWidth, l_NewHeight)
		Using l_Graphics As Graphics = Graphics.FromImage(l_ScaledBitmap)
			If p_ScalingFactor >= 2 Then
				'For scales 200% and higher we want to use NearestNeighbor or artifacts can appear.
				l_Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
			Else
				l_Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
			End If
			l_Graphics.DrawImage(p_Image, New Rectangle(0, 0, l_NewWidth, l_NewHeight))
		End Using

		' The input is disposed, so each button must hold its own Image instance. An image
		' shared by two buttons would be drawn after disposal.
		p_Image.Dispose()

		Return l_ScaledBitmap
	End Function

	''' <summary>
	''' Alter the size of text etc. so it works (almost) at higher DPI screen scaling.
	''' Recurses Children.
	''' </summary>
	Public Shared Sub ScaleControlsForHighDPI(p_ParentControl As Control, p_ScalingFactor As Double)
		' Unlike the form overload, the factor is used as given, so 1.25 does scale here.
		If p_ScalingFactor <= 1 Then
			'normal DPI screen
			Exit Sub
		End If

		With p_ParentControl
			'scale margins and padding - other than scaling bitmaps this should be the "least worst"
			.SuspendLayout()

			.Padding = New Padding(CInt(.Padding.Left * p_ScalingFactor), CInt(.Padding.Top * p_ScalingFactor),
							CInt(.Padding.Right * p_ScalingFactor), CInt(.Padding.Bottom * p_ScalingFactor))
			.Margin = New Padding(CInt(.Margin.Left * p_ScalingFactor), CInt(.Margin.Top * p_ScalingFactor),
							CInt(.Margin.Right * p_ScalingFactor), CInt(.Margin.Bottom * p_ScalingFactor))
			' Location is not scaled. Children move only through docking and anchoring. Each
			' call multiplies again, so calling twice compounds the scaling.
			.Size = New Size(CInt(.Size.Width * p_ScalingFactor), CInt(.Size.Height * p_ScalingFactor))

			For Each l_CurrentControl As Control In .Controls
				ScaleControlsForHighDPI(l_CurrentControl, p_ScalingFactor)
			Next

			.ResumeLayout()
		End With
	End Sub

	''' <summary>
	''' Allow user to select text from a textbox from the context menu by passing in the parent
	''' </summary>
	''' <param name="p_ParentControl">Primary control to check as well as its controls</param>
	''' <param name="p_BarManager">Bar Manager to use in changing text</param>
	Public Shared Sub RemoveIconsFromTextEditContextMenu(p_ParentControl As Control, p_BarManager As DevExpress.XtraBars.BarManager)
		' ButtonEdit and other editors derived from TextEdit match too. Recursion still
		' continues into the editor's own children.
		Dim cTextEdit = TryCast(p_ParentControl, TextEdit)
		If cTextEdit IsNot Nothing Then
			Dim cPopupMenu As New PopupMenu()
			cPopupMenu.Manager = p_BarManager
			' The Tag carries the editor so that the single shared handler knows which editor
			' the menu belongs to.
			cPopupMenu.Tag = cTextEdit

			' Items are built when the menu opens, not here, so enabled states reflect the
			' current selection, undo state and clipboard.
			AddHandler cPopupMenu.BeforePopup, AddressOf TextEditPopupMenu_BeforePopup
			p_BarManager.SetPopupContextMenu(cTextEdit, cPopupMenu)
		End If

		For Each c As Control In p_ParentControl.Controls
			RemoveIconsFromTextEditContextMenu(c, p_BarManager)
		Next c

	End Sub

	Private Shared Sub TextEditPopupMenu_BeforePopup(sender As Object, e As CancelEventArgs)
		Dim cPopupMenu = TryCast(sender, PopupMenu)
		If cPopupMenu Is Nothing Then
			Exit Sub
		End If
		' Items are rebuilt on every opening, so old links are cleared and their items disposed
		' first to keep them from piling up. The early exits below leave the menu empty.
		Dim l_OldItems As New System.Collections.Generic.List(Of BarItem)
		For Each l_Link As BarItemLink In cPopupMenu.ItemLinks
			l_OldItems.Add(l_Link.Item)
		Next
		cPopupMenu.ClearLinks()
		For Each l_OldItem As BarItem In l_OldItems
			l_OldItem.Dispose()
		Next

		Dim cTextEditor As TextEdit = TryCast(cPopupMenu.Tag, TextEdit)
		If cTextEditor Is Nothing Then
			Exit Sub
		End If

		Dim l_ButtonEdit As ButtonEdit = TryCast(cTextEditor, ButtonEdit)
		If l_ButtonEdit IsNot Nothing Then
			If l_ButtonEdit.Properties.TextEditStyle = TextEditStyles.HideTextEditor Then
				'Don't allow select from context menu when text not editable.
				Exit Sub
			End If
		End If

		' Selection is read after focusing, so the enabled states match what the commands will
		' act on.
		cTextEditor.Focus()
		Dim hasSelection As Boolean = cTextEditor.SelectedText.Length <> 0

		' Captions come from Localizer.Active, so they follow ApplyDXLanguagePreference.
		Dim cBtnUndo As BarButtonItem = New BarButtonItem(cPopupMenu.Manager, Localizer.Active.GetLocalizedString(StringId.TextEditMenuUndo))
		cBtnUndo.Enabled = cTextEditor.CanUndo
		AddHandler cBtnUndo.ItemClick, Sub(sender2, e2) cTextEditor.Undo()

		Dim cBtnCut As BarButtonItem = New BarButtonItem(cPopupMenu.Manager, Localizer.Active.GetLocalizedString(StringId.TextEditMenuCut))
		cBtnCut.Enabled = hasSelection
		AddHandler cBtnCut.ItemClick, Sub(sender2, e2) cTextEditor.Cut()

		Dim cBtnCopy As BarButtonItem = New BarButtonItem(cPopupMenu.Manager, Localizer.Active.GetLocalizedString(StringId.TextEditMenuCopy))
		cBtnCopy.Enabled = hasSelection
		AddHandler cBtnCopy.ItemClick, Sub(sender2, e2) cTextEditor.Copy()

		Dim cBtnPaste As BarButtonItem = New BarButtonItem(cPopupMenu.Manager, Localizer.Active.GetLocalizedString(StringId.TextEditMenuPaste))
		' Clipboard access can throw, for example while another process holds the clipboard.
		' Paste is then left enabled so the user can still try.
		Try
			cBtnPaste.Enabled = System.Windows.Forms.Clipboard.ContainsText()
		Catch ex As Exception
			cBtnPaste.Enabled = True
		End Try
		AddHandler cBtnPaste.ItemClick, Sub(sender2, e2) cTextEditor.Paste()

		Dim cBtnDel As BarButtonItem = New BarButtonItem(cPopupMenu.Manager, Localizer.Active.GetLocalizedString(StringId.TextEditMenuDelete))
		cBtnDel.Enabled = hasSelection
		AddHandler cBtnDel.ItemClick, Sub(sender2, e2)
										  ' Assigning Text moves the caret, so the selection
										  ' start is saved before the removal and restored
										  ' afterwards.
										  Dim c_Position As Integer = cTextEditor.SelectionStart
										  Dim c_Length As Integer = cTextEditor.SelectionLength

										  cTextEditor.Text = cTextEditor.Text.Remove(c_Position, c_Length)

										  cTextEditor.SelectionStart = c_Position
									  End Sub


		Dim cBtnAll As BarButtonItem = New BarButtonItem(cPopupMenu.Manager, Localizer.Active.GetLocalizedString(StringId.TextEditMenuSelectAll))
		cBtnAll.Enabled = cTextEditor.Text.Length > 0
		AddHandler cBtnAll.ItemClick, Sub(sender2, e2) cTextEditor.SelectAll()

		' BeginGroup puts separators before Cut and Select All, giving the groups Undo | Cut
		' Copy Paste Delete | Select All.
		cPopupMenu.AddItem(cBtnUndo)
		cPopupMenu.AddItem(cBtnCut).BeginGroup = True
		cPopupMenu.AddItem(cBtnCopy)
		cPopupMenu.AddItem(cBtnPaste)
		cPopupMenu.AddItem(cBtnDel)
		cPopupMenu.AddItem(cBtnAll).BeginGroup = True

	End Sub

	Public Shared Sub ApplyDXLookAndFeelPreferences()
		Dim defaultLookAndFeel As DevExpress.LookAndFeel.UserLookAndFeel = DevExpress.LookAndFeel.UserLookAndFeel.Default
		ToolTipController.DefaultController.ToolTipType = ToolTipType.Default
		' Both branches set the same settings, so calling this again after the contrast mode
		' changes switches fully. The white border colour stays set, but UseBorderColor False
		' turns it off.
		If Windows.Forms.SystemInformation.HighContrast Then
			defaultLookAndFeel.UseWindowsXPTheme = True
			defaultLookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
			ToolTipController.DefaultController.ToolTipStyle = DevExpress.Utils.ToolTipStyle.WindowsXP
			ToolTipController.DefaultController.Appearance.Options.UseBorderColor = True
			ToolTipController.DefaultController.Appearance.BorderColor = Color.White
			DevExpress.XtraBars.BarAndDockingController.Default.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
		Else
			defaultLookAndFeel.UseWindowsXPTheme = False
			' This name has to match a registered skin exactly.
			defaultLookAndFeel.SetSkinStyle("Galvator Skin")
			ToolTipController.DefaultController.ToolTipStyle = DevExpress.Utils.ToolTipStyle.Default
			ToolTipController.DefaultController.Appearance.Options.UseBorderColor = False
			DevExpress.XtraBars.BarAndDockingController.Default.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Skin
		End If
	End Sub

	Public Shared Sub ApplyDXLanguagePreference(p_Laguage As Galvator.DT.Core.Language)
		Dim cLocalizer = Localizer.Active
		' Each of the three localizers is replaced only when it is not already this product's
		' localizer for the requested language. OrElse ensures the cast runs only after the
		' type test passes.
		If TypeOf cLocalizer IsNot DXLocalizer OrElse CType(cLocalizer, DXLocalizer).PalLanguage <> p_Laguage Then
			Localizer.Active = New DXLocalizer(p_Laguage)
		End If

		Dim cGridLocalizer = GridLocalizer.Active
		If TypeOf cGridLocalizer IsNot DXGridLocalizer OrElse CType(cGridLocalizer, DXGridLocalizer).PalLanguage <> p_Laguage Then
			GridLocalizer.Active = New DXGridLocalizer(p_Laguage)
		End If

		Dim cTreeListLocalizer = TreeListLocalizer.Active
		If TypeOf cTreeListLocalizer IsNot DXTreeListLocalizer OrElse CType(cTreeListLocalizer, DXTreeListLocalizer).PalLanguage <> p_Laguage Then
			TreeListLocalizer.Active = New DXTreeListLocalizer(p_Laguage)
		End If

	End Sub

	''' <summary>
	''' The search starts at the parent, never the control itself, and the nearest match wins.
	''' If nothing matches, p_ParentControl is left unchanged, so initialise it first.
	''' </summary>
	Public Shared Sub GetParentControlOfType(Of T)(p_Control As Control, ByRef p_ParentControl As T)
		Dim l_Parent = p_Control.Parent
		While l_Parent IsNot Nothing
			If GetType(T).IsInstanceOfType(l_Parent) Then
				' The cast goes through Object because a Control cannot be converted directly
				' to an unconstrained T.
				p_ParentControl = CType(CType(l_Parent, Object), T)
				Exit Sub
			End If
			l_Parent = l_Parent.Parent
		End While
	End Sub

	''' <summary>
	''' Select the parent DevExpress XtraTabPage.
	''' </summary>
	''' <param name="p_Control">Control used to select their parent XTraTabPage of type "XtraTabPage".</param>
	Public Shared Sub SelectParentDXTabPage(p_Control As Control)
		Dim l_XtraTabPage As XtraTabPage = Nothing
		Dim l_XtraTabControl As XtraTabControl = Nothing
		' Any failure is swallowed, so this method never throws.
		Try
			GetParentControlOfType(Of XtraTabPage)(p_Control, l_XtraTabPage)
			GetParentControlOfType(Of XtraTabControl)(p_Control, l_XtraTabControl)

			If l_XtraTabControl IsNot Nothing AndAlso l_XtraTabControl IsNot Nothing Then
				l_XtraTabControl.SelectedTabPage = l_XtraTabPage
			End If
		Catch ex As Exception
			'unable to select parent xtratabpage
		End Try
	End Sub

	''' <summary>
	''' Tests if a given control is ultimately contained in a User Control.
	''' </summary>
	Public Shared Function IsOnUserControl(ByVal p_Control As Control) As Boolean
		' Only ancestors are tested, not the control itself. A control sitting directly on a
		' Form returns False.
		If p_Control.Parent Is Nothing Then
			Return False
		End If
		If TypeOf p_Control.Parent Is UserControl Then
			Return True
		End If
		Return IsOnUserControl((p_Control.Parent))
	End Function

	''' <summary>
	''' Ancestors are tested the same way as in IsOnUserControl, matching either a GridControl
	''' or a VGridControl.
	''' </summary>
	Public Shared Function IsOnDXGrid(ByVal p_Control As Control) As Boolean
		If p_Control.Parent Is Nothing Then
			Return False
		End If
		If TypeOf p_Control.Parent Is DevExpress.XtraGrid.GridControl OrElse TypeOf p_Control.Parent Is DevExpress.XtraVerticalGrid.VGridControl Then
			Return True
		End If
		Return IsOnDXGrid((p_Control.Parent))
	End Function

End Class

Public Enum DisplayAlertsOffQueryAction
	''' <summary>Return true, do not display the query.</summary>
	ReturnTrue = 0

	''' <summary>Return false, do not display the query.</summary>
	ReturnFalse = 1

	''' <summary>Return cancel, do not display the query.</summary>
	ReturnCancel = 2

	''' <summary>Display the query.</summary>
	StillDisplayQuery = 3
	UseDefault = 4
End Enum

''' <summary>
''' When attached to a window, indicates whether related docked windows should be disabled or enabled when
''' the window is activated or deactivated.
''' </summary>
Public Enum AppEnabledState
	''' <summary>Child windows and host form are enabled after activation and disabled after deactivation.</summary>
	FullyEnabled = 0

	''' <summary>Host Application is disabled after activation and enabled after deactivation.</summary>
	HostAppDisabledChildWindowsEnabled = 1

	''' <summary>Host Application is enabled after activation and disabled after deactivation.</summary>
	HostAppEnabledChildWindowsDisabled = 2

	''' <summary>All related windows are disabled after activation and enabled after deactivation.</summary>
	FullyDisabled = 3

	''' <summary>Set while an optimization runs.</summary>
	EnabledWhileRunning = 4
	WindowOpen = 5
	WizardOpen = 6
	SimulationPaused = 7
	AllowedIfNonAppRelatedModalDialogShown = 8
	RibbonAndMenuOnly = 9
	[Partial] = 10
	ConvOptDialogBox = 11
End Enum

Public Enum DTSFeatureCodes
	ScheduleRiskAnalysis = 64
End Enum

Imports System.IO
Imports System.Xml
Imports System.Net
Imports System.Text
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core

''' <summary>
''' Base for a product ribbon. Subclasses override GetState and GetDynamicMenu. Both default to
''' Nothing, which makes Update and DynamicMenuXMLDefinition do nothing.
''' </summary>
Public MustInherit Class RibbonController

    'This class handles the logic for working with the product's xlam ribbon file.
    'The ribbon xlam file (visibly) appears and disappears as controls in this
    'file are enabled and disabled.  The code here deals with all of that, as well
    'as some event trapping that happens within the XML data.
    '
    'Older versions of this library relied on the ribbon xlam being present all the
    'time in a hidden window, but later versions of Excel default to cleaning out 
    'workbooks (actually inactive workbooks, but we're not going to have multiple
    'ribbons open at the same time, so this condition includes a hidden/unused ribbon)
    'since they're an ActiveX security risk.  It seems circa Excel 2016 they started 
    'being a bit more diligent in this doctrine.

    'This class now attempts to detect if the Excel version being used is one that is
    'known to clean out hidden ribbons, and if so it stops hiding the ribbon.  There is 
    'therefore a bit more tight integration with the global state of the application,
    'which wasn't here in the old versions.

    Private m_Context As AddinContext
    Private m_VisibleRibbonPath As String = Nothing
    Private m_HiddenRibbonPath As String = Nothing
    Private m_VBAControllerInitializationRoutine As String
    Private m_RibbonIsHidden As Boolean
    Private m_VBAController As Object
    Private m_RibbonWorkbook As Microsoft.Office.Interop.Excel.Workbook
    Private m_InCellEditingMode As Boolean
    Private m_NewsButton As RibbonItemState

    Public Sub New(
                  ByVal p_Context As AddinContext,
                  ByVal p_Directory As String,
                  ByVal p_RootFileName As String,
                  ByVal p_VBAControllerInitializationRoutine As String,
                  Optional ByVal p_HiddenRibbonSupported As Boolean = False)

        Try
            p_Context.DebugLog.WriteText("Initializing Ribbon", True)

            m_Context = p_Context

            'The "root" name will have the language appended to it (for this particular workbook)
            Dim presentationFileName As String = p_RootFileName & "_" &
                Localization.LanguageAbbreviation(p_Context.Language) & ".xlam"

            m_VisibleRibbonPath = p_Directory & "\" & presentationFileName

            m_Context.DebugLog.WriteText("Visible Ribbon Path = " & m_VisibleRibbonPath, False)

            If Not File.Exists(m_VisibleRibbonPath) Then
                Throw New FileNotFoundException("Unable to locate ribbon file.", m_VisibleRibbonPath)
            End If

            m_Context.DebugLog.WriteText("File exists", False)

            If p_HiddenRibbonSupported Then

                m_HiddenRibbonPath = p_Directory & "\" & p_RootFileName & "_HI.xlam"

                If Not File.Exists(m_HiddenRibbonPath) Then
                    ' A missing _HI file silently disables hiding. The Hidden setter then
                    ' throws when asked to hide.
                    m_HiddenRibbonPath = Nothing
                End If

                m_Context.DebugLog.WriteText("Hidden Ribbon Path = " &
                    If(m_HiddenRibbonPath Is Nothing, "<NULL>", m_HiddenRibbonPath), False)
            End If

            ' VB string comparison treats Nothing as "", so a missing routine name is rejected
            ' too.
            If p_VBAControllerInitializationRoutine = "" Then
                Throw New ArgumentException("Missing VBAControllerInitializationRoutine")
            End If

            m_VBAControllerInitializationRoutine = p_VBAControllerInitializationRoutine

            ' Initialize buttons for news section
            m_NewsButton = New RibbonItemState("CydavioCommand_News", True, True, False, "")

            ' Load content from web for News button (do not block main thread)
            Dim sURL As String = String.Format(WebUtil.GetHTTP(GalvatorHTTP.NewsFeed, p_Context.Language, p_Context.UseTestNews),
                 p_Context.Product.ToString.ToLower, p_Context.Version.Major)
            ' The news button is created above before the request starts, so the callback
            ' always finds it. The fetch runs asynchronously with a 60 second timeout over TLS
            ' 1.2 and does not delay loading the ribbon.
            Dim dlg As WebUtil.TryGetWebContentCallbackDelegate = AddressOf GetNewsButtonContent
            WebUtil.TryGetWebContentAsync(sURL, dlg, SecurityProtocolType.Tls12, 60000)

            LoadRibbonWorkbook()

        Finally
            ' Runs on every exit, including the file and argument exceptions thrown above.
            m_Context.DebugLog.IndentSubtract()
        End Try
    End Sub

    Public Sub Close()

        ' Shutdown is scheduled by workbook name, so the COM references below can be released
        ' straight after.
        If Not m_RibbonWorkbook Is Nothing Then
            StartCloseAsync()
        End If

        If Not m_VBAController Is Nothing Then
            Marshal.ReleaseComObject(m_VBAController)
            m_VBAController = Nothing
        End If
        If Not m_RibbonWorkbook Is Nothing Then
            Marshal.ReleaseComObject(m_RibbonWorkbook)
            m_RibbonWorkbook = Nothing
        End If
    End Sub

    'Recently (2018) Excel has started leaving closed ribbon files
    ' open, which presumably happens every time the xlam ribbon
    ' processes one of the application events.   This hack Is
    ' intended to work around this nonsense.   It works by
    ' setting up a collection of asynchronous calls ( to the
    ' xlam ribbon file) to attempt to shut it down.  Eventually
    ' one of them hits in a quantum slot when the ribbon
    ' isn't being used any more.  We've never seen a case
    ' where more than one try has been needed, but we set up
    ' more than one just in case.
    Private Shared s_CloseAsyncAttempts As List(Of DateTime)
    Private Shared s_CloseAsyncProcedure As String
    ''' <summary>
    ''' Schedules the ribbon's shutdown macro three times: now, after 5 seconds and after 10
    ''' seconds. The times are kept because Application.OnTime can only cancel a schedule given
    ''' the same time and procedure name.
    ''' </summary>
    Private Sub StartCloseAsync()

        s_CloseAsyncAttempts = New List(Of DateTime)

        Dim s As String = ""

        Select Case m_Context.Product
            Case Galvator.DT.Core.Product.Risk
                s = m_RibbonWorkbook.Name & "!RiskShutdownRibbon"
            Case Else
                s = m_RibbonWorkbook.Name & "!ShutdownRibbon"
        End Select

        m_Context.DebugLog.WriteText("Start asynchronous calls to " & s, False)
        s_CloseAsyncProcedure = s

        For i As Integer = 0 To 2
            Dim t As DateTime = Now().AddSeconds(i * 5)
            m_RibbonWorkbook.Application.OnTime(t, s, , True)
            s_CloseAsyncAttempts.Add(t)
        Next
    End Sub

    Private Sub StopCloseAsync()
        If s_CloseAsyncAttempts Is Nothing Or m_RibbonWorkbook Is Nothing Then
            Return
        End If

        Dim s As String = ""

        Select Case m_Context.Product
            Case Galvator.DT.Core.Product.Risk
                s = m_RibbonWorkbook.Name & "!RiskShutdownRibbon"
            Case Else
                s = m_RibbonWorkbook.Name & "!ShutdownRibbon"
        End Select

        m_Context.DebugLog.WriteText("Stop asynchronous calls to " & s, False)

        ' Only slots still in the future are cancelled, because ones that have already run are
        ' no longer pending in Excel. Slots scheduled for a different workbook are left to run.
        For Each t As DateTime In s_CloseAsyncAttempts
            If Now() <= t AndAlso s = s_CloseAsyncProcedure Then
                m_RibbonWorkbook.Application.OnTime(t, s, , False)
            End If
        Next

        s_CloseAsyncAttempts = Nothing
    End Sub


    Private Sub LoadRibbonWorkbook()
        Try

            ' Any ribbon already loaded is shut down and released first, so this same routine
            ' also swaps between the visible and hidden files.
            Me.Close()

            Dim p As String = If(m_RibbonIsHidden, m_HiddenRibbonPath, m_VisibleRibbonPath)
            Dim n As String = Path.GetFileName(p)

            'Sometimes the ribbon workbook is on the Excel workbooks collection already.
            'This can be the case if workbook protection is turned on in some cases,
            'and it also happens periodically when Clouds7 or 8 are loaded.  We're not 
            'sure why, but we suspect an interaction of XLAM add-ins.
            If XLUtil.XLWorkbook.Exists(m_Context.ExcelApplication, p) Then
                ' The Workbooks collection is indexed by file name, not by full path.
                m_RibbonWorkbook = m_Context.ExcelApplication.Workbooks(n)
                m_Context.DebugLog.WriteText("Attached to already open ribbon file.", False)

                'The other and likely much more common case is that the ribbon workbook is
                ' not loaded.  We load it here:
            Else
                m_Context.DebugLog.WriteText("Opening Ribbon File " & n, False)
                m_RibbonWorkbook = XLWorkbook.OpenFromFile(m_Context.ExcelApplication, p, True)
                m_Context.DebugLog.WriteText("Ribbon workbook opened", False)
            End If

            ' This must follow attaching the workbook. If the same ribbon was closed and
            ' reopened, the shutdown calls scheduled by Close would otherwise close the
            ' workbook just loaded. It also needs m_RibbonWorkbook set, or it returns without
            ' cancelling anything.
            StopCloseAsync()

            ' The hidden ribbon gets no controller, so m_VBAController stays Nothing while
            ' Hidden. The members that call the controller all return early in that state.
            If Not m_RibbonIsHidden Then
                m_Context.DebugLog.WriteText("Initializing Ribbon File", False)
                ' The file name is quoted so that names with spaces or other special
                ' characters still form a valid macro reference.
                m_VBAController = m_Context.ExcelApplication.Run("'" & n & "'!" & m_VBAControllerInitializationRoutine,
                        "Galvator", m_Context.CommonString(CommonString.ParallelPlatform_Duplicate, Nothing, Nothing, Nothing),
                        m_Context.AddinWorkbook.Name)
                m_Context.DebugLog.WriteText("Ribbon workbook initialized.", False)
            End If
        Catch ex As Exception

            ' Every failure here, including one inside Close, reaches the caller as this
            ' single displayable message, with the original as the inner exception.
            Throw New Galvator.DT.Core.PalDisplayableException(
                     "Unable to load ribbon. Please verify it is not being disabled by Excel.", ex)
        End Try
    End Sub

    Public ReadOnly Property RibbonWorkbook() As Microsoft.Office.Interop.Excel.Workbook
        Get
            Return m_RibbonWorkbook
        End Get
    End Property

    Public Property Hidden() As Boolean

        Get
            Return m_RibbonIsHidden
        End Get
        Set(ByVal p_Value As Boolean)
            ' This check comes before any state changes, so a rejected request leaves the
            ' ribbon as it was.
            If p_Value AndAlso (m_HiddenRibbonPath Is Nothing) Then
                Throw New InvalidOperationException("This ribbon doesn't support being hidden.")
            End If

            ' Reloading happens only on an actual change, since it closes and reopens the
            ' ribbon workbook.
            If p_Value <> m_RibbonIsHidden Then
                m_RibbonIsHidden = p_Value
                Me.LoadRibbonWorkbook()
            End If
        End Set
    End Property

    Public Sub ActivateAsync()
        ' Skipped while hidden, because there is no controller then, and while a cell is being
        ' edited.
        If Me.Hidden Or XLUtil.XLApplication.InCellEditingMode(m_Context.ExcelApplication) Then
            Return
        End If

        ' An empty array, since the VBA method takes no arguments.
        Dim arguments(-1) As Object
        XLUtil.XLApplication.CallVBAObjectByName(m_Context.ExcelApplication, m_VBAController, "ActivateAsync",
            Microsoft.VisualBasic.CallType.Method, arguments)
    End Sub

    Public Sub RefreshAsync()
        If Me.Hidden Or XLUtil.XLApplication.InCellEditingMode(m_Context.ExcelApplication) Then
            Return
        End If

        Dim arguments(-1) As Object
        XLUtil.XLApplication.CallVBAObjectByName(m_Context.ExcelApplication, m_VBAController, "RefreshAsync",
                Microsoft.VisualBasic.CallType.Method, arguments)
    End Sub


    Public Sub Update(Optional ByVal p_TriggerAsyncRefreshNow As Boolean = True)

        Dim l_Application As Microsoft.Office.Interop.Excel.Application = m_Context?.ExcelApplication
        If l_Application Is Nothing Then
            Return
        End If
        Dim l_InCellEditingMode As Boolean = XLApplication.InCellEditingMode(l_Application)
        ' This is True only on the first Update after leaving cell edit. Updates during
        ' editing were skipped, so a refresh is forced then, even when
        ' p_TriggerAsyncRefreshNow is False.
        Dim l_TransitionOutOfCellEdit As Boolean = m_InCellEditingMode And Not l_InCellEditingMode

        Try
            If Me.Hidden Or l_InCellEditingMode Then
                Return
            End If

            ' Subclasses supply the state. The base returns Nothing, which makes Update a
            ' no-op.
            Dim l_State As RibbonState = GetState()
            If l_State Is Nothing Then
                Return
            End If

            Dim l_Array(,) As Object = l_State.ConvertToArray()

            Dim arguments(0) As Object
            arguments(0) = l_Array
            XLUtil.XLApplication.CallVBAObjectByName(l_Application, m_VBAController,
                                                      "SetControlStateInformationArray",
                                                      Microsoft.VisualBasic.CallType.Method,
                                                      arguments)

            If l_TransitionOutOfCellEdit OrElse p_TriggerAsyncRefreshNow Then
                RefreshAsync()
            End If

        Catch ex As Exception
            ' Failures are logged and swallowed, so a ribbon update never surfaces as an error
            ' to the caller.
            m_Context.DebugLog.WriteText("Update exeption: " & ex.Message, False)
        Finally
            ' This also runs on the early Return paths, so the editing state is always
            ' recorded for the next call.
            m_InCellEditingMode = l_InCellEditingMode
        End Try

    End Sub

    ''' <summary>
    ''' Nothing means there is no state to push to the ribbon.
    ''' </summary>
    Protected Overridable Function GetState() As RibbonState
        Return Nothing
    End Function

    'This should only be used in scenarios that are actually using
    ' this class, and probably only while in a call of UpdateRibbon.
    Public ReadOnly Property ControlLastVisibleStateReturned(ByVal p_ItemInternalName As String) As Boolean

        Get
            Try
                ' While hidden there is no controller to ask, so False is returned.
                If Me.Hidden Then
                    Return False
                End If

                Dim arguments(0) As Object
                arguments(0) = p_ItemInternalName

                Dim result As Boolean = CBool(XLUtil.XLApplication.CallVBAObjectByName(m_Context.ExcelApplication,
                    m_VBAController, "ControlLastVisibleStateReturned", Microsoft.VisualBasic.CallType.Get, arguments))

                Return result
            Catch ex As Exception
                m_Context.DebugLog.WriteText("ControlLastVisibleStateReturned Error", False)
                ' On failure the control is reported as visible.
                Return True
            End Try
        End Get
    End Property

    Public Function DynamicMenuXMLDefinition(ByVal p_MenuName As String) As String
        ' Returns an empty string rather than markup when hidden or when GetDynamicMenu gives
        ' Nothing.
        If Me.Hidden Then
            Return ""
        End If

        Dim gm As GeneralizedMenu = Me.GetDynamicMenu(p_MenuName)

        If gm Is Nothing Then
            Return ""
        End If

        Dim sb As New StringBuilder
        Using sw As New StringWriter(sb)
            Using xmlw As XmlWriter = XmlWriter.Create(sw)
                xmlw.WriteStartElement("menu", "http://schemas.microsoft.com/office/2006/01/customui")

                Dim mi As GeneralizedMenuItem
                For Each mi In gm.RootItems
                    ConstructDynamicMenuItem(xmlw, mi)
                Next

                xmlw.WriteEndElement()
            End Using
        End Using

        Return sb.ToString()

    End Function

    Protected Overridable Function GetDynamicMenu(ByVal p_MenuName As String) As GeneralizedMenu
        Return Nothing
    End Function

    Private Sub ConstructDynamicMenuItem(ByVal w As XmlWriter, ByVal p_MenuItem As GeneralizedMenuItem,
            Optional ByVal p_ParentItem As GeneralizedMenuItem = Nothing)
        Dim l_Product As String = m_Context.Product.ToString()
        Dim l_ItemClickOnAction As String = l_Product & "RibbonEvent_CommandClick"
        Dim l_GalleryItemSelectedOnAction As String = l_Product &
                                               "RibbonEvent_GalleryItemSelected"
        Dim l_QueryGetPressedName As String = l_Product & "RibbonQuery_DynamicMenuCheck"
        ' The id is prefixed with the product and built from the item's own name, so each
        ' group separator gets a distinct id.
        Dim l_MenuDividerId As String = $"{l_Product}MenuDivider_{p_MenuItem.InternalName}"

        If p_MenuItem.BeginGroup Then
            w.WriteStartElement("menuSeparator")
            w.WriteAttributeString("id", l_MenuDividerId)
            w.WriteEndElement()
        End If

        Select Case p_MenuItem.ItemType
            Case GeneralizedMenu.MenuItemType.SubMenu
                Dim c As ReadOnlyCollection(Of GeneralizedMenuItem) = p_MenuItem.ChildItems
                If p_MenuItem.StyleTags.ContainsKey("Gallery") Then
                    ' Galleries are stored in column-major order, but displaying in gallery order
                    ' traverses each row before moving to the next row.
                    ' We enforce this when the menu itself is being constructed, but for galleries
                    ' nested inside submenus we reorder the gallery contents here
                    Dim l_GalleryColumns As Integer = p_MenuItem.StyleTags("Gallery")

                    w.WriteStartElement("gallery")
                    w.WriteAttributeString("id", p_MenuItem.InternalName)
                    w.WriteAttributeString("label", p_MenuItem.Caption)
                    w.WriteAttributeString("columns", l_GalleryColumns)
                    w.WriteAttributeString("rows", 25)
                    w.WriteAttributeString("itemWidth", 29)
                    w.WriteAttributeString("itemHeight", 27)
                    w.WriteAttributeString("enabled", BoolString(p_MenuItem.Enabled))
                    w.WriteAttributeString("visible", BoolString(p_MenuItem.Visible))
                    If Not String.IsNullOrWhiteSpace(p_MenuItem.Tooltip) Then
                        w.WriteAttributeString("supertip", p_MenuItem.Tooltip)
                    End If
                    w.WriteAttributeString("onAction", l_GalleryItemSelectedOnAction)

                    ' Only the children of a gallery are reordered. Plain menus keep their
                    ' stored order.
                    c = PutGalleryListInRibbonOrder(c, l_GalleryColumns)
                Else
                    w.WriteStartElement("menu")
                    w.WriteAttributeString("id", p_MenuItem.InternalName)
                    w.WriteAttributeString("label", p_MenuItem.Caption)
                    w.WriteAttributeString("enabled", BoolString(p_MenuItem.Enabled))
                    w.WriteAttributeString("visible", BoolString(p_MenuItem.Visible))
                    If Not String.IsNullOrWhiteSpace(p_MenuItem.Tooltip) Then
                        w.WriteAttributeString("supertip", p_MenuItem.Tooltip)
                    End If
                End If

                Dim mi As GeneralizedMenuItem
                For Each mi In c
                    ConstructDynamicMenuItem(w, mi, p_MenuItem)
                Next
                w.WriteEndElement()

            Case GeneralizedMenu.MenuItemType.Command
                If p_ParentItem IsNot Nothing AndAlso p_ParentItem.StyleTags.ContainsKey("Gallery") Then
                    ' This is a gallery item. This is a special case which doesn't need an "onAction"
                    ' string because this controls route through the gallery's OnAction function.
                    ' We also can't use ToggleButton because that would add a "Pressed" state which
                    ' we don't want for gallery items, and we can't set "getPressed" anyways.

                    ' Note: "enabled" and "visible" are properties of the gallery, not the items,
                    ' so we don't need to add here.

                    w.WriteStartElement("item")
                    w.WriteAttributeString("id", p_MenuItem.InternalName)
                    w.WriteAttributeString("label", p_MenuItem.Caption)
                    If Not String.IsNullOrWhiteSpace(p_MenuItem.Tooltip) Then
                        w.WriteAttributeString("supertip", p_MenuItem.Tooltip)
                    End If
                    If Not String.IsNullOrWhiteSpace(p_MenuItem.ImagePath) Then
                        w.WriteAttributeString("image", p_MenuItem.ImagePath)
                    End If
                    w.WriteEndElement()

                Else
                    If p_MenuItem.Checked Then
                        w.WriteStartElement("toggleButton")
                        w.WriteAttributeString("getPressed", l_QueryGetPressedName)
                    Else
                        w.WriteStartElement("button")
                    End If

                    ' The parameter is appended so the same command can appear more than once
                    ' with different parameters and still have a unique id.
                    Dim l_Id As String = p_MenuItem.InternalName
                    If Not String.IsNullOrEmpty(p_MenuItem.Parameter) Then
                        l_Id &= $".{p_MenuItem.Parameter}"
                    End If
                    w.WriteAttributeString("id", l_Id)
                    w.WriteAttributeString("label", p_MenuItem.Caption)
                    If Not String.IsNullOrWhiteSpace(p_MenuItem.Tooltip) Then
                        w.WriteAttributeString("supertip", p_MenuItem.Tooltip)
                    End If
                    If Not String.IsNullOrWhiteSpace(p_MenuItem.ImagePath) Then
                        w.WriteAttributeString("image", p_MenuItem.ImagePath)
                    End If
                    w.WriteAttributeString("enabled", BoolString(p_MenuItem.Enabled))
                    w.WriteAttributeString("visible", BoolString(p_MenuItem.Visible))
                    w.WriteAttributeString("onAction", l_ItemClickOnAction)
                    w.WriteEndElement()

                End If

            Case GeneralizedMenu.MenuItemType.Heading
                w.WriteStartElement("menuSeparator")
                w.WriteAttributeString("id", p_MenuItem.InternalName)
                w.WriteAttributeString("title", p_MenuItem.Caption)
                w.WriteEndElement()

        End Select

    End Sub

    ' The gallery contents are stored in column-major order
    ' But displayed in the ribbon in row order
    ' We take a column ordered list of items and reorder them so that in a listing
    ' form traversing the list items in the ribbon is in sequence
    Private Function PutGalleryListInRibbonOrder(p_Items As ReadOnlyCollection(Of GeneralizedMenuItem),
                                     p_NumColumns As Integer) As ReadOnlyCollection(Of GeneralizedMenuItem)

        ' A single column is already in ribbon order, so the same collection is returned. An
        ' empty list yields an empty list.
        If p_NumColumns = 1 Then
            Return p_Items
        End If

        Dim l_NumItems As Integer = p_Items.Count

        ' Rounds up to whole rows. For 7 items in 3 columns, 2.33 + 0.499999 gives 3 rows,
        ' while 6 items give exactly 2.
        Dim l_NumRows As Integer = CInt((l_NumItems / p_NumColumns) + 0.499999)
        ' This is the number of columns that reach the last row. For 7 items in 3 columns that
        ' is 1, and an exact multiple counts every column as full.
        Dim l_NumCols As Integer = l_NumItems Mod p_NumColumns
        If l_NumCols = 0 Then
            l_NumCols = p_NumColumns
        End If

        Dim itemArray(l_NumRows - 1, p_NumColumns - 1) As GeneralizedMenuItem
        Dim row As Integer = 0
        Dim col As Integer = 1

        For i As Integer = 1 To l_NumItems
            row += 1
            If row > l_NumRows Then
                col += 1
                row = 1
            End If
            ' Once a column past those that fill the last row reaches that row, the item
            ' starts the next column instead. With 7 items in 3 columns the columns hold 3, 2
            ' and 2 items.
            If row = l_NumRows And col > l_NumCols Then
                col += 1
                row = 1
            End If

            itemArray(row - 1, col - 1) = p_Items(i - 1)

        Next i

        Dim newList As New List(Of GeneralizedMenuItem)

        ' Reading row by row turns that column layout into ribbon order, so items 0..6 come
        ' out as 0,3,5,1,4,6,2. Empty slots in the short last row are skipped.
        For row = 1 To l_NumRows
            For col = 1 To p_NumColumns
                If itemArray(row - 1, col - 1) IsNot Nothing Then
                    newList.Add(itemArray(row - 1, col - 1))
                End If
            Next col
        Next row

        Return newList.AsReadOnly()
    End Function

    ''' <summary>
    ''' customUI attributes take lowercase true and false, whereas Boolean.ToString gives "True"
    ''' and "False".
    ''' </summary>
    Private Function BoolString(ByVal p_Bool As Boolean) As String
        If p_Bool Then
            Return "true"
        Else
            Return "false"
        End If
    End Function

    Public ReadOnly Property NewsButton() As RibbonItemState
        Get
            Return m_NewsButton
        End Get
    End Property
    Private Sub GetNewsButtonContent(p_status As Boolean, p_XMLContent As String)
        ' A failed or timed-out fetch leaves the button as the constructor set it.
        If Not p_status Then
            Return
        End If

        Dim newsContent As XElement = XMLUtil.GetXElement(p_XMLContent, "NewsButton")
        With m_NewsButton
            ' A reply without a NewsButton element hides the button. Appending "" turns
            ' missing elements into empty strings instead of Nothing.
            .Visible = (newsContent IsNot Nothing)
            .Label = newsContent?.Element("Label")?.Value & ""
            .Screentip = newsContent?.Element("Screentip")?.Value & ""
            .Supertip = newsContent?.Element("Supertip")?.Value & ""
            .CustomText = newsContent?.Element("Link")?.Value & ""
        End With
    End Sub

End Class

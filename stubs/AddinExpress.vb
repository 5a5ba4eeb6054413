' Stand-in for Add-in Express (AddinExpress.MSO), the framework the add-in's module is built on,
' which no registry serves. It holds the module, ribbon and event classes that the add-in uses, and
' does Office's part with an add-in: connect it to a host Excel (AddinInitialize; the customUI XML
' built from the ribbon components and handed to OnRibbonBeforeLoad; the ribbon built from the XML
' that comes back; OnRibbonLoaded; AddinStartupComplete), press a control, open a dynamic menu,
' ask whether a control shows its label, and disconnect it (AddinBeginShutdown).
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel

Namespace AddinExpress.MSO

    Public Enum ADXHostBitness
        adxHostBitness32
        adxHostBitness64
    End Enum

    Public Enum ADXOfficeHostApp
        ohaExcel = 1
    End Enum

    <Flags> Public Enum ADXRibbons As UInteger
        ExcelWorkbook = 524288
    End Enum

    Public Enum ADXRibbonXBoxStyle
        Vertical = 1
    End Enum

    Public Enum ADXRibbonControlPropertyType
        ShowLabel = 8
    End Enum

    Public Interface IRibbonUI
        Sub Invalidate()
    End Interface

    Public Interface IRibbonControl
        ReadOnly Property Id As String
    End Interface

    Friend Class RibbonUI
        Implements IRibbonUI

        ''' <summary>Labels are asked for each time the ribbon is shown, so nothing is cached.</summary>
        Public Sub Invalidate() Implements IRibbonUI.Invalidate
        End Sub
    End Class

    Friend Class RibbonControl
        Implements IRibbonControl

        Public ReadOnly Property Id As String Implements IRibbonControl.Id

        Public Sub New(id As String)
            Me.Id = id
        End Sub
    End Class

    Public Class ADXRibbonBeforeLoadEventArgs
        Inherits EventArgs
        Public Property Xml As String
    End Class

    Public Class ADXRibbonPropertyChangingEventArgs
        Inherits EventArgs
        Public ReadOnly Property PropertyType As ADXRibbonControlPropertyType
        Public Property Value As Object

        Friend Sub New(propertyType As ADXRibbonControlPropertyType, value As Object)
            Me.PropertyType = propertyType
            Me.Value = value
        End Sub
    End Class

    Public Class ADXRibbonCreateMenuEventArgs
        Inherits EventArgs
        Friend ReadOnly Items As New List(Of ADXRibbonComponent)

        Public Sub Clear()
            Items.Clear()
        End Sub

        Public Sub AddControl(control As ADXRibbonComponent)
            Items.Add(control)
        End Sub
    End Class

    ''' <summary>
    ''' This class carries no Cancel property, unlike the Add-in Express class of this name, so a
    ''' handler cannot stop the print here.
    ''' </summary>
    Public Class ADXHostBeforeActionEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>What the ribbon components have in common: each stands for one element of the
    ''' customUI XML.</summary>
    Public Class ADXRibbonComponent
        Inherits Component
        Private ReadOnly XmlTag As String
        Public Property Id As String
        Public Property Caption As String
        Public Property [Shared] As Boolean
        Public Property Ribbons As ADXRibbons
        Public Property Glyph As Image
        Public Property ImageTransparentColor As Color
        Public Property Tag As Object
        Public Property Dynamic As Boolean
        Public Property BoxStyle As ADXRibbonXBoxStyle
        Public ReadOnly Property Controls As New List(Of ADXRibbonComponent)
        Friend MenuItems As New List(Of ADXRibbonComponent)

        Public Event OnClick(sender As Object, control As IRibbonControl, pressed As Boolean)
        Public Event PropertyChanging(sender As Object, e As ADXRibbonPropertyChangingEventArgs)
        Public Event OnCreate(sender As Object, e As ADXRibbonCreateMenuEventArgs)

        Friend Sub New(container As IContainer, xmlTag As String)
            Me.XmlTag = xmlTag
            container?.Add(Me)
        End Sub

        Public Sub Invalidate()
        End Sub

        Friend Function ToXml(ns As XNamespace) As XElement
            ' Only the element name and its id or idQ are written. Add-in Express also writes
            ' label, image, size and callback attributes from the component's properties.
            Dim el As New XElement(ns + If(Dynamic, "dynamicMenu", XmlTag), If([Shared], New XAttribute("idQ", "shared:" & Id), New XAttribute("id", Id)))
            For Each c In Controls
                el.Add(c.ToXml(ns))
            Next
            Return el
        End Function

        Friend Function Find(anId As String) As ADXRibbonComponent
            If Id = anId Then Return Me
            For Each c In Controls.Concat(MenuItems)
                Dim found = c.Find(anId)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Friend Sub Click()
            ' pressed is always False here, whereas Office passes a toggle button's new state.
            RaiseEvent OnClick(Me, New RibbonControl(Id), False)
        End Sub

        Friend Function ShowsLabel() As Boolean
            Dim e As New ADXRibbonPropertyChangingEventArgs(ADXRibbonControlPropertyType.ShowLabel, True)
            RaiseEvent PropertyChanging(Me, e)
            Return CBool(e.Value)
        End Function

        Friend Sub CreateMenu()
            Dim e As New ADXRibbonCreateMenuEventArgs
            RaiseEvent OnCreate(Me, e)
            MenuItems = e.Items
        End Sub
    End Class

    Public Class ADXRibbonTab
        Inherits ADXRibbonComponent

        Public Sub New(Optional container As IContainer = Nothing)
            MyBase.New(container, "tab")
        End Sub
    End Class

    Public Class ADXRibbonGroup
        Inherits ADXRibbonComponent

        Public Sub New(Optional container As IContainer = Nothing)
            MyBase.New(container, "group")
        End Sub
    End Class

    Public Class ADXRibbonBox
        Inherits ADXRibbonComponent

        Public Sub New(Optional container As IContainer = Nothing)
            MyBase.New(container, "box")
        End Sub
    End Class

    Public Class ADXRibbonButton
        Inherits ADXRibbonComponent

        Public Sub New(Optional container As IContainer = Nothing)
            MyBase.New(container, "button")
        End Sub

        Public ReadOnly Property AsRibbonButton As ADXRibbonButton
            Get
                Return Me
            End Get
        End Property
    End Class

    Public Class ADXRibbonSeparator
        Inherits ADXRibbonComponent

        Public Sub New(Optional container As IContainer = Nothing)
            MyBase.New(container, "separator")
        End Sub
    End Class

    Public Class ADXRibbonMenu
        Inherits ADXRibbonComponent

        Public Sub New(Optional container As IContainer = Nothing)
            MyBase.New(container, "menu")
        End Sub
    End Class

    Public Class ADXRibbonMenuSeparator
        Inherits ADXRibbonComponent

        Public Sub New(Optional container As IContainer = Nothing)
            MyBase.New(container, "menuSeparator")
        End Sub
    End Class

    ''' <summary>Hands the host Excel's application events on to the add-in.</summary>
    Public Class ADXExcelAppEvents
        Inherits Component

        Public Event WindowActivate(sender As Object, hostObj As Object, window As Object)
        Public Event WorkbookActivate(sender As Object, hostObj As Object)
        Public Event WorkbookBeforePrint(sender As Object, e As ADXHostBeforeActionEventArgs)

        Public Sub New(Optional container As IContainer = Nothing)
            container?.Add(Me)
        End Sub

        Friend Sub Attach(app As Application)
            AddHandler app.WindowActivate, Sub(wb, wn) RaiseEvent WindowActivate(Me, wb, wn)
            AddHandler app.WorkbookActivate, Sub(wb) RaiseEvent WorkbookActivate(Me, wb)
            AddHandler app.WorkbookBeforePrint, AddressOf BeforePrint
        End Sub

        Private Sub BeforePrint(wb As Workbook, ByRef cancel As Boolean)
            RaiseEvent WorkbookBeforePrint(Me, New ADXHostBeforeActionEventArgs)
        End Sub
    End Class

    Public Class ADXAddinModule
        Inherits Component

        Public Shared Property CurrentInstance As ADXAddinModule
        Public Property HostApplication As Object
        Public Property [Namespace] As String
        Public Property SupportedApps As ADXOfficeHostApp
        ''' <summary>Office's side: the customUI XML the add-in handed back, which the ribbon is
        ''' built from.</summary>
        Public ReadOnly Property RibbonXml As XDocument

        Public Event AddinInitialize As EventHandler
        Public Event AddinStartupComplete As EventHandler
        Public Event AddinBeginShutdown As EventHandler
        Public Event OnRibbonBeforeLoad(sender As Object, e As ADXRibbonBeforeLoadEventArgs)
        Public Event OnRibbonLoaded(sender As Object, ribbon As IRibbonUI)

        Public ReadOnly Property HostBitness As ADXHostBitness
            Get
                Return If(IntPtr.Size = 8, ADXHostBitness.adxHostBitness64, ADXHostBitness.adxHostBitness32)
            End Get
        End Property

        ''' <summary>Whether one of the host's built-in commands is enabled.</summary>
        Public Function GetRibbonControlEnabled(idMso As String) As Boolean
            Return CType(HostApplication, Application).CommandBars.GetEnabledMso(idMso)
        End Function

        Public Function GetProgID() As String
            Dim a = CType(Attribute.GetCustomAttribute(Me.GetType(), GetType(ProgIdAttribute)), ProgIdAttribute)
            Return If(a?.Value, Me.GetType().FullName)
        End Function

        Public Overridable Function GetContainer() As IContainer
            Return Nothing
        End Function

        Public Overridable Sub UninstallControls()
        End Sub

        ''' <summary>COM registration: there is no COM here, so nothing is registered.</summary>
        Public Shared Sub ADXRegister(t As Type)
        End Sub

        Public Shared Sub ADXUnregister(t As Type)
        End Sub

        Private Function Tabs() As IEnumerable(Of ADXRibbonTab)
            Return GetContainer().Components.OfType(Of ADXRibbonTab)()
        End Function

        ''' <summary>Office's part: loads the add-in into the host Excel.</summary>
        Public Sub Connect(host As Application)
            HostApplication = host
            CurrentInstance = Me
            RaiseEvent AddinInitialize(Me, EventArgs.Empty)

            Dim ns As XNamespace = "http://schemas.microsoft.com/office/2009/07/customui"
            Dim xml As New XElement(ns + "customUI", New XAttribute(XNamespace.Xmlns + "shared", [Namespace]),
                                    New XElement(ns + "ribbon", New XElement(ns + "tabs", Tabs().Select(Function(t) t.ToXml(ns)))))
            Dim e As New ADXRibbonBeforeLoadEventArgs With {.Xml = xml.ToString()}
            RaiseEvent OnRibbonBeforeLoad(Me, e)
            _RibbonXml = XDocument.Parse(e.Xml)
            For Each el In _RibbonXml.Descendants().Where(Function(x) x.Attribute("idQ") IsNot Nothing)
                Dim prefix = CStr(el.Attribute("idQ")).Split(":"c)(0)
                ' An undeclared prefix throws and stops Connect. Office instead rejects the
                ' customization and loads the add-in without its ribbon.
                If el.GetNamespaceOfPrefix(prefix) Is Nothing Then Throw New InvalidOperationException("The ribbon XML uses the undeclared prefix " & prefix)
            Next

            For Each ev In GetContainer().Components.OfType(Of ADXExcelAppEvents)()
                ev.Attach(host)
            Next
            host.COMAddIns.Add(New COMAddIn With {.Description = GetProgID(), .Connect = True})
            RaiseEvent OnRibbonLoaded(Me, New RibbonUI)
            RaiseEvent AddinStartupComplete(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Office's part: unloads the add-in.</summary>
        Public Sub Disconnect()
            ' Only AddinBeginShutdown is raised here; Add-in Express also raises AddinFinalize
            ' when it unloads the module.
            RaiseEvent AddinBeginShutdown(Me, EventArgs.Empty)
        End Sub

        ''' <summary>The ribbon control with this id (from the XML, its qualifier dropped), dynamic
        ''' menu items included; Nothing if there is none.</summary>
        Public Function FindControl(id As String) As ADXRibbonComponent
            id = id.Substring(id.IndexOf(":"c) + 1)
            Return Tabs().Select(Function(t) t.Find(id)).FirstOrDefault(Function(c) c IsNot Nothing)
        End Function

        ''' <summary>The user presses the control.</summary>
        Public Sub ClickControl(id As String)
            FindControl(id).Click()
        End Sub

        ''' <summary>The user opens the dynamic menu: its items, as the add-in makes them.</summary>
        Public Function OpenMenu(id As String) As List(Of ADXRibbonComponent)
            Dim menu = FindControl(id)
            menu.CreateMenu()
            Return menu.MenuItems
        End Function

        ''' <summary>The label the control shows, or "" when the add-in hides it.</summary>
        Public Function LabelOf(id As String) As String
            Dim c = FindControl(id)
            Return If(c.ShowsLabel(), If(c.Caption, ""), "")
        End Function
    End Class

End Namespace

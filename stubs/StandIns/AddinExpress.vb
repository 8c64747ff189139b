' Stand-in for Add-in Express (AddinExpress.MSO), which can't be had here: only the members QuaveNia's
' AddinModule calls, plus one way for a host to connect a module (ConnectTo), disconnect it (Disconnect) and
' click one of its controls (ClickControl). It is not the real library and does not talk to Office.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Security
Imports Microsoft.Office.Interop

Namespace AddinExpress.MSO

    Public Enum ADXOfficeHostApp
        ohaWord = 2
    End Enum

    Public Enum ADXHostBitness
        aAddinBitness_x86
        aAddinBitness_x64
    End Enum

    Public Enum ADXRibbons
        msrWordDocument = 1048576
    End Enum

    Public Enum ADXRibbonXControlSize
        Regular
        Large
    End Enum

    Public Enum ADXMsoButtonStyle
        adxMsoButtonIconAndCaption = 3
    End Enum

    Public Interface IRibbonUI
        Sub Invalidate()
    End Interface

    Public Interface IRibbonControl
        ReadOnly Property Id As String
    End Interface

    Public Class ADXRibbonBeforeLoadEventArgs
        Inherits EventArgs
        Public Property Xml As String
    End Class

    Public Class ADXHostBeforeActionEventArgs
        Inherits EventArgs
        Public Property HostObject As Object
        Public Property Cancel As Boolean
    End Class

    Public Class ADXHostBeforeSaveEventArgs
        Inherits ADXHostBeforeActionEventArgs
        Public Property SaveAsUI As Boolean
    End Class

    ''' <summary>The module: raises its events when a host connects it (ConnectTo) and disconnects it.</summary>
    Public Class ADXAddinModule
        Inherits Component

        Public Property HostApplication As Object
        Public Property HostMajorVersion As Integer
        Public ReadOnly Property HostBitness As ADXHostBitness = IIf(IntPtr.Size = 8, ADXHostBitness.aAddinBitness_x64, ADXHostBitness.aAddinBitness_x86)
        Public Property [Namespace] As String
        Public Property SupportedApps As ADXOfficeHostApp
        ''' <summary>The ribbon XML as the OnRibbonBeforeLoad handlers left it.</summary>
        Public Property RibbonXml As String

        Public Event AddinInitialize As EventHandler
        Public Event AddinStartupComplete As EventHandler
        Public Event AddinBeginShutdown As EventHandler
        Public Event OnRibbonBeforeLoad(sender As Object, e As ADXRibbonBeforeLoadEventArgs)
        Public Event OnRibbonLoaded(sender As Object, ribbon As IRibbonUI)

        Public Function GetProgID() As String
            Return ProgIdOf(Me.GetType)
        End Function

        Public Overridable Function GetContainer() As IContainer
            Return Nothing
        End Function

        Public Overridable Sub UninstallControls()
        End Sub

        Public Shared Sub ADXRegister(t As Type)
            Using objKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\Word\Addins\" & ProgIdOf(t))
                objKey.SetValue("LoadBehavior", 3)
            End Using
        End Sub

        Public Shared Sub ADXUnregister(t As Type)
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\Microsoft\Office\Word\Addins\" & ProgIdOf(t), False)
        End Sub

        Private Shared Function ProgIdOf(t As Type) As String
            Return CType(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute).Value
        End Function

        ''' <summary>What the host does when it loads the add-in.</summary>
        Public Sub ConnectTo(objHost As Object, intMajorVersion As Integer)
            HostApplication = objHost
            HostMajorVersion = intMajorVersion
            For Each objEvents In Components.OfType(Of ADXWordAppEvents)()
                objEvents.objWord = objHost
            Next
            RaiseEvent AddinInitialize(Me, EventArgs.Empty)
            Dim e As New ADXRibbonBeforeLoadEventArgs With {.Xml = BuildRibbonXml()}
            RaiseEvent OnRibbonBeforeLoad(Me, e)
            RibbonXml = e.Xml
            RaiseEvent OnRibbonLoaded(Me, New RibbonUI)
            RaiseEvent AddinStartupComplete(Me, EventArgs.Empty)
        End Sub

        Public Sub Disconnect()
            RaiseEvent AddinBeginShutdown(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Clicks a ribbon control by Id or a command-bar control by ControlTag; False when there is none.</summary>
        Public Function ClickControl(strId As String) As Boolean
            For Each objCtrl In Components.OfType(Of ADXRibbonControl)().Where(Function(c) c.Id = strId)
                objCtrl.PerformClick()
                Return True
            Next
            For Each objBtn In Components.OfType(Of ADXCommandBarControl)().Where(Function(c) c.ControlTag = strId)
                objBtn.PerformClick()
                Return True
            Next
            Return False
        End Function

        Private ReadOnly Property Components As IEnumerable(Of Object)
            Get
                Return GetContainer().Components.Cast(Of Object)()
            End Get
        End Property

        Private Function BuildRibbonXml() As String
            Dim strCommands = "", strTabs = "", strBackstage = ""
            For Each objCtrl In Components.OfType(Of ADXRibbonControl)()
                If TypeOf objCtrl Is ADXRibbonCommand Then strCommands &= objCtrl.ToXml()
                If TypeOf objCtrl Is ADXRibbonTab Then strTabs &= objCtrl.ToXml()
                If TypeOf objCtrl Is ADXBackstageView Then strBackstage &= objCtrl.ToXml()
            Next
            Return "<customUI xmlns=""http://schemas.microsoft.com/office/2009/07/customui"" xmlns:shared=""" & [Namespace] & """>" &
                "<commands>" & strCommands & "</commands><ribbon><tabs>" & strTabs & "</tabs></ribbon>" & strBackstage & "</customUI>"
        End Function

        Private Class RibbonUI
            Implements IRibbonUI
            Public Sub Invalidate() Implements IRibbonUI.Invalidate
                ' The stand-in's ribbon is read from the controls whenever it is shown: nothing to refresh.
            End Sub
        End Class
    End Class

    ''' <summary>Base of the ribbon controls; a control given a container adds itself to it.</summary>
    Public Class ADXRibbonControl
        Inherits Component
        Implements IRibbonControl

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property Id As String Implements IRibbonControl.Id
        Public Property IdMso As String
        Public Property Caption As String
        Public Property Glyph As Image
        Public Property ImageTransparentColor As Color
        Public Property Size As ADXRibbonXControlSize
        Public Property Ribbons As ADXRibbons
        Public Property [Shared] As Boolean
        Public ReadOnly Property Controls As New List(Of ADXRibbonControl)

        Public Event OnClick(sender As Object, control As IRibbonControl, pressed As Boolean)
        Public Event OnShow(sender As Object, context As Object)
        Public Event OnHide(sender As Object, context As Object)

        Public Sub Invalidate()
            ' See RibbonUI.Invalidate.
        End Sub

        Friend Sub PerformClick()
            ' pressed is always False in this stub, whereas Office passes a toggle button's new
            ' pressed state to its click handler.
            RaiseEvent OnClick(Me, Me, False)
        End Sub

        Friend Function ToXml() As String
            Dim strTag = Replace(Replace(Me.GetType.Name, "ADXRibbon", ""), "ADXBackstage", "")
            strTag = IIf(strTag = "View", "backstage", LCase(Left(strTag, 1)) & Mid(strTag, 2))
            Dim strXml = "<" & strTag
            If IdMso <> "" Then
                strXml &= " idMso=""" & IdMso & """"
            ElseIf Not TypeOf Me Is ADXBackstageView Then
                strXml &= IIf([Shared], " idQ=""shared:", " id=""") & Id & """"
            End If
            If Caption <> "" Then strXml &= " label=""" & SecurityElement.Escape(Caption) & """"
            If Size = ADXRibbonXControlSize.Large Then strXml &= " size=""large"""
            strXml &= ">"
            For Each objCtrl In Controls
                strXml &= objCtrl.ToXml()
            Next
            Return strXml & "</" & strTag & ">"
        End Function
    End Class

    Public Class ADXRibbonTab : Inherits ADXRibbonControl
        Public Sub New(c As IContainer)
            MyBase.New(c)
        End Sub
    End Class
    Public Class ADXRibbonGroup : Inherits ADXRibbonControl
        Public Sub New(c As IContainer)
            MyBase.New(c)
        End Sub
    End Class
    Public Class ADXRibbonButton : Inherits ADXRibbonControl
        Public Sub New(c As IContainer)
            MyBase.New(c)
        End Sub
    End Class
    Public Class ADXRibbonSplitButton : Inherits ADXRibbonControl
        Public Sub New(c As IContainer)
            MyBase.New(c)
        End Sub
    End Class
    Public Class ADXRibbonMenu : Inherits ADXRibbonControl
        Public Sub New(c As IContainer)
            MyBase.New(c)
        End Sub
    End Class
    Public Class ADXRibbonMenuSeparator : Inherits ADXRibbonControl
        Public Sub New(c As IContainer)
            MyBase.New(c)
        End Sub
    End Class
    Public Class ADXRibbonCommand : Inherits ADXRibbonControl
        Public Sub New(c As IContainer)
            MyBase.New(c)
        End Sub
    End Class
    Public Class ADXBackstageView : Inherits ADXRibbonControl
        Public Sub New(c As IContainer)
            MyBase.New(c)
        End Sub
    End Class
    Public Class ADXBackstageTab : Inherits ADXRibbonControl
        Public Sub New(c As IContainer)
            MyBase.New(c)
        End Sub
    End Class

    ''' <summary>Base of the command-bar controls (the menu Word 2007 and older show).</summary>
    Public Class ADXCommandBarControl
        Inherits Component

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property Caption As String
        Public Property CommandBarTag As String
        Public Property ControlTag As String
        Public Property SupportedApp As ADXOfficeHostApp
        Public Property SupportedApps As ADXOfficeHostApp
        Public Property Temporary As Boolean
        Public Property UpdateCounter As Integer
        Public Property BeforeID As Integer
        Public Property FaceID As Integer
        Public Property ImageTransparentColor As Color
        Public Property Style As ADXMsoButtonStyle
        Public Property Visible As Boolean = True
        Public ReadOnly Property Controls As New List(Of ADXCommandBarControl)

        Public Event Click(sender As Object)

        Friend Sub PerformClick()
            RaiseEvent Click(Me)
        End Sub
    End Class

    Public Class ADXMainMenu : Inherits ADXCommandBarControl
        Public Sub New(c As IContainer)
            MyBase.New(c)
        End Sub
    End Class
    Public Class ADXCommandBarPopup : Inherits ADXCommandBarControl
        Public Sub New(c As IContainer)
            MyBase.New(c)
        End Sub
    End Class
    Public Class ADXCommandBarButton : Inherits ADXCommandBarControl
        Public Sub New(c As IContainer)
            MyBase.New(c)
        End Sub
    End Class

    ''' <summary>Forwards the connected Word's DocumentBeforePrint, WindowActivate and Quit.</summary>
    Public Class ADXWordAppEvents
        Inherits Component

        Friend WithEvents objWord As Word.Application

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Event DocumentBeforePrint(sender As Object, e As ADXHostBeforeActionEventArgs)
        Public Event WindowActivate(sender As Object, hostObj As Object, window As Object)
        Public Event Quit(sender As Object, e As EventArgs)

        Private Sub objWord_DocumentBeforePrint(Doc As Word.Document, ByRef Cancel As Boolean) Handles objWord.DocumentBeforePrint
            Dim e As New ADXHostBeforeActionEventArgs With {.HostObject = Doc}
            RaiseEvent DocumentBeforePrint(Me, e)
            Cancel = e.Cancel
        End Sub

        Private Sub objWord_WindowActivate(Doc As Word.Document, Wn As Word.Window) Handles objWord.WindowActivate
            RaiseEvent WindowActivate(Me, Doc, Wn)
        End Sub

        Private Sub objWord_ApplicationQuit() Handles objWord.ApplicationQuit
            RaiseEvent Quit(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace

' Hosts a Windows Forms WebBrowser's underlying ActiveX control by installing itself as that
' control's OLE client site. The browser can then query it for ambient properties and route its
' help and message-box UI through it. The download-control flags are exposed as an ambient
' property through a dispatch id, and changing them notifies the control and reloads the page so
' they apply. Help and message requests become ShowHelp and ShowMessage events; a handler marks
' the event args as handled to suppress the browser's own UI and, for messages, supplies the
' result.
Namespace PatStoryCommon
''' <summary>
''' COM visibility lets the browser reach this object through IDispatch when it reads ambient
''' properties by dispatch id.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class WebBrowserController
    Inherits System.Windows.Forms.Control
    Implements IOleClientSite, IDocHostShowUI

    ''' <summary>
    ''' The browser whose ActiveX control this object serves as client site; it is also notified and
    ''' reloaded when the flags change.
    ''' </summary>
    Private _WebBrowser As System.Windows.Forms.WebBrowser

    Public Sub New(ByVal WebBrowser As System.Windows.Forms.WebBrowser)
        _WebBrowser = WebBrowser

        ' The WebBrowser's ActiveX instance must already exist here; if it is Nothing, the cast
        ' yields Nothing and the SetClientSite call fails.
        Dim oc As IOleObject = DirectCast(_WebBrowser.ActiveXInstance, IOleObject)
        oc.SetClientSite(Me)
    End Sub


    ''' <summary>
    ''' The control asks its client site for the download flags by invoking dispatch id -5512; this
    ''' attribute maps that request to this method, which returns 112 (&amp;H10 Or &amp;H20 Or
    ''' &amp;H40) with the default flags.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(DISPID_AMBIENT_DLCONTROL)> _
    Public Function Didpid_Ambient_DlControl() As Integer
        Return CInt(_DlControl)
    End Function

#Region "IDocHostShowUI members"
    Public Event ShowHelp(ByVal sender As Object, ByVal e As ShowHelpEventArgs)
    Public Event ShowMessage(ByVal sender As Object, ByVal e As ShowMessageEventArgs)

    ''' <summary>
    ''' Returns 0 (S_OK) when a handler set Handled, telling the browser the host dealt with the
    ''' help request; otherwise it returns 1 (S_FALSE) so the browser shows its own help.
    ''' </summary>
    Private Function IDocHostShowUI_ShowHelp(ByVal hwnd As IntPtr, ByVal pszHelpFile As String, ByVal uCommand As UInteger, ByVal dwData As UInteger, ByVal ptMouse As tagPOINT, ByVal pDispatchObjectHit As Object) As Integer Implements IDocHostShowUI.ShowHelp
        Dim e As New ShowHelpEventArgs(hwnd, pszHelpFile, uCommand, dwData, New Point(ptMouse.x, ptMouse.y), pDispatchObjectHit)
        RaiseEvent ShowHelp(Me, e)
        pDispatchObjectHit = e.DispatchObjectHit

        If (e.Handled) Then
            Return 0
        End If

        Return 1

    End Function

    ''' <summary>
    ''' Works like the help callback: 0 suppresses the browser's message box and 1 lets it show its
    ''' own; because lpResult is ByRef, the handler's e.Result, seeded with the incoming value, goes
    ''' back to the browser as the box's outcome.
    ''' </summary>
    Private Function IDocHostShowUI_ShowMessage(ByVal hwnd As IntPtr, ByVal lpstrText As String, ByVal lpstrCaption As String, ByVal dwType As Microsoft.VisualBasic.MsgBoxStyle, ByVal lpstrHelpFile As String, ByVal dwHelpContext As UInteger, ByRef lpResult As Integer) As Integer Implements IDocHostShowUI.ShowMessage
        Dim e As New ShowMessageEventArgs(hwnd, lpstrText, lpstrCaption, dwType, lpstrHelpFile, dwHelpContext, lpResult)
        RaiseEvent ShowMessage(Me, e)
        lpResult = e.Result

        If (e.Handled) Then
            Return 0
        End If

        Return 1
    End Function

#End Region

#Region "IOleClientSite Members"
    ''' <summary>
    ''' These client-site members carry no behaviour; GetContainer and GetMoniker leave their ByRef
    ''' outputs as received.
    ''' </summary>
    Public Sub GetContainer(ByRef ppContainer As Object) Implements IOleClientSite.GetContainer

    End Sub

    Public Sub GetMoniker(ByVal dwAssign As Integer, ByVal dwWhichMoniker As Integer, ByRef ppmk As Object) Implements IOleClientSite.GetMoniker

    End Sub

    Public Sub OnShowWindow(ByVal fShow As Boolean) Implements IOleClientSite.OnShowWindow

    End Sub

    Public Sub RequestNewObjectLayout() Implements IOleClientSite.RequestNewObjectLayout

    End Sub

    Public Sub SaveObject() Implements IOleClientSite.SaveObject

    End Sub

    Public Sub ShowObject() Implements IOleClientSite.ShowObject

    End Sub

#End Region

#Region "Handle DlControl flags"
    ''' <summary>
    ''' Setter order matters: the field is updated first so the control reads the new value when
    ''' told the property changed, and the refresh then reloads the page under the new flags. For
    ''' example, assigning DLCTL.NO_SCRIPTS Or DLCTL.DLIMAGES gives &amp;H90 and drops the video and
    ''' background-sound flags.
    ''' </summary>
    Public Property DlControl() As DLCTL
        Get
            Return _DlControl
        End Get
        Set(ByVal value As DLCTL)
            _DlControl = value
            Me.OnAmbientPropertyChange()
            _WebBrowser.Refresh()
        End Set
    End Property

    Private Const DISPID_AMBIENT_DLCONTROL As Integer = -5512 'Ambient property id of the download control flags
    Private _DlControl As DLCTL = DLCTL.DLIMAGES Or DLCTL.VIDEOS Or DLCTL.BGSOUNDS 'Default flags: download images, videos and background sounds

    ''' <summary>
    ''' Reaches the control's IOleControl late-bound through ActiveXInstance.Application and asks it
    ''' to re-read only the download-control property.
    ''' </summary>
    Private Sub OnAmbientPropertyChange()
        Dim oc As IOleControl = DirectCast(_WebBrowser.ActiveXInstance.Application, IOleControl)
        oc.OnAmbientPropertyChange(DISPID_AMBIENT_DLCONTROL)
    End Sub

    ''' <summary>
    ''' Bit flags combined with Or; OFFLINE and OFFLINEIFNOTCONNECTED share &amp;H80000000 so they
    ''' cannot be told apart, and SILENT written in decimal equals &amp;H40000000.
    ''' </summary>
    Public Enum DLCTL
        BGSOUNDS = &H40
        DLIMAGES = &H10
        DOWNLOADONLY = &H800
        FORCEOFFLINE = &H10000000
        NO_BEHAVIORS = &H8000
        NO_CLIENTPULL = &H20000000
        NO_DLACTIVEXCTLS = &H400
        NO_FRAMEDOWNLOAD = &H1000
        NO_JAVA = &H100
        NO_METACHARSET = &H10000
        NO_RUNACTIVEXCTLS = &H200
        NO_SCRIPTS = &H80
        OFFLINE = &H80000000
        OFFLINEIFNOTCONNECTED = &H80000000
        PRAGMA_NO_CACHE = &H4000
        RESYNCHRONIZE = &H2000
        SILENT = 1073741824
        URL_ENCODING_DISABLE_UTF8 = &H20000
        URL_ENCODING_ENABLE_UTF8 = &H40000
        VIDEOS = &H20
    End Enum
#End Region

#Region "EventArgs classes"
    ''' <summary>
    ''' Carries one help request to ShowHelp handlers; only Handled and DispatchObjectHit can be set
    ''' from outside, and Handled starts False so the browser's help is shown unless a handler opts
    ''' in.
    ''' </summary>
    Public Class ShowHelpEventArgs
        Public Property Handled() As Boolean
            Get
                Return _handled
            End Get
            Set(ByVal value As Boolean)
                _handled = value
            End Set
        End Property
        Private _handled As Boolean = False

        Public Property Handle() As IntPtr
            Get
                Return _hwnd
            End Get
            Private Set(ByVal value As IntPtr)
                _hwnd = value
            End Set
        End Property
        Private _hwnd As IntPtr

        Public Property HelpFile() As String
            Get
                Return _pszHelpFile
            End Get
            Private Set(ByVal value As String)
                _pszHelpFile = value
            End Set
        End Property
        Private _pszHelpFile As String

        Public Property Command() As UInteger
            Get
                Return _uCommand
            End Get
            Private Set(ByVal value As UInteger)
                _uCommand = value
            End Set
        End Property
        Private _uCommand As UInteger

        Public Property Data() As UInteger
            Get
                Return _dwData
            End Get
            Private Set(ByVal value As UInteger)
                _dwData = value
            End Set
        End Property
        Private _dwData As UInteger

        Public Property Mouse() As Point
            Get
                Return _ptMouse
            End Get
            Private Set(ByVal value As Point)
                _ptMouse = value
            End Set
        End Property
        Private _ptMouse As Point

        Public Property DispatchObjectHit() As Object
            Get
                Return _pDispatchObjectHit
            End Get
            Set(ByVal value As Object)
                _pDispatchObjectHit = value
            End Set
        End Property
        Private _pDispatchObjectHit As Object

        Public Sub New(ByVal hwnd As IntPtr, ByVal pszHelpFile As String, ByVal uCommand As UInteger, ByVal dwData As UInteger, ByVal ptMouse As Point, ByVal pDispatchObjectHit As Object)
            Handle = hwnd
            HelpFile = pszHelpFile
            Command = uCommand
            Data = dwData
            Mouse = ptMouse
            DispatchObjectHit = pDispatchObjectHit
        End Sub
    End Class

    ''' <summary>
    ''' Carries one message-box request; handlers may set Handled and Result, while text, caption,
    ''' style, help file and context are fixed by the constructor.
    ''' </summary>
    Public Class ShowMessageEventArgs
        Public Property Handled() As Boolean
            Get
                Return _handled
            End Get
            Set(ByVal value As Boolean)
                _handled = value
            End Set
        End Property
        Private _handled As Boolean = False

        Public Property Handle() As IntPtr
            Get
                Return _hwnd
            End Get
            Private Set(ByVal value As IntPtr)
                _hwnd = value
            End Set
        End Property
        Private _hwnd As IntPtr

        Public Property Text() As String
            Get
                Return _lpstrText
            End Get
            Private Set(ByVal value As String)
                _lpstrText = value
            End Set
        End Property
        Private _lpstrText As String

        Public Property Caption() As String
            Get
                Return _lpstrCaption
            End Get
            Private Set(ByVal value As String)
                _lpstrCaption = value
            End Set
        End Property
        Private _lpstrCaption As String

        Public Property Type() As MsgBoxStyle
            Get
                Return _dwType
            End Get
            Private Set(ByVal value As MsgBoxStyle)
                _dwType = value
            End Set
        End Property
        Private _dwType As MsgBoxStyle

        Public Property HelpFile() As String
            Get
                Return _lpstrHelpFile
            End Get
            Private Set(ByVal value As String)
                _lpstrHelpFile = value
            End Set
        End Property
        Private _lpstrHelpFile As String

        Public Property HelpContext() As UInteger
            Get
                Return _dwHelpContext
            End Get
            Private Set(ByVal value As UInteger)
                _dwHelpContext = value
            End Set
        End Property
        Private _dwHelpContext As UInteger

        Public Property Result() As Integer
            Get
                Return _lpResult
            End Get
            Set(ByVal value As Integer)
                _lpResult = value
            End Set
        End Property
        Private _lpResult As Integer

        ''' <summary>
        ''' lpResult is only copied into Result here; the value returns to the browser through the
        ''' ShowMessage callback, not through this parameter.
        ''' </summary>
        Public Sub New(ByVal hwnd As IntPtr, ByVal lpstrText As String, ByVal lpstrCaption As String, ByVal dwType As MsgBoxStyle, ByVal lpstrHelpFile As String, ByVal dwHelpContext As UInteger, ByRef lpResult As Integer)
            Handle = hwnd
            Text = lpstrText
            Caption = lpstrCaption
            Type = dwType
            HelpFile = lpstrHelpFile
            HelpContext = dwHelpContext
            Result = lpResult
        End Sub
    End Class

#End Region
End Class
End Namespace

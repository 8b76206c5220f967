' Stand-in for the Internet Explorer WebBrowser ActiveX control (AxSHDocVw.AxWebBrowser), which
' cannot run here: a read-only text box that shows the document it is told to Navigate to as text.
' Only the members ZenneNor calls.
Option Strict Off
Option Explicit On

Namespace Global.AxSHDocVw

    Public Class AxWebBrowser
        Inherits System.Windows.Forms.TextBox
        Implements System.ComponentModel.ISupportInitialize

        Private mOcxState As System.Windows.Forms.AxHost.State
        Private mAddressBar As Boolean

        Public Sub New()
            MyBase.New()
            Multiline = True
            [ReadOnly] = True
            WordWrap = False
            ScrollBars = System.Windows.Forms.ScrollBars.Both
            BackColor = Color.White
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        ''' <summary>The ActiveX control's saved state; the stand-in keeps it only.</summary>
        Public Property OcxState() As System.Windows.Forms.AxHost.State
            Get
                OcxState = mOcxState
            End Get
            Set(ByVal Value As System.Windows.Forms.AxHost.State)
                mOcxState = Value
            End Set
        End Property

        Public Property CtlHeight() As Integer
            Get
                CtlHeight = Height
            End Get
            Set(ByVal Value As Integer)
                Height = Value
            End Set
        End Property

        Public Property CtlWidth() As Integer
            Get
                CtlWidth = Width
            End Get
            Set(ByVal Value As Integer)
                Width = Value
            End Set
        End Property

        ''' <summary>Kept only: the stand-in has no address bar.</summary>
        Public Property AddressBar() As Boolean
            Get
                AddressBar = mAddressBar
            End Get
            Set(ByVal Value As Boolean)
                mAddressBar = Value
            End Set
        End Property

        ''' <summary>Shows the file named by URL (a path or a file: URL) as text.</summary>
        Public Sub Navigate(ByVal URL As String)
            Dim path As String = URL
            If path.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then path = New Uri(path).LocalPath
            Try
                Text = System.IO.File.ReadAllText(path).Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
            Catch ex As Exception
                Text = URL & vbCrLf & ex.Message
            End Try
        End Sub

    End Class

End Namespace

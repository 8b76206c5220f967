Option Strict Off
Option Explicit On

''' <summary>
''' The MDI parent that Sub Main runs. On load it opens the main screen, frmStart, which makes
''' itself a child of this form's default instance.
''' </summary>
Friend Class frmMain

	Public Sub New()
		MyBase.New()
		'Sub Main builds the start-up form: the first instance created is the default instance.
		If m_vb6FormDefInstance Is Nothing Then
			m_vb6FormDefInstance = Me
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As frmMain
	Public Shared Property DefInstance() As frmMain
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_vb6FormDefInstance = New frmMain
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmMain)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region

	Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		frmStart.DefInstance.Show()
		' Mono shows no menu of a maximized MDI child, so the main screen is laid over the whole
		' client area as a normal window: its menus then show in this form's menu bar.
		frmStart.DefInstance.WindowState = System.Windows.Forms.FormWindowState.Normal
		frmStart.DefInstance.Bounds = New System.Drawing.Rectangle(0, 0, Me.ClientSize.Width - 4, Me.ClientSize.Height - 4)
		' Mono shows the main screen's menus as copies made once (its MergedMenu): each copy takes
		' the Enabled state of the main screen's own items as it opens.
		Dim Item As System.Windows.Forms.MenuItem
		For Each Item In frmStart.DefInstance.MergedMenu.MenuItems
			AddHandler Item.Popup, AddressOf Menu_Popup
		Next
	End Sub

	Private Sub Menu_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim Shown As System.Windows.Forms.MenuItem = eventSender
		Dim I As Integer
		For I = 0 To Shown.MenuItems.Count - 1
			Shown.MenuItems(I).Enabled = frmStart.DefInstance.Menu.MenuItems(Shown.Index).MenuItems(I).Enabled
		Next
	End Sub
End Class

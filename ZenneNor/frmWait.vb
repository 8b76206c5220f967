Option Strict Off
Option Explicit On

''' <summary>
''' The small "please wait" form that the screens show while a long job runs on the same thread.
''' </summary>
Friend Class frmWait

	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	' The job that follows Show keeps the thread busy, so the form paints itself at once.
	Private Sub frmWait_VisibleChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.VisibleChanged
		If Me.Visible Then Me.Refresh()
	End Sub
End Class

Option Strict Off
Option Explicit On
#Region "Imports"

Imports Microsoft.Win32
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports VB = Microsoft.VisualBasic


#End Region

''' <summary>
''' Fills the About window's labels when the form loads, and closes the window when OK is pressed.
''' The designer-set product name is kept only for the "Server" edition. The user, organization and
''' warning text are all filled in at load time.
''' </summary>
Public Class frmAbout
#Region "Windows Constructor Scope"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Any exception is swallowed by the empty Catch, so every label after the failing step
        ' keeps its designer text, and the warning stays empty.
        Try

            If VersionFSI <> "Server" Then
                Me.lblDorvaDex.Text = "Dorvitia Stream Reports"
            End If

            Dim SysVar As String

            ' User and Organization come from FSI_Parameters, where frmRegister saves them; the key
            ' from the per-user registry ("Dorvitia Stream", "Startup"), where registration saves it.
            SysVar = GetFSISetting("User")
            lblUser.Text = SysVar

            SysVar = GetFSISetting("Organization")
            lblOrg.Text = SysVar

            SysVar = GetSetting("Dorvitia Stream", "Startup", "EnterKey2")
            SysVar = (CLng(SysVar) / 13)
            lblWarning.Text = "Warning: This computer program is protected by copyright and internatioanl treaties. Unautorized reproduction or distribution of this program, or any portion of it may result in severe civil and criminal penalties, and will be prosecuted to the maximum extent posible under the law"

          
        Catch ex As Exception


        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class

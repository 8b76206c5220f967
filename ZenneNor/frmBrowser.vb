Option Strict Off
Option Explicit On

Friend Class frmBrowser

	''' <summary>
	''' Builds the report path from the last entry in ST whose SelType is "Title". Each set flag
	''' navigates and overwrites both labels, so when several flags are set, the last block checked
	''' decides what is shown.
	''' </summary>
	Private Sub frmBrowser_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            Dim HtmlFileName As String, i As Short
            Dim TitleEntry As SelSt, FileName$

            WebBrowser1.CtlHeight = Me.Height * 0.75
            WebBrowser1.CtlWidth = Me.Width * 0.96
            WebBrowser1.AddressBar = True

            ' Starts at index 1, so ST(0) is never examined; a later "Title" entry replaces an
            ' earlier one.
            For i = 1 To UBound(ST)
                If ST(i).SelType = "Title" Then TitleEntry = ST(i)
            Next

            If XMLBrowser Then
                FileName = RootDirectory & "\XMLOutput\" & CleanFileName(TitleEntry.SelText & " " & TitleEntry.selLabel) & ".xml"
                WebBrowser1.Navigate(FileName)
                lblSelectedFile.Text = filex
                lblXMLFile.Text = FileName
            End If

            If HTMLBrowser Then
                HtmlFileName = RootDirectory & "\HTMLOutput\" & CleanFileName(TitleEntry.SelText & " " & TitleEntry.selLabel) & ".html"
                WebBrowser1.Navigate(HtmlFileName)
                lblSelectedFile.Text = filex
                lblXMLFile.Text = HtmlFileName
            End If

            ' Delimited exports take their name from STV(1) instead of the title entry. For
            ' example, a label "Sales" gives RootDirectory\XMLOutput\Delimited_Sales.xml, after
            ' CleanFileName and Trim$.
            If CSV_XMLBrowser Then
                FileName = RootDirectory & "\XMLOutput\" & Trim$(CleanFileName("Delimited_" & STV(1).selLabel)) & ".xml"
                WebBrowser1.Navigate(FileName)
                lblSelectedFile.Text = filex
                lblXMLFile.Text = FileName
            End If

            If CSV_HTMLBrowser Then
                HtmlFileName = RootDirectory & "\HTMLOutput\" & Trim$(CleanFileName("Delimited_" & STV(1).selLabel)) & ".html"
                WebBrowser1.Navigate(HtmlFileName)
                lblSelectedFile.Text = filex
                lblXMLFile.Text = HtmlFileName
            End If
        Catch ex As Exception
            ' Any failure shows the full exception text, and the form still opens.
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only XMLBrowser and HTMLBrowser are cleared here; CSV_XMLBrowser and CSV_HTMLBrowser keep
    ''' their values.
    ''' </summary>
    Private Sub frmBrowser_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        XMLBrowser = False
        HTMLBrowser = False
    End Sub

    ''' <summary>
    ''' Closing raises Closed, which resets the browse flags above.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class

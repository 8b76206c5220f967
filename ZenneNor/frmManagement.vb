Option Strict Off
Option Explicit On
''' <summary>
''' Lists saved report layouts and deletes one on request. Load reads the settings file as repeating
''' eleven-field records into the shared VarSTY variable and adds one combo entry per Title record.
''' cmdDelRep_Click rereads the same file, writes every record outside the selected report's block
''' to a file with an "_Old" suffix, then copies that file back over the original. Both passes build
''' the display text the same way, so the combo text is what links a selection to its records.
''' Settings_XML runs after a deletion and again whenever the form closes.
''' </summary>
Public Class frmManagement
    Inherits System.Windows.Forms.Form

    Private Sub frmManagement_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            'Open Style name file.
            FileOpen(8, FileSettings, OpenMode.Input)

            'Read the file and save the values to the varible array.
            Do While EOF(8) = False
                ' Each record is eleven fields in this fixed order. The delete pass reads and
                ' writes the same order, so a new field must be added in all three places.
                Input(8, VarSTY.SelType)
                Input(8, VarSTY.SelText)
                Input(8, VarSTY.SelRow)
                Input(8, VarSTY.SelCol)
                Input(8, VarSTY.SelLen)
                Input(8, VarSTY.NbrChar)
                Input(8, VarSTY.selLabel)
                Input(8, VarSTY.ListName)
                Input(8, VarSTY.selRef)
                Input(8, VarSTY.RefRows)
                Input(8, VarSTY.OrdNbr)
                If VarSTY.SelType = "Title" Then
                    ' For a SelText of "Delimited_Sales", Mid from position 11 gives "Sales", so
                    ' the entry becomes "Delimited_", then selLabel, then " ### Sales". At most 20
                    ' characters after the prefix are kept.
                    If Mid(VarSTY.SelText, 1, 10) = "Delimited_" Then
                        cmbManagement.Items.Add("Delimited_" & VarSTY.selLabel & " ### " & Trim(Mid(VarSTY.SelText, 11, 20)))
                    Else
                        cmbManagement.Items.Add(VarSTY.selLabel & " ### " & VarSTY.SelText)
                    End If
                End If

            Loop
            FileClose(8)

            ' Preselecting the first entry gives Delete a real item to act on. With no Title
            ' records the combo stays empty and its text matches no record.
            If cmbManagement.Items.Count > 0 Then
                cmbManagement.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            FileClose(8)
        End Try

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

   
    Private Sub cmdDelRep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelRep.Click

        Dim ans As MsgBoxResult
        Dim GoodRep As Boolean

        Try
            ans = MsgBox("Do you like to delete the settings for this report?", MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation)

            If ans = MsgBoxResult.Yes Then

                'Open Style name file.
                FileOpen(8, FileSettings, OpenMode.Input)
                FileOpen(9, FileSettings & "_Old", OpenMode.Output)

                GoodRep = False
                'Read the file and save the values to the varible array.
                Do While EOF(8) = False
                    Input(8, VarSTY.SelType)
                    Input(8, VarSTY.SelText)
                    Input(8, VarSTY.SelRow)
                    Input(8, VarSTY.SelCol)
                    Input(8, VarSTY.SelLen)
                    Input(8, VarSTY.NbrChar)
                    Input(8, VarSTY.selLabel)
                    Input(8, VarSTY.ListName)
                    Input(8, VarSTY.selRef)
                    Input(8, VarSTY.RefRows)
                    Input(8, VarSTY.OrdNbr)

                    ' A Title whose display text equals the combo text starts the block to drop.
                    ' GoodRep stays True for the non-Title records that follow it.
                    If VarSTY.SelType = "Title" And (cmbManagement.Text = VarSTY.selLabel & " ### " & VarSTY.SelText Or cmbManagement.Text = "Delimited_" & VarSTY.selLabel & " ### " & Trim(Mid(VarSTY.SelText, 11, 20))) Then
                        GoodRep = True
                    End If

                    ' The next non-matching Title ends the block. Every Title sharing the selected
                    ' display text is dropped with its records.
                    If VarSTY.SelType = "Title" And GoodRep = True And cmbManagement.Text <> VarSTY.selLabel & " ### " & VarSTY.SelText And cmbManagement.Text <> "Delimited_" & VarSTY.selLabel & " ### " & Trim(Mid(VarSTY.SelText, 11, 20)) Then
                        GoodRep = False
                    End If

                    ' WriteLine quotes strings, so Input can read these records back on the next
                    ' load.
                    If GoodRep = False Then
                        WriteLine(9, VarSTY.SelType, VarSTY.SelText, VarSTY.SelRow, VarSTY.SelCol, VarSTY.SelLen, VarSTY.NbrChar, VarSTY.selLabel, VarSTY.ListName, VarSTY.selRef, VarSTY.RefRows, VarSTY.OrdNbr)
                    End If
                Loop
                FileClose(8)
                FileClose(9)
                ' The original is overwritten only after both files are closed. An exception
                ' before this point leaves it unchanged.
                FileCopy(FileSettings & "_Old", FileSettings)

                Settings_XML()
                ' Closing runs OnClosing, so Settings_XML runs a second time after a deletion.
                Me.Close()

            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            FileClose(8, 9)
        End Try

    End Sub

    ''' <summary>
    ''' Does the same as cmdClose, so both close paths end in OnClosing and the export.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            ' Any exception from the export is discarded, so the form still closes.
            Settings_XML()
        Catch ex As Exception

        End Try

    End Sub
End Class

Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System
Imports System.Data
Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml

Partial Module modMain
	'********************************************************************************************************************************
	''' <summary>
	''' Merges the shared DorvitiaSet.fss into the local settings file in three passes over file
	''' channels 8, 9 and 13: keep the local record lines, collect the shared record lines, then
	''' rewrite FileSettings from both. Channel numbers are reused between passes, so each pass
	''' closes its channels before the next one opens them.
	''' </summary>
	Private Sub cmdImportCrSettings()

		Dim CrystalSet As String
		Dim CrystalFile As String
		Dim Selpartxt As String

		Dim FO As System.IO.FileInfo
		Dim FN As System.IO.FileInfo
		Dim wait As New frmWait
		Dim FoundCount As Integer
		Dim i As Integer
		Dim j As Integer
		Dim CurLine As String


		' Index 0 stays empty; the loops run from 1 to UBound, so the ten keywords sit at 1 to 10.
		Dim VarSelRep(10) As String
		Dim HeaderLine As Boolean
		Dim Found As Boolean
		Dim dorvitiaFound As Boolean
		Dim FileNewF As String
		Dim FoundDorvitiaKeep As Boolean
		Dim VarKeep As SelSt

		FO = New System.IO.FileInfo("ffff")
		FN = New System.IO.FileInfo("ffff")
		HeaderLine = True
		Found = False
		Dim StringCheck As String
		Dim SelTitle As Boolean
		Dim Backup_file As String = ""
		Dim Merging As Boolean = False


		wait.Show()
		' Used only when the Crystal_Folder setting is empty; otherwise it is replaced by the
		' shared settings file under that folder.
		CrystalFile = "C:\filetest.txt"

		CrystalSet = GetFSISetting("Crystal_Folder")
		If Not CrystalSet = "" Then
			CrystalFile = CrystalSet & "\Settings\DorvitiaSet.fss"

		End If

		FO = New System.IO.FileInfo(CrystalFile)

		FN = New System.IO.FileInfo(FileSettings)
		' The merge only happens when the shared file exists and was written later than the local
		' one; otherwise the method just shows and hides the wait form.
		If FO.Exists AndAlso FO.LastWriteTime > FN.LastWriteTime Then

			Selpartxt = CrystalFile
			Try

				VarSelRep(1) = "ColumnsLabels"
				VarSelRep(2) = "DetailColumn"
				VarSelRep(3) = "DetailPivot"
				VarSelRep(4) = "DetailRowRef"
				VarSelRep(5) = "FooterPivot"
				VarSelRep(6) = "FooterRef"
				VarSelRep(7) = "HeaderPivot"
				VarSelRep(8) = "HeaderRef"
				VarSelRep(9) = "Title"
				VarSelRep(10) = "DelSelectedRow"


				FileNewF = RootDirectory & "\SetFiles\DorvitiaSet_Keep.fss"

				StringCheck = RootDirectory & "\SetFiles\FS_Temp.fss"
				' Backup taken before the local file is overwritten. For "C:\App\Set.fss" with Rnd
				' giving 0.4567, Int(456.7 + 1) is 457 and the copy is "C:\App\Set457.fss", so the
				' suffix starts between 1 and 1000 and moves up past any backup already present.
				j = CInt(Int(1000 * Rnd() + 1))
				Do While System.IO.File.Exists(Mid(FileSettings, 1, Len(FileSettings) - 4) & j & ".fss")
					j = j + 1
				Loop
				Backup_file = Mid(FileSettings, 1, Len(FileSettings) - 4) & j & ".fss"
				FileCopy(modMain.FileSettings, Backup_file)
				' Pass one copies the local record lines whose start names a known selection type
				' into DorvitiaSet_Keep.fss.
				FileOpen(8, FileSettings, OpenMode.Input)
				FileOpen(9, FileNewF, OpenMode.Output)

				Do Until EOF(8)
					CurLine = LineInput(8)
					If Len(CurLine) > 0 Then

						HeaderLine = True

						j = 0

						' Counts commas. A full record written by WriteLine has eleven fields and
						' so ten commas, and a line with fewer than nine is not treated as a
						' record.
						For i = 1 To Len(CurLine)
							If Mid(CurLine, i, 1) = "," Then
								j = j + 1
							End If
						Next

						If j < 9 Then
							HeaderLine = False
						End If
						For i = 1 To UBound(VarSelRep)
							' A line is kept when one of the keywords appears in its first 15
							' characters, so a keyword that shows up only later in the line, for
							' example inside SelText, does not select it.
							If InStr(Mid(CurLine, 1, 15), VarSelRep(i)) > 0 And HeaderLine = True Then
								PrintLine(9, CurLine)
								' Set when at least one local line was kept; pass three needs both
								' this and dorvitiaFound to be True.
								FoundDorvitiaKeep = True
							End If
						Next

					End If
				Loop
				FileClose(9)
				FileClose(8)
			Catch Ex As Exception
				MessageBox.Show(Ex.ToString)
			End Try

			'Search the DorvitiaSet files and add the lines that are missing
			Try

				' Pass two applies the same filtering to the shared file and writes the kept lines
				' to FS_Temp.fss.
				FileOpen(8, Selpartxt, OpenMode.Input)
				FileOpen(9, StringCheck, OpenMode.Output)
				' Unlike pass one, HeaderLine is set True once before the loop and never reset.
				' After a single short line, every later line of the shared file is skipped, and
				' the check after the loop ends the method.
				HeaderLine = True
				Do Until EOF(8)
					CurLine = LineInput(8)
					If Len(CurLine) > 0 Then

						j = 0

						For i = 1 To Len(CurLine)
							If Mid(CurLine, i, 1) = "," Then
								j = j + 1
							End If
						Next
						If j < 9 Then
							HeaderLine = False
						End If
						For i = 1 To UBound(VarSelRep)
							If InStr(Mid(CurLine, 1, 15), VarSelRep(i)) > 0 And HeaderLine = True Then
								PrintLine(9, CurLine)
								dorvitiaFound = True
							End If
						Next

					End If
				Loop
				FileClose(9)
				FileClose(8)
			Catch Ex As Exception
				MessageBox.Show(Ex.ToString)
			End Try

			' Ends the method when any non-empty line of the shared file had fewer than nine
			' commas, leaving FileSettings as it was apart from the backup copy and the two work
			' files.
			If HeaderLine = False Then Exit Sub

			Try
				' Pass three opens FileSettings for output, which empties it, and refills it with
				' the kept local records followed by the shared records.
				If dorvitiaFound = True And FoundDorvitiaKeep = True Then
					Merging = True
					FileOpen(9, modMain.FileSettings, OpenMode.Output)
					FileOpen(8, StringCheck, OpenMode.Input)
					FileOpen(13, FileNewF, OpenMode.Input)

					Do Until EOF(13)
						' Input reads one comma-delimited field per call, so these eleven reads
						' must stay in the same order as the fields in the WriteLine below; a line
						' with a different field count shifts every later record.
						Input(13, VarSTY.SelType)
						Input(13, VarSTY.SelText)
						Input(13, VarSTY.SelRow)
						Input(13, VarSTY.SelCol)
						Input(13, VarSTY.SelLen)
						Input(13, VarSTY.NbrChar)
						Input(13, VarSTY.selLabel)
						Input(13, VarSTY.ListName)
						Input(13, VarSTY.selRef)
						Input(13, VarSTY.RefRows)
						Input(13, VarSTY.OrdNbr)

						' WriteLine quotes string fields and separates them with commas, which
						' gives the format whose commas the filtering passes count.
						WriteLine(9, VarSTY.SelType, VarSTY.SelText, VarSTY.SelRow, VarSTY.SelCol, VarSTY.SelLen, VarSTY.NbrChar, VarSTY.selLabel, VarSTY.ListName, VarSTY.selRef, VarSTY.RefRows, VarSTY.OrdNbr)
					Loop
					FileClose(13)

					FoundCount = 0
					Do Until EOF(8)
						'Read the all the Crystal Files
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
						'Search the Dorvitia file for selections that have the same text but are not aligned to the left!
						If VarSTY.SelType = "Title" Then
							FileOpen(13, FileNewF, OpenMode.Input)
							SelTitle = False
							Do Until EOF(13)
								Input(13, VarKeep.SelType)
								Input(13, VarKeep.SelText)
								Input(13, VarKeep.SelRow)
								Input(13, VarKeep.SelCol)
								Input(13, VarKeep.SelLen)
								Input(13, VarKeep.NbrChar)
								Input(13, VarKeep.selLabel)
								Input(13, VarKeep.ListName)
								Input(13, VarKeep.selRef)
								Input(13, VarKeep.RefRows)
								Input(13, VarKeep.OrdNbr)
								If VarKeep.SelType = "Title" AndAlso (VarSTY.SelText = VarKeep.SelText And VarSTY.selLabel = VarKeep.selLabel) Then
									SelTitle = True


								End If
							Loop
							FileClose(13)
						End If
						If SelTitle = False Then
							WriteLine(9, VarSTY.SelType, VarSTY.SelText, VarSTY.SelRow, VarSTY.SelCol, VarSTY.SelLen, VarSTY.NbrChar, VarSTY.selLabel, VarSTY.ListName, VarSTY.selRef, VarSTY.RefRows, VarSTY.OrdNbr)
							' FoundCount counts the shared Title records written; nothing else in
							' the method reads it.
							If VarSTY.SelType = "Title" Then FoundCount = FoundCount + 1
						End If
					Loop
					FileClose(8)
					FileClose(9)
					Merging = False
				End If

				' Runs after the merge attempt whether or not pass three wrote anything, as long
				' as the shared file was the newer one.
				Settings_XML()


			Catch Ex As Exception
				If Merging Then
					FileClose(8, 9, 13)
					FileCopy(Backup_file, FileSettings)
				End If
				MessageBox.Show(Ex.ToString)
			End Try
		End If

		wait.Hide()

	End Sub

	''' <summary>
	''' Exports the dataset XML through a Crystal Report chosen by the output file's name.
	''' Crystal_Type must be "PDF", "ExcelCr", "WordCr" or "HtmlCr"; any other value leaves
	''' DeliveryCrystal unset.
	''' </summary>
	Public Sub Create_Crystal(ByRef Crystal_Type As String)
		'Send the Dataset to one of the following modules PDF, Excel, Word or H
		Dim Report As New CrystalDecisions.CrystalReports.Engine.ReportDocument
		Dim Options As New CrystalDecisions.Shared.DiskFileDestinationOptions
		Dim Settings As CrystalDecisions.Shared.ExportOptions
		Dim Crystal_Folder As String
		Dim Crystal_String As String
		Dim crD As System.IO.FileInfo
		crD = New System.IO.FileInfo("ffff")

		Dim CrystalFileName As String

		Dim DatasetCrystal As String
		Dim DeliveryCrystal As String
		Try

			Dim DataSet As New DataSet("NewDataSet")
			DatasetCrystal = DatasetFileOutput
			DataSet.ReadXml(DatasetCrystal)
			' The output path and report name are derived only when the dataset path ends in
			' ".xml", compared case-sensitively on the last four characters.
			If Mid(DatasetCrystal, Len(DatasetCrystal) - 3) = ".xml" Then
				If Crystal_Type = "PDF" Then DeliveryCrystal = PDFFileOutput
				If Crystal_Type = "ExcelCr" Then DeliveryCrystal = ExcelCrFileOutput
				If Crystal_Type = "WordCr" Then DeliveryCrystal = WordFileOutput
				If Crystal_Type = "HtmlCr" Then DeliveryCrystal = HTMLFileOutput
				' The report name comes from the output file name. "C:\Out\Sales.pdf" gives
				' "Sales". For HtmlCr, "Sales.html" loses four characters to become "Sales." and
				' then one more to become "Sales". For ExcelCr, "Sales.xls" becomes "Excel_Sales".
				CrystalFileName = Mid(DeliveryCrystal, InStrRev(DeliveryCrystal, "\") + 1)
				CrystalFileName = Mid(CrystalFileName, 1, Len(CrystalFileName) - 4)
				If Crystal_Type = "HtmlCr" Then CrystalFileName = Mid(CrystalFileName, 1, Len(CrystalFileName) - 1)
				If Crystal_Type = "ExcelCr" Then CrystalFileName = "Excel_" & CrystalFileName
			End If
			Crystal_Folder = GetFSISetting("Crystal_Folder")

			If Not Crystal_Folder = "" Then
				' Looks first for "<folder>\CrystalReports\Sales.rpt" and, if that file is
				' missing, falls back to "DataSet_Sales.rpt" in the same folder.
				Crystal_String = Crystal_Folder & "\CrystalReports\" & CrystalFileName & ".rpt"

			End If

			crD = New System.IO.FileInfo(Crystal_String)
			If crD.Exists = False And Not Crystal_Folder = "" Then
				Crystal_String = Crystal_Folder & "\CrystalReports\DataSet_" & CrystalFileName & ".rpt"
			End If

			crD = New System.IO.FileInfo(Crystal_String)
			OpenCrystalOutput = False
			If crD.Exists = True Then
				Report.Load(Crystal_String)
				Report.SetDataSource(DataSet)
				Report.Refresh()

				Options.DiskFileName = DeliveryCrystal
				Settings = Report.ExportOptions
				Settings.DestinationOptions = Options
				Settings.ExportDestinationType = CrystalDecisions.Shared.ExportDestinationType.DiskFile
				If Crystal_Type = "PDF" Then
					Settings.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.PortableDocFormat
					OpenCrystalOutput = True
				End If
				If Crystal_Type = "ExcelCr" Then
					Settings.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.Excel
					OpenCrystalOutput = True

				End If
				If Crystal_Type = "WordCr" Then
					Settings.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.WordForWindows
					OpenCrystalOutput = True
				End If
				If Crystal_Type = "HtmlCr" Then
					Settings.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.HTML40
				End If


				Report.Export()


			Else
				MsgBox("Crystal Report -- " & CrystalFileName & ".rpt -- does not exist")
			End If
			DataSet.Dispose()
		Catch Ex As Exception
			GoodPDF = False
			' An exception whose text contains "Error in File" is reported as the output file
			' being open in another program; any other exception is shown in full.
			If InStr(Ex.ToString, "Error in File") > 0 Then
				MsgBox("Error. The report is already opened in PDF, Excel or Word  format")
			Else
				MsgBox(Ex.ToString)
			End If


		Finally
			Report.Close()
			Report.Dispose()
		End Try
	End Sub
	''' <summary>
	''' Searches the tree under Path, depth first, for EXCEL.EXE and saves the location it finds to
	''' the ExcelPath setting and field. The return value is a nested listing,
	''' "(name|file1,file2,(sub|...))", which the calling level scans for the program name.
	''' </summary>
	Public Function FindExcel(ByVal sSearchDir As String, ByVal Path As String) As String
		'This procedure will search for other directories beyond the ones initially
		'specified in the path. Once the directories are filled with files, the calling
		'procedure will send each of the directories that are found in the directory
		'back to the calling procedure by calling it again (recursion) and the process
		'will begin again.
		Dim oDirList() As String
		Dim Dirname As String
		Dim FileName As String
		Dim Full_File_Name As String
		Dim m_iDirCnt As Integer
		Dim m_Files As String
		Dim i As Integer
		Dim filexlB1 As System.IO.FileInfo
		filexlB1 = New System.IO.FileInfo("ffff")

		'Make sure that the path will end with a directory separator character. If
		'not, then add one (\)
		If Not Microsoft.VisualBasic.Right(Path, 1) = "\" Then Path = Path & "\"

		'Begin the search for sub directories
		Dirname = Dir(Path & "*.*", FileAttribute.Directory)

		'Loop until there are no more diretories
		Do While Len(Dirname)
			'Avoid getting . and .. directories
			If Not Dirname = ".." And Not Dirname = "." Then
				'If the file is a directory then prepare to
				'search through it. Bitwise comparison for folder file attrib.
				If (GetAttr(Path & Dirname) And FileAttribute.Directory) Then

					'Enlarge the directory arrary - add more space for value to be copied
					ReDim Preserve oDirList(m_iDirCnt)

					'Copy the directory name into the array
					oDirList(m_iDirCnt) = Dirname

					'Increase the directory counter
					m_iDirCnt = m_iDirCnt + 1

				Else

					m_Files = m_Files & "," & Dirname

				End If

			End If
			'Get another directory
			Dirname = Dir()
		Loop

		' Subfolders are collected before recursing because Dir keeps one enumeration at a time,
		' and a nested call would restart it.
		For i = 0 To m_iDirCnt - 1

			m_Files = m_Files & "," & FindExcel(oDirList(i), Path & oDirList(i) & "\")

			' With EXCEL.EXE in C:\Prog\Office, the call for C:\Prog\ builds
			' C:\Prog\Office\EXCEL.EXE, finds it exists and saves it. Calls higher up also see the
			' name in the listing, build a path that does not exist, skip saving and stop
			' scanning.
			If InStr(1, m_Files, "EXCEL.EXE") > 0 Then
				Full_File_Name = Path & oDirList(i) & "\EXCEL.EXE"
				filexlB1 = New System.IO.FileInfo(Full_File_Name)
				If filexlB1.Exists = True Then
					SaveFSISetting("ExcelPath", Trim(Full_File_Name))
					ExcelPath = Full_File_Name
				End If
				Exit For
			End If
		Next

		' Mid from position 2 drops the leading comma; a folder with no entries gives "(name|)".
		FindExcel = "(" & sSearchDir & "|" & Mid(m_Files, 2) & ")"

		'Clear the array
		Erase oDirList

	End Function
	''' <summary>
	''' Same walk as FindExcel, looking for WINWORD.EXE and saving WordPath.
	''' </summary>
	Public Function FindWord(ByVal sSearchDir As String, ByVal Path As String) As String
		'This procedure will search for other directories beyond the ones initially
		'specified in the path. Once the directories are filled with files, the calling
		'procedure will send each of the directories that are found in the directory
		'back to the calling procedure by calling it again (recursion) and the process
		'will begin again.
		Dim oDirList() As String
		Dim Dirname As String
		Dim FileName As String
		Dim Full_File_Name As String
		Dim m_iDirCnt As Integer
		Dim m_Files As String
		Dim i As Integer

		Dim filexml As System.IO.FileInfo
		filexml = New System.IO.FileInfo("ffff")
		'Make sure that the path will end with a directory separator character. If
		'not, then add one (\)
		If Not Microsoft.VisualBasic.Right(Path, 1) = "\" Then Path = Path & "\"

		'Begin the search for sub directories
		Dirname = Dir(Path & "*.*", FileAttribute.Directory)

		'Loop until there are no more diretories
		Do While Len(Dirname)
			'Avoid getting . and .. directories
			If Not Dirname = ".." And Not Dirname = "." Then
				'If the file is a directory then prepare to
				'search through it. Bitwise comparison for folder file attrib.
				If (GetAttr(Path & Dirname) And FileAttribute.Directory) Then

					'Enlarge the directory arrary - add more space for value to be copied

					ReDim Preserve oDirList(m_iDirCnt)

					'Copy the directory name into the array
					oDirList(m_iDirCnt) = Dirname

					'Increase the directory counter
					m_iDirCnt = m_iDirCnt + 1

				Else

					m_Files = m_Files & "," & Dirname

				End If

			End If
			'Get another directory
			Dirname = Dir()
		Loop

		For i = 0 To m_iDirCnt - 1

			m_Files = m_Files & "," & FindWord(oDirList(i), Path & oDirList(i) & "\")

			' The name match is case-sensitive, so a file listed as "winword.exe" is not found.
			If InStr(1, m_Files, "WINWORD.EXE") > 0 Then
				Full_File_Name = Path & oDirList(i) & "\WINWORD.EXE"
				filexml = New System.IO.FileInfo(Full_File_Name)
				If filexml.Exists = True Then
					SaveFSISetting("WordPath", Trim(Full_File_Name))
					WordPath = Full_File_Name
				End If
				Exit For
			End If
		Next

		FindWord = "(" & sSearchDir & "|" & Mid(m_Files, 2) & ")"

		'Clear the array
		Erase oDirList

	End Function
	''' <summary>
	''' Same walk again, for AcroRd32.exe and AdobePath, but without Exit For.
	''' </summary>
	Public Function FindAdobe(ByVal sSearchDir As String, ByVal Path As String) As String
		'This procedure will search for other directories beyond the ones initially
		'specified in the path. Once the directories are filled with files, the calling
		'procedure will send each of the directories that are found in the directory
		'back to the calling procedure by calling it again (recursion) and the process
		'will begin again.
		Dim oDirList() As String
		Dim Dirname As String
		Dim FileName As String
		Dim Full_File_Name As String
		Dim temp_string As String
		Dim m_iDirCnt As Integer
		Dim m_Files As String
		Dim i As Integer
		Dim filexml As System.IO.FileInfo
		filexml = New System.IO.FileInfo("ffff")
		'Make sure that the path will end with a directory separator character. If
		'not, then add one (\)
		If Not Microsoft.VisualBasic.Right(Path, 1) = "\" Then Path = Path & "\"

		'Begin the search for sub directories
		Dirname = Dir(Path & "*.*", FileAttribute.Directory)

		'Loop until there are no more diretories
		Do While Len(Dirname)
			'Avoid getting . and .. directories
			If Not Dirname = ".." And Not Dirname = "." Then
				'If the file is a directory then prepare to
				'search through it. Bitwise comparison for folder file attrib.
				If (GetAttr(Path & Dirname) And FileAttribute.Directory) Then

					'Enlarge the directory arrary - add more space for value to be copied

					ReDim Preserve oDirList(m_iDirCnt)

					'Copy the directory name into the array
					oDirList(m_iDirCnt) = Dirname

					'Increase the directory counter
					m_iDirCnt = m_iDirCnt + 1

				Else

					m_Files = m_Files & "," & Dirname

				End If

			End If
			'Get another directory
			Dirname = Dir()
		Loop

		For i = 0 To m_iDirCnt - 1

			m_Files = m_Files & "," & FindAdobe(oDirList(i), Path & oDirList(i) & "\")

			' With no Exit For, once the name appears in m_Files every later subfolder at this
			' level is also tested. Each one that really holds AcroRd32.exe overwrites AdobePath,
			' so the last match in Dir order is kept.
			If InStr(1, m_Files, "AcroRd32.exe") > 0 Then
				Full_File_Name = Path & oDirList(i) & "\AcroRd32.exe"
				temp_string = GetFSISetting("AdobePath")

				filexml = New System.IO.FileInfo(Full_File_Name)
				If filexml.Exists = True Then
					SaveFSISetting("AdobePath", Trim(Full_File_Name))
					AdobePath = Full_File_Name
				End If
			End If
		Next

		' Same listing format as FindExcel, so a parent call can find AcroRd32.exe anywhere in
		' this subtree.
		FindAdobe = "(" & sSearchDir & "|" & Mid(m_Files, 2) & ")"

		'Clear the array
		Erase oDirList

	End Function

End Module

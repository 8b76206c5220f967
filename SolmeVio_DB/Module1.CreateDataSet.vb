Imports System.IO
Imports System.Xml

Partial Module Module1

	''' <summary>
	''' Builds the dataset file by reading the same XML copy three times. The first read collects
	''' the unique label names of the heading, detail_labels and footer sections. The second guesses
	''' a type for each label from its values, and the third fills one row per section instance.
	''' Between the second and third reads, a type file may override the guesses and the typed
	''' columns are created. The result is written to DataSetOutput_Fin with its schema, read back
	''' to blank null strings, and may get an encoding attribute. Any failure after the copy step is
	''' logged, not raised.
	''' </summary>
	Public Sub Create_DataSet()

		' Each label array starts with one slot. Index 0 is never filled and every later loop
		' starts at 1, so a section's labels live at indexes 1 to UBound. The same index addresses
		' the matching Source_Type and Type entries.
		Dim Header_Label(0) As String
		Dim Detail_Label(0) As String
		Dim Footer_Label(0) As String
		' Holds, per label index, the text value seen in the section instance being read. These
		' arrays are re-dimensioned, and so emptied, each time the section's start tag is met.
		Dim Source_Type_H(0) As String
		Dim Source_Type_D(0) As String
		Dim Source_Type_F(0) As String
		' Holds, per label index, the type name chosen so far: "String", "Double", "Integer",
		' "Date", or "" while still undecided.
		Dim Header_Type(0) As String
		Dim Detail_Type(0) As String
		Dim Footer_Type(0) As String

		Dim Data_Set As New DataSet
		Dim HeaderTable As New DataTable("HeaderTable")
		Dim DetailTable As New DataTable("DetailTable")
		Dim FooterTable As New DataTable("FooterTable")
		Dim DataSetType_File_Find As String = "ffff"
		' Dataset_FileInfo is reassigned once the type file path is known. Whether that final file
		' exists also decides, much later, if the type file overrides are applied at all.
		Dim Dataset_FileInfo As New FileInfo(DataSetType_File_Find)
		Dim DataSetType_File As String
		Dim Fields_Types As String
		Dim Crystal_Folder As String

		Dim DataSet_Type As DataSet
		Dim DT_DataSetFile As DataTable
		Dim DR_Type As DataRow

		' Set when the current text already sits in the matching label array, so each label is
		' stored only once.
		Dim R_Type_H As Boolean
		Dim R_Type_D As Boolean
		Dim R_Type_F As Boolean
		Dim MiniIt As Integer
		' Starts at 0 and is raised only in the third read. Its value ties header, detail and
		' footer rows together.
		Dim Data_Counter As Integer

		Dim IS_H As Boolean 'This flag serves to=verify of we are in a label. It applies when tag eq Heading
		Dim IS_F As Boolean 'This flag serves to=verify of we are in a label. It applies when tag eq Footer

		Dim Xml_Read As XmlTextReader = Nothing
		' Names the section being read: "heading", "detail_labels", "detail_values", "footer" or
		' "none". The section's start tag sets it and its end tag sets it back to "none", so text
		' outside the sections is ignored.
		Dim Cycle As String
		' Data_H, Data_D and Data_F keep the name of the last element started in each section, so
		' the next text node can be matched to the label of the same name.
		Dim Data_H As String
		Dim Data_D As String
		Dim Data_F As String

		Dim DR_H As DataRow
		Dim DR_D As DataRow
		Dim DR_F As DataRow

		'=============================================================================
		' Where : Dataset.Xml file generation (copy of XML with Blank # "")
		'=============================================================================
		' ------------------------------------------------------------------------------
		' Label assembly
		' ------------------------------------------------------------------------------
		' Labels are without content and unique
		'=============================================================================
		' Where : Generating the Dataset
		'=============================================================================
		' Reading and generating Dataset file
		' The cycle only treats the value that is aligned on the Labels (Dataset ........Xml)
		' ----------------------------------------------------------------------
		' ... 20050803
		' Type must:
		'	* first = observed to determine the type
		'   * second = read Value and create
		' ----------------------------------------------------------------------

		' ------------------------------------------------------------------------------
		' New Opening of the XML to extract the information of the Types
		' ------------------------------------------------------------------------------
		Try

			' If Mid extension file it Ends with .xml is gives from File

			If Mid(XMLFileOutput, Len(XMLFileOutput) - 3) = ".xml" Then
				' Mid from position Len - 3 gives the last four characters. For "report.xml",
				' length 10, Mid from 7 is ".xml", and only then is the type file suffix taken
				' from DatasetFieldsTypes.
				Fields_Types = DatasetFieldsTypes
			End If

			Crystal_Folder = GetFSISetting("Crystal_Folder")
			DataSetType_File = RootDirectory & "\DataType\DatasetType\DataSet_" & Fields_Types
			If Crystal_Folder <> "" Then
				' The type file is named "DataSet_" followed by that suffix and is looked for
				' first under the Crystal_Folder setting.
				DataSetType_File = Crystal_Folder & "\DataType\DatasetType\DataSet_" & Fields_Types
			End If
			Dataset_FileInfo = New FileInfo(DataSetType_File)
			' When no file exists at the first path, the RootDirectory path is used without
			' checking it. Any exception in this block is swallowed, and the path keeps whatever
			' value it had.
			If Not (Dataset_FileInfo.Exists) Then
				DataSetType_File = RootDirectory & "\DataType\DatasetType\DataSet_" & Fields_Types
			End If

		Catch ex As Exception
		End Try

		' DataSet_Type stays empty, with no tables, when the type file is absent or cannot be
		' read, since that exception is swallowed too.
		DataSet_Type = New DataSet("DataSet_Type")

		Try
			Dataset_FileInfo = New FileInfo(DataSetType_File)
			If Dataset_FileInfo.Exists Then
				' ReadXml infers the tables from the file. Later code takes column 0 of each row
				' as a label and column 1 as its type name.
				DataSet_Type.ReadXml(DataSetType_File)
			End If
		Catch ex As Exception
		End Try

		DT_DataSetFile = New DataTable("DataSetFile")
		Data_Counter = 0

		Try
			' All three reads work on this copy of XMLFileOutput_Fin, which overwrites any
			' existing XMLFileOutput.
			FileCopy(XMLFileOutput_Fin, XMLFileOutput)
			Xml_Read = New XmlTextReader(XMLFileOutput)
			' With all whitespace reported, blank runs arrive as whitespace node types, which no
			' Case handles, so only Text nodes can add labels.
			Xml_Read.WhitespaceHandling = WhitespaceHandling.All

			Do While Xml_Read.Read
				Select Case Xml_Read.NodeType

					Case XmlNodeType.Element
						' Label : Tag with several labels

						If Xml_Read.Name = "heading" Then
							Cycle = "heading"
						End If
						' Evaluated on every start tag, so the label flag lasts only until the
						' next element starts. Inside the heading, only the text of an element
						' whose name contains "_Lbl" becomes a label.
						If Cycle = "heading" And InStr(Xml_Read.Name.ToString, "_Lbl") > 0 Then
							IS_H = True
						Else
							IS_H = False
						End If

						If Xml_Read.Name = "detail_labels" Then
							Cycle = "detail_labels"
						End If


						If Xml_Read.Name = "footer" Then
							Cycle = "footer"
						End If
						If Cycle = "footer" And InStr(Xml_Read.Name.ToString, "_Lbl") > 0 Then
							IS_F = True
						Else
							IS_F = False
						End If

					Case XmlNodeType.Text

						If Cycle = "heading" And IS_H = True Then

							R_Type_H = False

							For MiniIt = 0 To UBound(Header_Label) Step 1
								' The text after BlankOff is the label. If it comes out empty, it
								' equals the unfilled slot 0, because VB compares Nothing as an
								' empty string, and so it is never added.
								If Header_Label(MiniIt) = BlankOff(Xml_Read.Value) Then
									R_Type_H = True
								End If
							Next

							If Not R_Type_H Then
								' Growing by one keeps labels in order of first appearance, which
								' becomes column order. The uniqueness kept here also keeps
								' Columns.Add below from meeting a duplicate name.
								ReDim Preserve Header_Label(UBound(Header_Label) + 1)
								Header_Label(UBound(Header_Label)) = BlankOff(Xml_Read.Value)
							End If

						End If

						' Unlike heading and footer, no "_Lbl" test applies here: every text node
						' inside detail_labels becomes a detail label.
						If Cycle = "detail_labels" Then
							' ... Modif 200601
							R_Type_D = False
							For MiniIt = 0 To UBound(Detail_Label) Step 1
								If Detail_Label(MiniIt) = BlankOff(Xml_Read.Value) Then
									R_Type_D = True
								End If
							Next

							If Not R_Type_D Then
								ReDim Preserve Detail_Label(UBound(Detail_Label) + 1)
								Detail_Label(UBound(Detail_Label)) = BlankOff(Xml_Read.Value)
							End If

						End If

						' Follows the same rule as the heading: only the text of elements whose
						' names contain "_Lbl" counts as a footer label.
						If Cycle = "footer" And IS_F = True Then
							R_Type_F = False

							For MiniIt = 0 To UBound(Footer_Label) Step 1
								If Footer_Label(MiniIt) = BlankOff(Xml_Read.Value) Then
									R_Type_F = True
								End If
							Next

							If Not R_Type_F Then
								ReDim Preserve Footer_Label(UBound(Footer_Label) + 1)
								Footer_Label(UBound(Footer_Label)) = BlankOff(Xml_Read.Value)
							End If
						End If

					Case XmlNodeType.XmlDeclaration

					Case XmlNodeType.Document

					Case XmlNodeType.EndElement

						' Only the section's own end tag resets Cycle; end tags of its child
						' elements leave it unchanged.
						If Xml_Read.Name = "heading" Then
							Cycle = "none"
						End If
						If Xml_Read.Name = "detail_labels" Then
							Cycle = "none"
						End If
						If Xml_Read.Name = "footer" Then
							Cycle = "none"
						End If

				End Select
			Loop
			Xml_Read.Close()

			' ------------------------------------------------------------------------------
			' ... 20050721 : To reread XML
			' ------------------------------------------------------------------------------
			' 
			' ------------------------------------------------------------------------------
			' Detail of the Dataset
			' ------------------------------------------------------------------------------
			Xml_Read = New XmlTextReader(XMLFileOutput)
			' From here on, whitespace that is not significant is not reported, so the value reads
			' see only real text.
			Xml_Read.WhitespaceHandling = WhitespaceHandling.Significant

			' ReDim without Preserve gives fresh type arrays sized to the label arrays. The loops
			' then set every used slot to "" so the undecided tests below hold.
			ReDim Header_Type(UBound(Header_Label)) : ReDim Detail_Type(UBound(Detail_Label)) : ReDim Footer_Type(UBound(Footer_Label))

			For MiniIt = 1 To UBound(Header_Label) Step 1
				Header_Type(MiniIt) = ""
			Next

			For MiniIt = 1 To UBound(Detail_Label) Step 1
				Detail_Type(MiniIt) = ""
			Next

			For MiniIt = 1 To UBound(Footer_Label) Step 1
				Footer_Type(MiniIt) = ""
			Next

			Do While Xml_Read.Read

				Select Case Xml_Read.NodeType

					Case XmlNodeType.Element
						If Xml_Read.Name = "heading" Then
							Cycle = "heading"
							' Emptied at each heading start, so the type tests at the end tag see
							' only this instance's values. A field absent from the instance stays
							' Nothing.
							ReDim Source_Type_H(UBound(Header_Label))
						End If
						If Cycle = "heading" And InStr(Xml_Read.Name.ToString, "_Lbl") > 0 Then
							IS_H = True
						Else
							IS_H = False
							' The Else branch also runs for the heading tag itself and for
							' elements outside it, so Data_H holds the name of the last non-label
							' element.
							Data_H = Xml_Read.Name
						End If

						If Xml_Read.Name = "detail_values" Then
							Cycle = "detail_values"
							ReDim Source_Type_D(UBound(Detail_Label))
						End If
						' Every element inside detail_values, including detail_values itself,
						' becomes the candidate name for the next text.
						If Cycle = "detail_values" Then
							Data_D = Xml_Read.Name
						End If

						If Xml_Read.Name = "footer" Then
							Cycle = "footer"
							ReDim Source_Type_F(UBound(Footer_Label))
						End If
						If Cycle = "footer" And InStr(Xml_Read.Name.ToString, "_Lbl") > 0 Then
							IS_F = True
						Else
							IS_F = False
							Data_F = Xml_Read.Name
						End If

					Case XmlNodeType.Text
						If Cycle = "heading" And IS_H = False Then
							For MiniIt = 1 To UBound(Header_Label) Step 1
								' Values are matched by element name. A label is only filled when
								' the label text from the first read equals the value element's
								' name.
								If Data_H = Header_Label(MiniIt) Then
									Source_Type_H(MiniIt) = Xml_Read.Value
								End If
							Next
						End If

						If Cycle = "detail_values" Then
							For MiniIt = 1 To UBound(Detail_Label) Step 1
								If Data_D = Detail_Label(MiniIt) Then
									Source_Type_D(MiniIt) = Xml_Read.Value
								End If
							Next
						End If

						If Cycle = "footer" And IS_F = False Then
							For MiniIt = 1 To UBound(Footer_Label) Step 1
								If Data_F = Footer_Label(MiniIt) Then
									Source_Type_F(MiniIt) = Xml_Read.Value
								End If
							Next
						End If

					Case XmlNodeType.XmlDeclaration

					Case XmlNodeType.Document

					Case XmlNodeType.EndElement

						If Xml_Read.Name = "heading" Then
							Dim X As Integer
							Cycle = "none"
							' Each test below only narrows toward "String", and no later test in
							' this loop changes it back. The type file overrides are the only way
							' out of it.
							For X = 1 To UBound(Source_Type_H) Step 1

								' ... Si le contenu est any alphanum > String
								If Not IsNumeric(Source_Type_H(X)) And Not IsDate(Source_Type_H(X)) Then
									Header_Type(X) = "String"
								End If


								If Len(Trim(Source_Type_H(X))) > 0 Then
									' The last trimmed character must be a digit: "12.5%" ends in
									' "%" and becomes "String", while "2005/08/03" passes.
									If InStr("0123456789", Mid(Trim(Source_Type_H(X)), Len(Trim(Source_Type_H(X))))) = 0 Then
										Header_Type(X) = "String"
									End If
									' Any value longer than 18 characters is "String", whatever
									' the nested tests find.
									If Len(Source_Type_H(X)) > 18 Then
										Header_Type(X) = "String"
										If InStr(Source_Type_H(X), ".") = 0 And InStr(Source_Type_H(X), ",") = 0 Then
											If Len(Source_Type_H(X)) > 11 Then
												Header_Type(X) = "String"
											End If
										End If
									End If
								End If

								If IsNumeric(Source_Type_H(X)) And Header_Type(X) <> "String" Then
									Dim Type_Num As String
									Type_Num = "Double"

									' A value is Integer only when it converts to the same Long
									' and Double and has no "," or ".". "42" gives Integer, "42.0"
									' gives Double because of the dot, and "3000000000" gives
									' Double because it lies outside the 32-bit range.
									If CLng(Source_Type_H(X)) = CDbl(Source_Type_H(X)) And InStr(Source_Type_H(X), ",") = 0 And InStr(Source_Type_H(X), ".") = 0 Then ' If type = Double and Integer
										If CLng(Source_Type_H(X)) < 2147483648 And CLng(Source_Type_H(X)) > -2147483648 Then
											Type_Num = "Integer"
										End If
									End If

									' Across instances, Integer may widen to Double but Double
									' never narrows. "5" then "2.5" ends Double, and "2.5" then
									' "5" stays Double. A numeric value after a Date makes
									' "String".
									If Header_Type(X) = "" Or Header_Type(X) = "Integer" Then
										Header_Type(X) = Type_Num
									Else
										If Header_Type(X) <> "Double" Then
											Header_Type(X) = "String"
										End If
									End If

									If Len(Trim(Source_Type_H(X))) >= 2 Then
										' A leading zero not followed by "." or "," keeps the
										' value as text, so "007" becomes "String" while "0.5"
										' stays numeric.
										If Mid(Trim(Source_Type_H(X)), 1, 1) = "0" And Mid(Trim(Source_Type_H(X)), 2, 1) <> "." And Mid(Trim(Source_Type_H(X)), 2, 1) <> "," Then
											Header_Type(X) = "String"
										End If
									End If

								End If

								' Dates are recognised only with a slash: "03/08/2005" becomes
								' "Date" if the type is undecided. A date such as "2005-08-03"
								' passes the first test but matches nothing here, so it stays ""
								' and later turns into "String".
								If InStr(Source_Type_H(X), "/") <> 0 Then
									If IsDate(Source_Type_H(X)) Then
										If Header_Type(X) = "" Then
											Header_Type(X) = "Date"
										Else
											If Header_Type(X) <> "Date" Then
												Header_Type(X) = "String"
											End If
										End If
									End If
								End If
							Next
						End If

						If Xml_Read.Name = "detail_values" Then
							Dim X As Integer
							Cycle = "none"
							' Applies the same rules as the heading loop to the values of one
							' detail_values instance.
							For X = 1 To UBound(Source_Type_D) Step 1

								If Not IsNumeric(Source_Type_D(X)) And Not IsDate(Source_Type_D(X)) Then
									Detail_Type(X) = "String"
								End If


								If Len(Trim(Source_Type_D(X))) > 0 Then
									If InStr("0123456789", Mid(Trim(Source_Type_D(X)), Len(Trim(Source_Type_D(X))))) = 0 Then
										Detail_Type(X) = "String"
									End If
									If Len(Source_Type_D(X)) > 18 Then
										Detail_Type(X) = "String"
										If InStr(Source_Type_D(X), ".") = 0 And InStr(Source_Type_D(X), ",") = 0 Then
											If Len(Source_Type_D(X)) > 11 Then
												Detail_Type(X) = "String"
											End If
										End If
									End If
								End If

								If IsNumeric(Source_Type_D(X)) And Detail_Type(X) <> "String" Then
									Dim Type_Num As String
									Type_Num = "Double"

									If CLng(Source_Type_D(X)) = CDbl(Source_Type_D(X)) And InStr(Source_Type_D(X), ",") = 0 And InStr(Source_Type_D(X), ".") = 0 Then ' If type = Double and Integer
										If CLng(Source_Type_D(X)) < 2147483648 And CLng(Source_Type_D(X)) > -2147483648 Then
											Type_Num = "Integer"
										End If
									End If

									If Detail_Type(X) = "" Or Detail_Type(X) = "Integer" Then
										Detail_Type(X) = Type_Num
									Else
										If Detail_Type(X) <> "Double" Then
											Detail_Type(X) = "String"
										End If
									End If

									If Len(Trim(Source_Type_D(X))) >= 2 Then
										If Mid(Trim(Source_Type_D(X)), 1, 1) = "0" And Mid(Trim(Source_Type_D(X)), 2, 1) <> "." And Mid(Trim(Source_Type_D(X)), 2, 1) <> "," Then
											Detail_Type(X) = "String"
										End If
									End If

								End If

								If InStr(Source_Type_D(X), "/") <> 0 Then
									If IsDate(Source_Type_D(X)) Then
										If Detail_Type(X) = "" Then
											Detail_Type(X) = "Date"
										Else
											If Detail_Type(X) <> "Date" Then
												Detail_Type(X) = "String"
											End If
										End If
									End If
								End If
							Next
						End If

						If Xml_Read.Name = "footer" Then
							Dim X As Integer
							Cycle = "none"
							' Applies the same rules as the heading loop to the values of one
							' footer instance.
							For X = 1 To UBound(Footer_Label) Step 1

								If Not IsNumeric(Source_Type_F(X)) And Not IsDate(Source_Type_F(X)) Then
									Footer_Type(X) = "String"
								End If


								If Len(Trim(Source_Type_F(X))) > 0 Then
									If InStr("0123456789", Mid(Trim(Source_Type_F(X)), Len(Trim(Source_Type_F(X))))) = 0 Then
										Footer_Type(X) = "String"
									End If
									If Len(Source_Type_F(X)) > 18 Then
										Footer_Type(X) = "String"
										If InStr(Source_Type_F(X), ".") = 0 And InStr(Source_Type_F(X), ",") = 0 Then
											If Len(Source_Type_F(X)) > 11 Then
												Footer_Type(X) = "String"
											End If
										End If
									End If
								End If

								If IsNumeric(Source_Type_F(X)) And Footer_Type(X) <> "String" Then
									Dim Type_Num As String
									Type_Num = "Double"

									If CLng(Source_Type_F(X)) = CDbl(Source_Type_F(X)) And InStr(Source_Type_F(X), ",") = 0 And InStr(Source_Type_F(X), ".") = 0 Then ' If type = Double and Integer
										If CLng(Source_Type_F(X)) < 2147483648 And CLng(Source_Type_F(X)) > -2147483648 Then
											Type_Num = "Integer"
										End If
									End If

									If Footer_Type(X) = "" Or Footer_Type(X) = "Integer" Then
										Footer_Type(X) = Type_Num
									Else
										If Footer_Type(X) <> "Double" Then
											Footer_Type(X) = "String"
										End If
									End If

									If Len(Trim(Source_Type_F(X))) >= 2 Then
										If Mid(Trim(Source_Type_F(X)), 1, 1) = "0" And Mid(Trim(Source_Type_F(X)), 2, 1) <> "." And Mid(Trim(Source_Type_F(X)), 2, 1) <> "," Then
											Footer_Type(X) = "String"
										End If
									End If
								End If
									If InStr(Source_Type_F(X), "/") <> 0 Then
										If IsDate(Source_Type_F(X)) Then
											If Footer_Type(X) = "" Then
												Footer_Type(X) = "Date"
											Else
												If Footer_Type(X) <> "Date" Then
													Footer_Type(X) = "String"
												End If
											End If
										End If
									End If
								' Repeats the first test after the others, so text that is neither
								' numeric nor a date ends as "String".
								If Not IsNumeric(Source_Type_F(X)) And Not IsDate(Source_Type_F(X)) Then
									Footer_Type(X) = "String"
								End If

							Next
						End If
				End Select
			Loop
			' ------------------------------------------------------------------------------
			'	Fusion of the table
			' ------------------------------------------------------------------------------


			For MiniIt = 1 To UBound(Footer_Label) Step 1
				' Chaque nouvelle structure indique le nouveau type mais n'affecte pas l'ancien
			Next

			' Runs only if the type file found earlier exists, and every row of every table is
			' searched. When a label appears more than once, the last matching row wins. A type
			' name outside the four known ones leaves the guess as it was.
			If (Dataset_FileInfo.Exists) Then
				For MiniIt = 1 To UBound(Header_Label) Step 1
					For Each DT_DataSetFile In DataSet_Type.Tables
						For Each DR_Type In DT_DataSetFile.Rows
							If Header_Label(MiniIt) = DR_Type.Item(0) Then
								If DR_Type.Item(1) = "String" Then
									Header_Type(MiniIt) = "String"
								End If
								If DR_Type.Item(1) = "Double" Then
									Header_Type(MiniIt) = "Double"
								End If
								If DR_Type.Item(1) = "Integer" Then
									Header_Type(MiniIt) = "Integer"
								End If
								If DR_Type.Item(1) = "Date" Then
									Header_Type(MiniIt) = "Date"
								End If

							End If
						Next
					Next
				Next

				For MiniIt = 1 To UBound(Detail_Label) Step 1
					For Each DT_DataSetFile In DataSet_Type.Tables
						For Each DR_Type In DT_DataSetFile.Rows
							If Detail_Label(MiniIt) = DR_Type.Item(0) Then
								If DR_Type.Item(1) = "String" Then
									Detail_Type(MiniIt) = "String"
								End If
								If DR_Type.Item(1) = "Double" Then
									Detail_Type(MiniIt) = "Double"
								End If
								If DR_Type.Item(1) = "Integer" Then
									Detail_Type(MiniIt) = "Integer"
								End If
								If DR_Type.Item(1) = "Date" Then
									Detail_Type(MiniIt) = "Date"
								End If

							End If
						Next
					Next
				Next

				For MiniIt = 1 To UBound(Footer_Label) Step 1
					For Each DT_DataSetFile In DataSet_Type.Tables
						For Each DR_Type In DT_DataSetFile.Rows
							If Footer_Label(MiniIt) = DR_Type.Item(0) Then
								If DR_Type.Item(1) = "String" Then
									Footer_Type(MiniIt) = "String"
								End If
								If DR_Type.Item(1) = "Double" Then
									Footer_Type(MiniIt) = "Double"
								End If
								If DR_Type.Item(1) = "Integer" Then
									Footer_Type(MiniIt) = "Integer"
								End If
								If DR_Type.Item(1) = "Date" Then
									Footer_Type(MiniIt) = "Date"
								End If

							End If
						Next
					Next
				Next
			End If

			' ... Voir si on s'arrange avec cela aussi avant la création du Dataset et non au moment de l'ajout des colonnes
			For MiniIt = 1 To UBound(Header_Label) Step 1
				' Any type still undecided or unknown becomes "String", so exactly one of the
				' column branches below fires for each label.
				If Header_Type(MiniIt) <> "String" And Header_Type(MiniIt) <> "Double" And Header_Type(MiniIt) <> "Integer" And Header_Type(MiniIt) <> "Date" Then
					Header_Type(MiniIt) = "String"
				End If
			Next
			For MiniIt = 1 To UBound(Detail_Label) Step 1
				If Detail_Type(MiniIt) <> "String" And Detail_Type(MiniIt) <> "Double" And Detail_Type(MiniIt) <> "Integer" And Detail_Type(MiniIt) <> "Date" Then
					Detail_Type(MiniIt) = "String"
				End If
			Next
			For MiniIt = 1 To UBound(Footer_Label) Step 1
				If Footer_Type(MiniIt) <> "String" And Footer_Type(MiniIt) <> "Double" And Footer_Type(MiniIt) <> "Integer" And Footer_Type(MiniIt) <> "Date" Then
					Footer_Type(MiniIt) = "String"
				End If
			Next

			' ------------------------------------------------------------------------------
			' 20050718 : Creation of the Columns
			' ------------------------------------------------------------------------------
			HeaderTable.Columns.Add("Header_ID", GetType(System.Int32))
			' Each table starts with an Int32 ID column, then one column per label in label order.
			' "Integer" maps to Int64, even though the guess stays within 32-bit values.
			For MiniIt = 1 To UBound(Header_Label) Step 1
				If Header_Type(MiniIt) = "" Or Header_Type(MiniIt) = "String" Then
					HeaderTable.Columns.Add(Header_Label(MiniIt), GetType(System.String))
				End If
				If Header_Type(MiniIt) = "Double" Then
					HeaderTable.Columns.Add(Header_Label(MiniIt), GetType(System.Double))
				End If
				If Header_Type(MiniIt) = "Integer" Then
					HeaderTable.Columns.Add(Header_Label(MiniIt), GetType(System.Int64))
				End If
				If Header_Type(MiniIt) = "Date" Then
					HeaderTable.Columns.Add(Header_Label(MiniIt), GetType(System.DateTime))
				End If
			Next
			' Tables are added as header, then detail, then footer, and are written in that order.
			Data_Set.Tables.Add(HeaderTable)

			DetailTable.Columns.Add("Detail_ID", GetType(System.Int32))
			For MiniIt = 1 To UBound(Detail_Label) Step 1
				If Detail_Type(MiniIt) = "" Or Detail_Type(MiniIt) = "String" Then
					DetailTable.Columns.Add(Detail_Label(MiniIt), GetType(System.String))
				End If
				If Detail_Type(MiniIt) = "Double" Then
					DetailTable.Columns.Add(Detail_Label(MiniIt), GetType(System.Double))
				End If
				If Detail_Type(MiniIt) = "Integer" Then
					DetailTable.Columns.Add(Detail_Label(MiniIt), GetType(System.Int64))
				End If
				If Detail_Type(MiniIt) = "Date" Then
					DetailTable.Columns.Add(Detail_Label(MiniIt), GetType(System.DateTime))
				End If
			Next
			Data_Set.Tables.Add(DetailTable)

			FooterTable.Columns.Add("Footer_ID", GetType(System.Int32))
			For MiniIt = 1 To UBound(Footer_Label) Step 1
				If Footer_Type(MiniIt) = "" Or Footer_Type(MiniIt) = "String" Then
					FooterTable.Columns.Add(Footer_Label(MiniIt), GetType(System.String))
				End If
				If Footer_Type(MiniIt) = "Double" Then
					FooterTable.Columns.Add(Footer_Label(MiniIt), GetType(System.Double))
				End If
				If Footer_Type(MiniIt) = "Integer" Then
					FooterTable.Columns.Add(Footer_Label(MiniIt), GetType(System.Int64))
				End If
				If Footer_Type(MiniIt) = "Date" Then
					FooterTable.Columns.Add(Footer_Label(MiniIt), GetType(System.DateTime))
				End If
			Next
			Data_Set.Tables.Add(FooterTable)

			' ------------------------------------------------------------------------------
			' New Opening of the XML to extract the information
			' ------------------------------------------------------------------------------
			Xml_Read.Close()
			' The third read uses the same section tracking as the second, but each section end
			' now produces a row instead of a type guess.
			Xml_Read = New XmlTextReader(XMLFileOutput)
			Xml_Read.WhitespaceHandling = WhitespaceHandling.Significant
			' ------------------------------------------------------------------------------
			' ------------------------------------------------------------------------------
			Do While Xml_Read.Read

				Select Case Xml_Read.NodeType

					Case XmlNodeType.Element
						If Xml_Read.Name = "heading" Then
							Cycle = "heading"
							ReDim Source_Type_H(UBound(Header_Label))
							' Counted only on heading starts, so with two headings the header rows
							' get IDs 1 and 2. Detail and footer rows take the ID of the heading
							' before them, and any before the first heading get 0.
							Data_Counter = Data_Counter + 1
						End If

						If Cycle = "heading" And InStr(Xml_Read.Name.ToString, "_Lbl") > 0 Then
							IS_H = True
						Else
							IS_H = False
							Data_H = Xml_Read.Name
						End If

						If Xml_Read.Name = "detail_values" Then
							Cycle = "detail_values"
							ReDim Source_Type_D(UBound(Detail_Label))
						End If
						If Cycle = "detail_values" Then
							Data_D = Xml_Read.Name
						End If

						If Xml_Read.Name = "footer" Then
							Cycle = "footer"
							ReDim Source_Type_F(UBound(Footer_Label))
						End If

						If Cycle = "footer" And InStr(Xml_Read.Name.ToString, "_Lbl") > 0 Then
							IS_F = True
						Else
							IS_F = False
							Data_F = Xml_Read.Name
						End If

					Case XmlNodeType.Text

						If Cycle = "heading" And IS_H = False Then
							For MiniIt = 1 To UBound(Header_Label) Step 1
								If Data_H = Header_Label(MiniIt) Then
									Source_Type_H(MiniIt) = Xml_Read.Value
								End If
							Next
						End If

						If Cycle = "detail_values" Then
							For MiniIt = 1 To UBound(Detail_Label) Step 1
								If Data_D = Detail_Label(MiniIt) Then
									Source_Type_D(MiniIt) = Xml_Read.Value
								End If
							Next
						End If

						If Cycle = "footer" And IS_F = False Then
							For MiniIt = 1 To UBound(Footer_Label) Step 1
								If Data_F = Footer_Label(MiniIt) Then
									Source_Type_F(MiniIt) = Xml_Read.Value
								End If
							Next
						End If

					Case XmlNodeType.XmlDeclaration
					Case XmlNodeType.Document

					Case XmlNodeType.EndElement

						If Xml_Read.Name = "heading" Then
							Dim x As Integer

							Cycle = "none"
							DR_H = HeaderTable.NewRow()
							DR_H.Item("Header_ID") = Data_Counter
							For x = 1 To UBound(Source_Type_H) Step 1
								' Numeric values are converted to the column's numeric type first, and
								' assigning the rest converts them to the column type. A value that cannot
								' convert, such as "abc" in a Double column set by the type file, raises an
								' exception that ends the run in the Catch below before anything is written.
								DR_H(Header_Label(x)) = ToColumnValue(HeaderTable.Columns(Header_Label(x)), Source_Type_H(x))
								' ... Replace null value by nothing, to make the dataset more readable
								If Header_Type(x) = "" Or Header_Type(x) = "String" Then
									' Only string columns are blanked; empty numeric and date
									' cells stay DBNull.
									If IsDBNull(DR_H(Header_Label(x))) Then
										DR_H(Header_Label(x)) = ""
									End If
								End If
							Next
							HeaderTable.Rows.Add(DR_H)

						End If

						If Xml_Read.Name = "detail_values" Then
							Dim x As Integer

							Cycle = "none"
							DR_D = DetailTable.NewRow()
							' Each detail_values element gives one detail row, so one heading can
							' own many detail rows through the shared ID.
							DR_D.Item("Detail_ID") = Data_Counter
							For x = 1 To UBound(Source_Type_D) Step 1
								DR_D(Detail_Label(x)) = ToColumnValue(DetailTable.Columns(Detail_Label(x)), Source_Type_D(x))
								' ... Replace null value by nothing, to make the dataset more readable
								If Detail_Type(x) = "" Or Detail_Type(x) = "String" Then
									If IsDBNull(DR_D(Detail_Label(x))) Then
										DR_D(Detail_Label(x)) = ""
									End If
								End If
							Next
							DetailTable.Rows.Add(DR_D)

						End If

						If Xml_Read.Name = "footer" Then
							Dim x As Integer

							Cycle = "none"
							DR_F = FooterTable.NewRow()
							DR_F.Item("Footer_ID") = Data_Counter
							' The loop bound uses Footer_Label, which has the same upper bound as
							' Source_Type_F after its ReDim.
							For x = 1 To UBound(Footer_Label) Step 1
								DR_F(Footer_Label(x)) = ToColumnValue(FooterTable.Columns(Footer_Label(x)), Source_Type_F(x))
								' ... Replace null value by nothing, to make the dataset more readable
								If Footer_Type(x) = "" Or Footer_Type(x) = "String" Then
									If IsDBNull(DR_F(Footer_Label(x))) Then
										DR_F(Footer_Label(x)) = ""
									End If
								End If
							Next
							FooterTable.Rows.Add(DR_F)
						End If
				End Select
			Loop
			' ... End of the step

			Data_Set.WriteXml(DataSetOutput_Fin, XmlWriteMode.WriteSchema)
			' Disposed right after writing, since the patch below works from the file rather than
			' from this object.
			Data_Set.Dispose()
			DataSet_Type.Dispose()

			' ... Patch for blank values
			Dim Data_Set_P1 As New DataSet("NewDataSet")
			Dim Table_P1 As DataTable
			Dim R_P1 As DataRow
			Dim C1 As DataColumn

			' Reading the file back with its schema restores the typed columns, so the DataType
			' test below sees String only for text columns.
			Data_Set_P1.ReadXml(DataSetOutput_Fin)

			Table_P1 = Data_Set_P1.Tables("DetailTable")
			R_P1 = Table_P1.NewRow()

			' Blanks DBNull cells in every string column of every table of the written file.
			For Each Table_P1 In Data_Set_P1.Tables
				For Each R_P1 In Table_P1.Rows
					For Each C1 In Table_P1.Columns
						If IsDBNull(R_P1(C1)) Then
							If C1.DataType.ToString() = "System.String" Then
								R_P1(C1) = ""
							End If
						End If
					Next
				Next
			Next

			' Overwrites the same file with the patched data and its schema.
			Data_Set_P1.WriteXml(DataSetOutput_Fin, XmlWriteMode.WriteSchema)
			Data_Set_P1.Dispose()

			' ... End of patch


			' ----------------------------------------------------------------------
			' ... 20060524
			' ... Change encoding attribute in DataSet XML file (from Environment pool to FDM System)
			' ----------------------------------------------------------------------

			If GetFSISetting("Encoding") <> "" Then

				Dim FileContents As String = ""
				Dim ReadLine As String

				' Reads the whole file line by line and rejoins the lines with CR LF.
				FileOpen(3, DataSetOutput_Fin, OpenMode.Input)
				Do
					ReadLine = LineInput(3)
					FileContents = FileContents + ReadLine + vbCr + vbLf
				Loop Until EOF(3)
				FileClose(3)

				' Replace acts only on the first occurrence of "standalone" in the text. The declaration
				' written by WriteXml contains that word, so a setting of "UTF-8" puts
				' encoding="UTF-8" just before it. Only the attribute text changes here.
				FileContents = Replace(FileContents, "standalone", "encoding=""" + GetFSISetting("Encoding") + """ standalone", 1, 1)

				FileOpen(4, DataSetOutput_Fin, OpenMode.Output)
				' PrintLine adds its own line end after content that already ends with CR LF.
				PrintLine(4, FileContents)
				FileClose(4)

			End If

			' ----------------------------------------------------------------------
			' ... End Change encoding
			' ----------------------------------------------------------------------

		Catch ex As Exception
			' Logging depends on GenerateLog; the log gets the method name, the time and the
			' message, and the error is not raised further. If the failure came after the first
			' WriteXml, the output file exists without the blank patch or the encoding change.
			If (GenerateLog = True) Then
				FileOpen(12, LogRuntime, OpenMode.Append, OpenAccess.ReadWrite)
				PrintLine(12, "Create_DataSet")
				PrintLine(12, Now)
				PrintLine(12, ex.Message)
				FileClose(12)
			End If
		Finally
			' The reader of the third read is closed only here. This also closes any reader left
			' open by an error.
			If Not Xml_Read Is Nothing Then
				Xml_Read.Close()
			End If
		End Try

	End Sub

	Private Function ToColumnValue(ByVal Column As DataColumn, ByVal Value As String) As Object
		If Value Is Nothing OrElse Not IsNumeric(Value) Then Return Value
		If Column.DataType Is GetType(System.Int64) Then Return CLng(Value)
		If Column.DataType Is GetType(System.Double) Then Return CDbl(Value)
		Return Value
	End Function
End Module

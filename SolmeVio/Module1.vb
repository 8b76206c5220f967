Imports System
Imports System.Runtime.InteropServices
Imports System.IO.File
Imports System.IO.Directory
Imports System.Diagnostics.Process
Imports System.Security.Cryptography
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Xml
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports IO = System.IO

Partial Module Module1

    ''' <summary>
    ''' New String(1, 1) {} gives bounds 0 to 1 in each dimension, so this is a 2 by 2 array of four
    ''' elements, each starting as Nothing until assigned.
    ''' </summary>
    Public Pro(,) As String = New String(1, 1) {}
    ''' <summary>
    ''' Dim at module level makes this private to the module, unlike the Public fields around it,
    ''' and it starts as an initialised string rather than Nothing.
    ''' </summary>
    Dim fSelectSet As String = ""

    Private VarSTX As SelSt
    ''' <summary>
    ''' Declared without bounds, so the array is Nothing until ReDim gives it a size; code must
    ''' check for Nothing or size it before indexing.
    ''' </summary>
    Public ST() As SelSt
    Public VarST As SelSt
    Public RootDirectory As String
    Public ListOfValues() As String
    Public XML_ListOfValues As String
    Public Prog_folder As String 'folder where the programme files (FSFdisp.exe and FSConsole.exe) are located
    Public filex As String  'name of the file to use as input (i.e. YRCW_short.csv) whithout extension in case a CSV file
    Public XMLFileOutput As String         'Filaname where to save the XML schema of the deduced file
    Public CSVFileOutput As String
    Public XSLTExist As Boolean
    Public DTDFileOutput As String         'Filaname where to save the DTD schema of the deduced file
    Public FSOutput As String
    Public filetype As String 'input file type (csv,xml, sql,fw,txt)
    ''' <summary>
    ''' The name given here becomes the root element when this DataSet is written to or read from
    ''' XML.
    ''' </summary>
    Private ds As New DataSet("FS_ListOfValues")
    Private fExtend As Boolean 'da nome di questo progetto
    Private fInput_File As Boolean
    Private fSave_As As Boolean
    ''' <summary>
    ''' No name is given, so this DataSet keeps the default DataSetName of NewDataSet, which becomes
    ''' its XML root element.
    ''' </summary>
    Private ds_temp As New DataSet()
    ''' <summary>
    ''' The name Settings_XML becomes this DataSet's XML root element.
    ''' </summary>
    Private ds_set As New DataSet("Settings_XML")
    Private set_exist As Boolean
    Private MStr As String
    Private ValidCopy As Boolean
    Private TrialCopy As Boolean
    Private DateVar As String 'Date Variable (in the same format of the settings file)
    Private LogFile As String 'Filename (+Path) of the temporary log file
    Private LogFileBatch As String 'Filename (+Path) of the temporary log file
    Private LogTemp As String 'Temporary Test Variable
    Private RndVal As Integer 'random value for the postfix of the file name
    Private FileExtend As String
    Private Out_File As String 'File with path (generated file)
    Private Save_File As String 'Filename where to Save

    ''' <summary>
    ''' These private _Fin names are separate from the public output names above, so setting one
    ''' does not change the other.
    ''' </summary>
    Private DTDFileOutput_Fin As String         'Filaname where to save the DTD schema of the deduced file
    Private CSVFileOutput_Fin As String
    Private XMLFileOutput_Fin As String         'Filaname where to save the XML schema of the deduced file
    Private DataSetOutput_Fin As String         'Filaname where to save the Dataset of the deduced file
    Private PdfOutput_Fin As String

    ' For Log file
    Private Log_output_type As String
    ''' <summary>
    ''' These log fields start as Nothing, not empty strings, until something assigns them.
    ''' </summary>
    Private Log_input_file As String
    Private Log_settings_file As String
    Private Log_setting_used As String
    Private Log_output_folder As String
    Private Log_output_file As String
    ' end of  For Log file

    Public STV() As SelSt

    Public HTMLFileOutput As String
    Public CSV_XMLBrowser As Boolean
    Public CSV_HTMLBrowser As Boolean
    Public DelimFile As Boolean

    Public CsvFile As String

    Public ExcelFileOutput As String         'Filaname where to save the Dataset of the deduced file


    ''' <summary>
    ''' Each of these four arrays starts with one element at index 0, so anything beyond index 0
    ''' needs a ReDim Preserve first; the strings start as Nothing and the DSize element starts at
    ''' 0.
    ''' </summary>
    Public DLbl(0) As String
    Public DDet(0) As String
    Public DAlign(0) As String
    Public DSize(0) As Integer

    Public LogRuntimeMain As String
    Public LogRuntime As String
    Public runshow As String
    Public runfile As String
    ''' <summary>
    ''' Like the other Boolean flags here, this starts as False until it is set.
    ''' </summary>
    Public GenerateLog As Boolean
    Public YearRepVar As Integer ''Variabile introdotta per l'anno report 2006


    Public FSI_Parameters As String
    Public DatasetFileOutput As String

    Public VersionFSI As String

End Module

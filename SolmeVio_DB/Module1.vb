Option Strict Off
Option Explicit On 
Imports System
Imports System.IO
Imports System.Data
Imports Microsoft.VisualBasic

Partial Module Module1

    ''' <summary>
    ''' Holds the module-wide state for the tool: report selections, file paths, export choices, log
    ''' details and data sets. It declares only fields and no methods. Because members of a VB
    ''' Module are shared, each field has one copy for the whole process, and any member of Module1
    ''' can read or change it.
    ''' </summary>
    Private VarSTX As SelSt    'used for reading input
    ''' <summary>
    ''' Declared without bounds, so ST, like STV and ListOfValues, is Nothing until it is ReDim'd;
    ''' reading an element first raises an exception.
    ''' </summary>
    Public ST() As SelSt  'The number of report shells in the settings file
    Public VarST As SelSt     'The variable used with ST array
    ''' <summary>
    ''' Bounds (1, 1) give indices 0 to 1 in both dimensions, so the array holds four strings.
    ''' </summary>
    Public Pro(1, 1) As String  'The programme output file and Programme
    Public RootDirectory As String
    ''' <summary>
    ''' Starts as an empty string, not Nothing, so string comparisons on it work before it is
    ''' assigned.
    ''' </summary>
    Private fSelectSet As String = ""
    Private fExtend As Boolean, fInput_File As Boolean, fSave_As As Boolean
    Public ListOfValues() As String
    Public XML_ListOfValues As String
    Private MStr As String
    Private ValidCopy As Boolean, TrialCopy As Boolean
    Private DateVar As String
    Private LogFile As String, LogFileBatch As String, LogTemp As String
    Private RndVal As Integer
    Private FileExtend As String
    Public Prog_folder As String
    Private Out_File As String, Save_File As String
    Private Connect_Code As String
    Public filex As String
    Public XMLFileOutput As String
    Public CSVFileOutput As String
    Public XSLTExist As Boolean
    Public DTDFileOutput As String
    Private DTDFileOutput_Fin As String
    Private CSVFileOutput_Fin As String
    Private XMLFileOutput_Fin As String
    Private DataSetOutput_Fin As String
    Public FSOutput As String
    Public filetype As String
    Private Log_output_type As String
    Private Log_input_file As String
    Private Log_settings_file As String
    Private Log_setting_used As String
    Private Log_output_folder As String
    Private Log_output_file As String
    ''' <summary>
    ''' The three DataSets are built when the module is initialized. ds and ds_set get the
    ''' DataSetName values shown, while ds_temp keeps the default name.
    ''' </summary>
    Private ds As New DataSet("FS_ListOfValues")
    Private ds_temp As New DataSet()
    Private ds_set As New DataSet("Settings_XML")
    Public STV() As SelSt
    Public HTMLFileOutput As String
    Public CSV_XMLBrowser As Boolean    'If selected  it is true
    Public CSV_HTMLBrowser As Boolean   'If selected it is true
    Public DelimFile As Boolean
    Public CsvFile As String
    Public ExcelFileOutput As String
    Public LogRuntimeMain As String
    Public LogRuntime As String
    Public subreport_str As String
    Public save_doc As String
    Public setting_val As String
    Private set_exist As Boolean
    Public GenerateLog As Boolean
    Public YearRepVar As Integer
    Public FSI_Parameters As String
    Public VersionFSI As String
    Public DatasetFieldsTypes As String
    Public outDtXMLvar As String
    ''' <summary>
    ''' Each array has upper bound 0, so it starts with one element at index 0. Growing one without
    ''' losing its contents needs ReDim Preserve.
    ''' </summary>
    Public DLbl(0) As String, DDet(0) As String, DAlign(0) As String, DSize(0) As Integer
End Module

Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient


''' <summary>
''' Holds shared program state as module fields with no methods of its own: datasets, output path
''' strings, flags and column layout arrays. Fields without an initializer start as Nothing, False
''' or 0, so the path strings are Nothing rather than empty until something assigns them.
''' </summary>
Module Module1

    ''' <summary>
    ''' Bounds of 1 in each dimension give a 2 by 2 array of four strings, all Nothing at first.
    ''' </summary>
    Public Pro(,) As String = New String(1, 1) {}

    Private VarSTX As SelSt
    ''' <summary>
    ''' ST and STV are declared without a size, so they are Nothing and must be dimensioned before
    ''' any index is used.
    ''' </summary>
    Public ST() As SelSt
    Public VarST As SelSt

    Public RootDirectory As String
    Public ListOfValues() As String

    ''' <summary>
    ''' Starts as an empty string, unlike the other string fields.
    ''' </summary>
    Private fSelectSet As String = ""

    Private ds As New DataSet("FS_ListOfValues")

    Private ds_temp As New DataSet

    Private ds_set As New DataSet("Settings_XML")

    Public XML_ListOfValues As String

    Public Prog_folder As String

    Public filex As String

    Public XMLFileOutput As String

    Public CSVFileOutput As String

    Public XSLTExist As Boolean

    Public DTDFileOutput As String

    Public FSOutput As String

    Public filetype As String

    ''' <summary>
    ''' These four arrays each start with a single element at index 0, and keeping them the same
    ''' length lets one index reach the matching entry in all four.
    ''' </summary>
    Public DLbl(0) As String
    Public DDet(0) As String
    Public DAlign(0) As String
    Public DSize(0) As Integer

    Private fExtend As Boolean

    Private fInput_File As Boolean

    Private fSave_As As Boolean

    Private MStr As String

    Private ValidCopy As Boolean

    Private TrialCopy As Boolean

    Private DateVar As String

    Private LogFile As String

    Private LogFileBatch As String

    Private LogTemp As String

    Private RndVal As Integer

    Private FileExtend As String

    Private Out_File As String

    Private Save_File As String

    Private Connect_Code As String

    Private DTDFileOutput_Fin As String

    Private CSVFileOutput_Fin As String

    Private XMLFileOutput_Fin As String

    Private DataSetOutput_Fin As String

    Private Log_output_type As String

    Private Log_input_file As String

    Private Log_settings_file As String

    Private Log_setting_used As String

    Private Log_output_folder As String

    Private Log_output_file As String

    Public STV() As SelSt

    Public HTMLFileOutput As String

    Public CSV_XMLBrowser As Boolean

    Public CSV_HTMLBrowser As Boolean

    Public DelimFile As Boolean

    Public CsvFile As String

    Public ExcelFileOutput As String

    Public LogRuntimeMain As String

    Public LogRuntime As String

    Private set_exist As Boolean

    Public GenerateLog As Boolean

    Public YearRepVar As Integer

    Public FSI_Parameters As String

End Module

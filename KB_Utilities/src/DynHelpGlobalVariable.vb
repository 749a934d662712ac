''' <summary>
''' What a dynamic-help import gathers from the package's master file (CContentHandlerImpl) and
''' hands on to CDynAddHelp: the package folder, the device's names and the listed files, one row
''' per file with its name (1), full name (2) and location (3).
''' </summary>
Public Module DynHelpGlobalVariable
    Public gstrPath As String
    Public gstrMasterNode As String
    Public gstrMasterVendor As String
    Public gstrMasterModel As String
    Public gstrMasterDevice As String
    Public gstrMasterRelease As String
    Public gstrMasterRevision As String
    Public gstrTemp As String
    Public gintNumberOfFiles As Integer
    Public gstrFiles(100, 3) As String
End Module

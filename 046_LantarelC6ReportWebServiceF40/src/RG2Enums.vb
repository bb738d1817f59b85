Imports System
Imports System.Runtime.CompilerServices
Imports System.Security.Permissions
Imports System.Web
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports Lantarel.C6.DBIL.F40
Imports Lantarel.XmlUtilities.DotNet4


Public Class RG2Enums
    Public Enum RptExportFormatEnum
        ExportFormat_PDF = 1
        ExportFormat_CSV = 2
        ExportFormat_MSExcelXlsV8 = 3 'Excel version 97 until 2007
        ExportFormat_PadepText = 4 'May be used for attLetters for Utilities vendor
        ExportFormat_XDP = 9 'Adobe Xml Data Package
        ExportFormat_MSWord = 10
        ExportFormat_OtherFormat = 11
        ExportFormat_CSV_FullHeading = 12
        'Export format for re-export of EAD. 
        ExportFormat_EAD_XML = 13
        ExportFormat_EAD_CSV = 14
        ExportFormat_EAD_Text = 15
        ExportFormat_MSExcelXlsx = 16
        ExportFormat_CSV_NoHeaderFooter = 17
        ExportFormat_MSWordDocx = 18
    End Enum
End Class

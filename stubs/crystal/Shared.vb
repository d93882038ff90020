' A report renderer, not rebuilt: a plain managed stand-in with the called types and members only,
' so the report jobs run. This file: CrystalDecisions.Shared (export options, logon info).
Namespace CrystalDecisions.Shared

    Public Enum ExportFormatType
        NoFormat = 0
        CrystalReport = 1
        RichText = 2
        WordForWindows = 3
        Excel = 4
        PortableDocFormat = 5
        HTML32 = 6
        HTML40 = 7
        ExcelRecord = 8
        CharacterSeparatedValues = 9
    End Enum

    Public Enum ExportDestinationType
        NoDestination = 0
        DiskFile = 1
    End Enum

    Public Enum CsvExportSectionsOption
        ExportAll = 0
        ExportIsolatedSectionsOnly = 1
        DoNotExport = 2
    End Enum

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class

    Public Class ExcelFormatOptions
    End Class

    Public Class PdfFormatOptions
    End Class

    Public Class PdfRtfWordFormatOptions
    End Class

    Public Class ExportOptions
        Public Property ExportDestinationOptions As Object
        Public Property ExportDestinationType As ExportDestinationType
        Public Property ExportFormatType As ExportFormatType
        Public Property FormatOptions As Object

        Public Shared Function CreateDiskFileDestinationOptions() As DiskFileDestinationOptions
            Return New DiskFileDestinationOptions()
        End Function

        Public Shared Function CreatePdfFormatOptions() As PdfFormatOptions
            Return New PdfFormatOptions()
        End Function

        Public Shared Function CreateExcelFormatOptions() As ExcelFormatOptions
            Return New ExcelFormatOptions()
        End Function

        Public Shared Function CreatePdfRtfWordFormatOptions() As PdfRtfWordFormatOptions
            Return New PdfRtfWordFormatOptions()
        End Function
    End Class

    ' Made by the report viewer page before it loads a report; nothing is read from them.
    Public Class ConnectionInfo
    End Class

    Public Class TableLogOnInfo
    End Class

    Public Class TableLogOnInfos
    End Class

End Namespace

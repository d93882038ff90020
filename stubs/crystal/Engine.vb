' A report renderer, not rebuilt: a plain managed stand-in with the called types and members only,
' so the report jobs run. This file: CrystalDecisions.CrystalReports.Engine.ReportDocument.
' Load takes an existing report file; Export/ExportToDisk write a plain text file that names the report,
' the export format, its selection formula, parameters, data rows (SetDataSource) and database
' connection when one is set (no layout is rendered); the viewer (CrystalDecisions.Web) shows the same as HTML.
Imports System.Data
Imports System.IO
Imports System.Text
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Implements IDisposable

        Private m_fileName As String = ""
        Private m_loaded As Boolean
        Private m_clientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ReportClientDocument
        Private m_data As DataTable
        Private ReadOnly m_parameters As New Specialized.OrderedDictionary(StringComparer.OrdinalIgnoreCase)

        Public Property RecordSelectionFormula As String = ""

        ''' <summary>Loads a report file; an empty or missing path fails as the engine does.</summary>
        Public Sub Load(ByVal filename As String)
            If String.IsNullOrEmpty(filename) Then
                Throw New IOException("Load report failed: no report file was given.")
            End If
            If Not File.Exists(filename) Then
                ' A missing file raises IOException here, while the real engine raises its
                ' LoadSaveReportException, so code that catches only that type does not see this
                ' failure.
                Throw New IOException("Load report failed: invalid report file path " & filename & ".")
            End If
            m_fileName = filename
            m_loaded = True
            m_clientDoc = New CrystalDecisions.ReportAppServer.ClientDoc.ReportClientDocument()
        End Sub

        Public ReadOnly Property FileName As String
            Get
                Return m_fileName
            End Get
        End Property

        Public ReadOnly Property FilePath As String
            Get
                Return m_fileName
            End Get
        End Property

        Public ReadOnly Property IsLoaded As Boolean
            Get
                Return m_loaded
            End Get
        End Property

        ''' <summary>The document itself while it is loaded, Nothing once closed or never loaded.</summary>
        Public ReadOnly Property ReportSource As Object
            Get
                Return If(m_loaded, Me, Nothing)
            End Get
        End Property

        Public ReadOnly Property ReportClientDocument As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
            Get
                If m_clientDoc Is Nothing Then Throw New InvalidOperationException("The report is not loaded.")
                Return m_clientDoc
            End Get
        End Property

        Public Sub SetParameterValue(ByVal name As String, ByVal value As Object)
            ' Any name is kept and a repeated name replaces its value, while the real document
            ' rejects a parameter name that the report does not define.
            m_parameters(name) = value
        End Sub

        ''' <summary>The report's data: a DataTable, or the first table of a DataSet.</summary>
        Public Sub SetDataSource(ByVal dataSource As Object)
            If TypeOf dataSource Is DataSet Then
                m_data = If(DirectCast(dataSource, DataSet).Tables.Count > 0, DirectCast(dataSource, DataSet).Tables(0), Nothing)
            Else
                ' Any other source, such as a list of objects or a data reader, leaves no data
                ' here, though the real document accepts such sources.
                m_data = TryCast(dataSource, DataTable)
            End If
        End Sub

        Public Sub ExportToDisk(ByVal formatType As ExportFormatType, ByVal fileName As String)
            WriteExport(formatType, fileName)
        End Sub

        Public Sub Export(ByVal options As ExportOptions)
            Dim disk = TryCast(options.ExportDestinationOptions, DiskFileDestinationOptions)
            If options.ExportDestinationType <> ExportDestinationType.DiskFile OrElse disk Is Nothing OrElse String.IsNullOrEmpty(disk.DiskFileName) Then
                Throw New InvalidOperationException("Export needs a disk file destination.")
            End If
            WriteExport(options.ExportFormatType, disk.DiskFileName)
        End Sub

        Private Sub WriteExport(ByVal formatType As ExportFormatType, ByVal fileName As String)
            If Not m_loaded Then Throw New InvalidOperationException("The report is not loaded.")
            File.WriteAllText(fileName, Describe(formatType.ToString()))
        End Sub

        ''' <summary>Lines naming the report, format, selection formula, parameters and connection.</summary>
        Public Function Describe(ByVal format As String) As String
            Dim sb As New StringBuilder()
            sb.AppendLine("Report: " & Path.GetFileName(m_fileName.Replace("\", "/")))
            sb.AppendLine("File: " & m_fileName)
            If format <> "" Then sb.AppendLine("Format: " & format)
            sb.AppendLine("Selection formula: " & RecordSelectionFormula)
            sb.AppendLine("Parameters:")
            For Each entry As DictionaryEntry In m_parameters
                sb.AppendLine("  " & CStr(entry.Key) & " = " & Convert.ToString(entry.Value))
            Next
            If m_data IsNot Nothing Then
                sb.AppendLine("Rows: " & m_data.Rows.Count)
                Dim names As New List(Of String)
                For Each column As DataColumn In m_data.Columns
                    names.Add(column.ColumnName)
                Next
                sb.AppendLine(String.Join(vbTab, names))
                For Each row As DataRow In m_data.Rows
                    sb.AppendLine(String.Join(vbTab, Array.ConvertAll(row.ItemArray, Function(v) Convert.ToString(v))))
                Next
            End If
            If m_clientDoc IsNot Nothing Then
                For Each info As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo In m_clientDoc.DatabaseController.Connections
                    Dim bag = TryCast(info.Attributes("QE_LogonProperties"), CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag)
                    If bag IsNot Nothing AndAlso Convert.ToString(bag("Data Source")) <> "" Then
                        sb.AppendLine("Connection: Data Source=" & Convert.ToString(bag("Data Source")) & "; Initial Catalog=" & Convert.ToString(bag("Initial Catalog")) & "; User=" & info.UserName)
                    End If
                Next
            End If
            Return sb.ToString()
        End Function

        Public ReadOnly Property ParameterValues As Specialized.OrderedDictionary
            Get
                Return m_parameters
            End Get
        End Property

        Public Sub Close()
            m_loaded = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_loaded = False
            m_clientDoc = Nothing
        End Sub
    End Class

End Namespace

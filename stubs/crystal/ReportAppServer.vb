' A report renderer, not rebuilt: a plain managed stand-in with the called types and members only,
' so the report jobs run. This file: CrystalDecisions.ReportAppServer, the in-process report
' document model the code edits (connections, parameter fields, report objects and their formats).
' A loaded report starts with one connection (its logon properties in "QE_LogonProperties"), no
' parameter or result fields and no report objects: no report definition is read.
Imports System.Collections

Namespace CrystalDecisions.ReportAppServer.DataDefModel

    Public Enum CrFieldValueTypeEnum
        crFieldValueTypeUnknownField = 0
        crFieldValueTypeInt8sField = 1
        crFieldValueTypeNumberField = 6
        crFieldValueTypeCurrencyField = 7
        crFieldValueTypeBooleanField = 8
        crFieldValueTypeDateField = 9
        crFieldValueTypeTimeField = 10
        crFieldValueTypeStringField = 11
        crFieldValueTypeDateTimeField = 15
    End Enum

    ''' <summary>Named values; Add sets a key (replacing any value it had), Item and ObjectValue read or set one.</summary>
    Public Class PropertyBag
        Implements IEnumerable
        Private ReadOnly m_values As New Specialized.OrderedDictionary(StringComparer.OrdinalIgnoreCase)

        Public Sub Add(ByVal key As String, ByVal value As Object)
            m_values(key) = value
        End Sub

        Public Sub Remove(ByVal key As String)
            m_values.Remove(key)
        End Sub

        Default Public Property Item(ByVal key As String) As Object
            Get
                Return m_values(key)
            End Get
            Set(ByVal value As Object)
                m_values(key) = value
            End Set
        End Property

        Public Property ObjectValue(ByVal key As String) As Object
            Get
                Return m_values(key)
            End Get
            Set(ByVal value As Object)
                m_values(key) = value
            End Set
        End Property

        Friend Function Copy() As PropertyBag
            Dim bag As New PropertyBag()
            For Each entry As DictionaryEntry In m_values
                If TypeOf entry.Value Is PropertyBag Then
                    bag.m_values(entry.Key) = DirectCast(entry.Value, PropertyBag).Copy()
                Else
                    bag.m_values(entry.Key) = entry.Value
                End If
            Next
            Return bag
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_values.GetEnumerator()
        End Function
    End Class

    Public Interface ISCRConnectionInfo
        Sub CopyTo(ByVal target As ConnectionInfo, ByVal copyKeys As Boolean)
    End Interface

    Public Class ConnectionInfo
        Implements ISCRConnectionInfo
        Public Property Attributes As New PropertyBag()
        Public Property UserName As String
        Public Property Password As String

        ''' <summary>Copies the attributes (a deep copy), user name and password into target.</summary>
        Public Sub CopyTo(ByVal target As ConnectionInfo, ByVal copyKeys As Boolean) Implements ISCRConnectionInfo.CopyTo
            ' copyKeys is ignored and every attribute is always copied, nested bags included, so
            ' later edits to the target's attributes do not reach this connection.
            target.Attributes = Attributes.Copy()
            target.UserName = UserName
            target.Password = Password
        End Sub
    End Class

    Public Interface ISCRConnectionInfos
        Property Item(ByVal index As Integer) As ConnectionInfo
    End Interface

    Public Class ConnectionInfos
        Implements ISCRConnectionInfos, IEnumerable
        Private ReadOnly m_items As New List(Of ConnectionInfo)

        Public ReadOnly Property Count As Integer
            Get
                Return m_items.Count
            End Get
        End Property

        Default Public Property Item(ByVal index As Integer) As ConnectionInfo Implements ISCRConnectionInfos.Item
            Get
                Return m_items(index)
            End Get
            Set(ByVal value As ConnectionInfo)
                m_items(index) = value
            End Set
        End Property

        Public Sub Add(ByVal info As ConnectionInfo)
            m_items.Add(info)
        End Sub

        Friend Function IndexOf(ByVal info As ConnectionInfo) As Integer
            Return m_items.IndexOf(info)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_items.GetEnumerator()
        End Function
    End Class

    Public Class Field
        Public Property Name As String
        Public Property Description As String
        ''' <summary>Parameter usage flags; 2 means not in use.</summary>
        Public Property Usage As Integer
    End Class

    Public Class Fields
        Implements IEnumerable
        Private ReadOnly m_items As New List(Of Field)

        Public ReadOnly Property Count As Integer
            Get
                Return m_items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Field
            Get
                Return m_items(index)
            End Get
        End Property

        Public Sub Add(ByVal field As Field)
            m_items.Add(field)
        End Sub

        Public Function FindIndexOf(ByVal field As Field) As Integer
            Return m_items.IndexOf(field)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_items.GetEnumerator()
        End Function
    End Class

    Public Class DataDefinition
        Public ReadOnly Property ParameterFields As New Fields()
        Public ReadOnly Property ResultFields As New Fields()
    End Class

End Namespace

Namespace CrystalDecisions.ReportAppServer.ReportDefModel

    Public Enum CrReportObjectKindEnum
        crReportObjectKindField = 1
        crReportObjectKindText = 2
        crReportObjectKindLine = 3
        crReportObjectKindBox = 4
        crReportObjectKindSubreport = 5
    End Enum

    Public Enum CrParagraphElementKindEnum
        crParagraphElementKindText = 0
        crParagraphElementKindField = 1
        crParagraphElementKindTab = 2
    End Enum

    Public Enum CrCurrencyPositionFormatEnum
        crCurrencyPositionFormatLeadingCurrencyInsideNegative = 0
        crCurrencyPositionFormatLeadingCurrencyOutsideNegative = 1
        crCurrencyPositionFormatTrailingCurrencyInsideNegative = 2
        crCurrencyPositionFormatTrailingCurrencyOutsideNegative = 3
    End Enum

    Public Enum CrCurrencySymbolTypeEnum
        crCurrencySymbolTypeNoSymbol = 0
        crCurrencySymbolTypeFixedSymbol = 1
        crCurrencySymbolTypeFloatingSymbol = 2
    End Enum

    Public Enum CrDayFormatEnum
        crDayFormatNumericDay = 0
        crDayFormatLeadingZeroNumericDay = 1
        crDayFormatNoDay = 2
    End Enum

    Public Enum CrYearFormatEnum
        crYearFormatShortYear = 0
        crYearFormatLongYear = 1
        crYearFormatNoYear = 2
    End Enum

    Public Enum CrMonthFormatEnum
        crMonthFormatNumericMonth = 0
        crMonthFormatLeadingZeroNumericMonth = 1
        crMonthFormatShortMonth = 2
        crMonthFormatLongMonth = 3
        crMonthFormatNoMonth = 4
    End Enum

    Public Enum CrDateOrderEnum
        crDateOrderYearMonthDay = 0
        crDateOrderDayMonthYear = 1
        crDateOrderMonthDayYear = 2
    End Enum

    Public Enum CrDateSystemDefaultTypeEnum
        crDateSystemDefaultTypeUseShortDate = 0
        crDateSystemDefaultTypeUseLongDate = 1
        crDateSystemDefaultTypeNotUsingDefaults = 2
    End Enum

    Public Enum CrDateTimeOrderEnum
        crDateTimeOrderDateThenTime = 0
        crDateTimeOrderTimeThenDate = 1
        crDateTimeOrderDateOnly = 2
        crDateTimeOrderTimeOnly = 3
    End Enum

    Public Class NumericFormat
        Public Property CurrencyPosition As CrCurrencyPositionFormatEnum
        Public Property CurrencySymbolFormat As CrCurrencySymbolTypeEnum
    End Class

    Public Class DateFormat
        Public Property DateFirstSeparator As String = "/"
        Public Property DateSecondSeparator As String = "/"
        Public Property DayFormat As CrDayFormatEnum
        Public Property YearFormat As CrYearFormatEnum
        Public Property MonthFormat As CrMonthFormatEnum
        Public Property DateOrder As CrDateOrderEnum
        Public Property SystemDefaultType As CrDateSystemDefaultTypeEnum
    End Class

    Public Class DateTimeFormat
        Public Property DateTimeOrder As CrDateTimeOrderEnum
    End Class

    Public Class FieldFormat
        Public ReadOnly Property NumericFormat As New NumericFormat()
        Public ReadOnly Property DateFormat As New DateFormat()
        Public ReadOnly Property DateTimeFormat As New DateTimeFormat()
    End Class

    Public Class ReportObject
        Public Property Name As String
        Public Property Kind As CrReportObjectKindEnum
    End Class

    Public Class ReportObjects
        Inherits List(Of ReportObject)
    End Class

    Public Class FieldObject
        Inherits ReportObject
        Public Property FieldValueType As CrystalDecisions.ReportAppServer.DataDefModel.CrFieldValueTypeEnum
        Public ReadOnly Property FieldFormat As New FieldFormat()
        Public Sub New()
            Kind = CrReportObjectKindEnum.crReportObjectKindField
        End Sub
    End Class

    Public Class ParagraphElement
        Public Property Kind As CrParagraphElementKindEnum
    End Class

    Public Class ParagraphFieldElement
        Inherits ParagraphElement
        Public ReadOnly Property FieldFormat As New FieldFormat()
        Public Sub New()
            Kind = CrParagraphElementKindEnum.crParagraphElementKindField
        End Sub
    End Class

    Public Class Paragraph
        Public ReadOnly Property ParagraphElements As New List(Of ParagraphElement)
    End Class

    Public Class Paragraphs
        Inherits List(Of Paragraph)
    End Class

    Public Class TextObject
        Inherits ReportObject
        Public ReadOnly Property Paragraphs As New Paragraphs()
        Public Sub New()
            Kind = CrReportObjectKindEnum.crReportObjectKindText
        End Sub
    End Class

    Public Class SubreportObject
        Inherits ReportObject
        Public Property SubreportName As String
        Public Sub New()
            Kind = CrReportObjectKindEnum.crReportObjectKindSubreport
        End Sub
    End Class

End Namespace

Namespace CrystalDecisions.ReportAppServer.Controllers

    Public Class ReportObjectController
        Private ReadOnly m_objects As New CrystalDecisions.ReportAppServer.ReportDefModel.ReportObjects()

        Public Function GetAllReportObjects() As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObjects
            Dim all As New CrystalDecisions.ReportAppServer.ReportDefModel.ReportObjects()
            all.AddRange(m_objects)
            Return all
        End Function

        ''' <summary>Puts newObject in the place of oldObject (or adds it when oldObject is not held).</summary>
        Public Sub Modify(ByVal oldObject As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObject, ByVal newObject As CrystalDecisions.ReportAppServer.ReportDefModel.ReportObject)
            Dim index As Integer = m_objects.IndexOf(oldObject)
            If index < 0 Then m_objects.Add(newObject) Else m_objects(index) = newObject
        End Sub
    End Class

    Public Class ReportDefController
        Public ReadOnly Property ReportObjectController As New ReportObjectController()
    End Class

    Public Class DataDefController
        Public ReadOnly Property DataDefinition As New CrystalDecisions.ReportAppServer.DataDefModel.DataDefinition()
    End Class

    Public Class DatabaseController
        Private ReadOnly m_connections As New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos()

        Public Sub New()
            Dim info As New CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo()
            info.Attributes("QE_LogonProperties") = New CrystalDecisions.ReportAppServer.DataDefModel.PropertyBag()
            m_connections.Add(info)
        End Sub

        ''' <summary>The report's connections (the live list: edits to its items reach the report).</summary>
        Public Function GetConnectionInfos(ByVal filter As Object) As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos
            ' The filter argument is ignored, so every connection is returned.
            Return m_connections
        End Function

        ''' <summary>Replaces oldConnection with newConnection; the options are not used here.</summary>
        Public Sub ReplaceConnection(ByVal oldConnection As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo, ByVal newConnection As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfo, ByVal parameterFields As CrystalDecisions.ReportAppServer.DataDefModel.Fields, ByVal options As Integer)
            Dim index As Integer = m_connections.IndexOf(oldConnection)
            ' parameterFields is ignored as well, and oldConnection is found by reference, so it
            ' must be an item taken from this controller's list; otherwise newConnection is
            ' appended as an extra connection.
            If index >= 0 Then m_connections(index) = newConnection Else m_connections.Add(newConnection)
        End Sub

        Friend ReadOnly Property Connections As CrystalDecisions.ReportAppServer.DataDefModel.ConnectionInfos
            Get
                Return m_connections
            End Get
        End Property
    End Class

    Public Class SubreportClientDocument
        Public Property Name As String
        Public ReadOnly Property ReportDefController As New ReportDefController()
    End Class

    Public Class SubreportController
        Private ReadOnly m_subreports As New Dictionary(Of String, SubreportClientDocument)(StringComparer.OrdinalIgnoreCase)

        Public Function GetSubreport(ByVal name As String) As SubreportClientDocument
            Dim doc As SubreportClientDocument = Nothing
            ' Any name gives a subreport: an unknown name gets an empty one on first request, and
            ' the same object comes back after that, with names matched ignoring case, while the
            ' real controller fails for a name that the report does not contain.
            If Not m_subreports.TryGetValue(name, doc) Then
                doc = New SubreportClientDocument With {.Name = name}
                m_subreports(name) = doc
            End If
            Return doc
        End Function
    End Class

End Namespace

Namespace CrystalDecisions.ReportAppServer.ClientDoc

    Public Interface ISCDReportClientDocument
        ReadOnly Property DatabaseController As CrystalDecisions.ReportAppServer.Controllers.DatabaseController
        ReadOnly Property DataDefController As CrystalDecisions.ReportAppServer.Controllers.DataDefController
        ReadOnly Property ReportDefController As CrystalDecisions.ReportAppServer.Controllers.ReportDefController
        ReadOnly Property SubreportController As CrystalDecisions.ReportAppServer.Controllers.SubreportController
    End Interface

    Public Class ReportClientDocument
        Implements ISCDReportClientDocument

        Public ReadOnly Property DatabaseController As New CrystalDecisions.ReportAppServer.Controllers.DatabaseController() Implements ISCDReportClientDocument.DatabaseController
        Public ReadOnly Property DataDefController As New CrystalDecisions.ReportAppServer.Controllers.DataDefController() Implements ISCDReportClientDocument.DataDefController
        Public ReadOnly Property ReportDefController As New CrystalDecisions.ReportAppServer.Controllers.ReportDefController() Implements ISCDReportClientDocument.ReportDefController
        Public ReadOnly Property SubreportController As New CrystalDecisions.ReportAppServer.Controllers.SubreportController() Implements ISCDReportClientDocument.SubreportController
    End Class

End Namespace

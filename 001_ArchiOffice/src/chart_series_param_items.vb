' Pairs a stored field value with its display text, plus a client id. The three properties only
' store and return their fields, so both strings start as Nothing.
Option Strict Off


Public Class Chart_Series_Param_items

    Public Property ol_client_idValue() As Integer
        Get
            Return ol_client_id
        End Get
        Set(ByVal value As Integer)
            ol_client_id = value
        End Set
    End Property
    Private ol_client_id As Integer

    Public Property field_valueValue() As String
        Get
            Return field_value
        End Get
        Set(ByVal value As String)
            field_value = value
        End Set
    End Property
    Private field_value As String

    Public Property field_value_displayValue() As String
        Get
            Return field_value_display
        End Get
        Set(ByVal value As String)
            field_value_display = value
        End Set
    End Property
    Private field_value_display As String

End Class

' Lets a host page ask the inner upload control whether a file was posted and what its name is,
' and set an upload location.
Partial Class FileUploader
    Inherits System.Web.UI.UserControl

    Private _uploadLocation As String

    Public ReadOnly Property hasFile As Boolean
        Get
            Return gcFileUpload.HasFile
        End Get
    End Property

    Public ReadOnly Property fileName As String
        Get
            Try
                Return gcFileUpload.FileName
            Catch ex As Exception
                ' Any failure while reading the name yields an empty string instead of an error.
                Return String.Empty
            End Try

        End Get

    End Property

    Public WriteOnly Property uploadLocation As String
        Set(value As String)
            _uploadLocation = value
        End Set
    End Property
End Class

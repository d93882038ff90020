' Moves data between ADO.NET rows and objects by reflection and runs queries into DataTables.
' gf_FillObjectProperties copies row columns into same-named properties. gf_InitilizeUpdateCommand
' builds a parameterized UPDATE from listed properties, calling gf_SetPrmSQlTypeAndValue for each
' to pick the SQL type and turn nulls into DBNull. The gf_GetDataTable overloads fill a table over
' the SQLNative connection string with a session-based timeout, and gf_SetSessionListID stores a
' quoted list of key values in the session.
Imports Microsoft.VisualBasic
Imports AO
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Data
Imports System.Reflection
Imports System.Text

Public Class TypeHelper
    Public Shared Sub gf_FillObjectProperties(ByRef _Objtype As Object, _datarow As DataRow)
        ' With On Error Resume Next, a property whose SetValue fails, for example on a type
        ' mismatch, is skipped and the loop goes on with the next column.
        On Error Resume Next

        Dim ObjUserType = _Objtype.GetType
        Dim objuserMember() = ObjUserType.GetProperties

        For Each Column As DataColumn In _datarow.Table.Columns
            Dim _objpropertyname As String
            ' DBNull columns are skipped, so the matching property keeps the value it already had.
            ' Column names must match property names exactly, because GetProperty is called
            ' without binding flags.
            If _datarow.Item(Column) Is System.DBNull.Value Then
                Continue For
            Else
                _objpropertyname = Column.ColumnName
                Dim ObjectProperty = ObjUserType.GetProperty(_objpropertyname)
                If ObjectProperty Is Nothing Then
                Else
                    ObjectProperty.SetValue(_Objtype, _datarow.Item(Column), Nothing)
                End If
            End If

        Next
    End Sub
    Public Shared Sub gf_SetPrmSQlTypeAndValue(
                                      ByVal classObject As Object,
                                      ByVal ObjectProperty As Reflection.PropertyInfo,
                                      ByRef prmsqltype As SqlDbType,
                                     ByRef _prmvalue As Object
                                      )
        Dim datarowvalue As Object
        ' The checks use FullName.Contains, so Nullable(Of Integer) or Nullable(Of Guid), whose
        ' full names embed System.Int32 or System.Guid, map like the plain types. Any other type
        ' leaves prmsqltype as passed in.
        If ObjectProperty.PropertyType.FullName.Contains("System.Int32") Then

            prmsqltype = SqlDbType.Int
            datarowvalue = ObjectProperty.GetValue(classObject, Nothing)

        ElseIf ObjectProperty.PropertyType.FullName.Contains("System.Guid") Then
            prmsqltype = SqlDbType.UniqueIdentifier
        ElseIf ObjectProperty.PropertyType.FullName.Contains("System.DateTime") Then
            prmsqltype = SqlDbType.DateTime
        ElseIf ObjectProperty.PropertyType.FullName.Contains("System.Double") Then
            prmsqltype = SqlDbType.Decimal
        ElseIf ObjectProperty.PropertyType.FullName.Contains("System.String") Then
            prmsqltype = SqlDbType.NVarChar
        End If
        datarowvalue = ObjectProperty.GetValue(classObject, Nothing)
        ' Strings that are Nothing or empty are sent as DBNull. When prmsqltype is still Variant,
        ' _prmvalue keeps the value the caller set.
        If prmsqltype = SqlDbType.NVarChar Then
            If datarowvalue IsNot Nothing AndAlso Not String.IsNullOrEmpty(datarowvalue.ToString) Then
                _prmvalue = datarowvalue
            Else
                _prmvalue = DBNull.Value
            End If
        ElseIf prmsqltype <> SqlDbType.Variant Then
            If datarowvalue Is Nothing Then
                _prmvalue = DBNull.Value

            Else
                _prmvalue = datarowvalue
            End If

        End If
    End Sub
    Public Shared Sub gf_InitilizeUpdateCommand(ByRef _cmd As SqlClient.SqlCommand, tablename As String, Fields As String, updatebycolumn As String, classObject As Object)
        Dim _typ As Type = classObject.GetType
        Dim _fld = Fields.Split(",")
        Dim strBuilder As New StringBuilder("Update " & tablename & " set ")
        Dim Prmsqltyp As SqlDbType = SqlDbType.Variant
        Dim prmvalue As Object = DBNull.Value
        Dim _prm As New SqlClient.SqlParameter
        ' Fields is a comma list; names with no matching property are left out of both the SET
        ' list and the parameters.
        For Each Col As String In _fld
            Dim _objPropertyInfo = _typ.GetProperty(Col.Trim)
            If Not _objPropertyInfo Is Nothing Then
                strBuilder.Append(Col.Trim & "=@" & Col.Trim & " ,")
                Prmsqltyp = SqlDbType.Variant
                prmvalue = If(_objPropertyInfo.GetValue(classObject, Nothing), DBNull.Value)
                gf_SetPrmSQlTypeAndValue(classObject, _objPropertyInfo, Prmsqltyp, prmvalue)
                _prm = New SqlClient.SqlParameter
                _prm.SqlDbType = Prmsqltyp
                _prm.ParameterName = "@" & Col.Trim
                _prm.Value = prmvalue
                _cmd.Parameters.Add(_prm)
            End If
        Next
        ' This replaces the trailing comma with a space. For tablename Users, Fields "Name, Age"
        ' and updatebycolumn Id, the text becomes Update Users set Name=@Name ,Age=@Age where
        ' Id=@Id. The @Id parameter is added here only when Id is also in Fields; otherwise the
        ' caller must add it to _cmd.
        strBuilder.Replace(",", " ", strBuilder.Length - 1, 1)
        strBuilder.Append(" where " & updatebycolumn & "=@" & updatebycolumn)
        _cmd.CommandText = strBuilder.ToString
    End Sub
    ''' <summary>
    ''' With the trail, "Hello World" cut at 8 becomes "Hello ..." (9 characters, so one longer than
    ''' maxLength). A maxLength below 3 makes Substring throw.
    ''' </summary>
    Public Shared Function TruncateString(strText As Object, maxLength As Integer, Optional appendtrail As Boolean = True) As String
        If IsDBNull(strText) OrElse strText Is Nothing Then
            Return ""
        ElseIf String.IsNullOrEmpty(strText) Then
            Return strText.ToString
        ElseIf strText.ToString.Length > maxLength AndAlso appendtrail Then
            Return strText.ToString.Substring(0, maxLength - 3) & " ..."
        ElseIf strText.ToString.Length > maxLength AndAlso Not appendtrail Then
            Return strText.ToString.Substring(0, maxLength)
        Else
            ' Text no longer than maxLength is returned unchanged.
            Return strText
        End If

    End Function
    Public Shared Function gf_GetDataTable(sqlQuery As String) As DataTable
        Try


            Dim dt As New DataTable("DataTable")
            Dim nativeConnection As New SQLNative
            Dim da As New SqlDataAdapter(sqlQuery, nativeConnection.ConnectionString)
            ' The timeout in seconds comes from the AOCommandTimeOut session entry when present,
            ' else 30. Fill opens and closes the connection itself.
            da.SelectCommand.CommandTimeout = If(HttpContext.Current.Session("AOCommandTimeOut") IsNot Nothing, HttpContext.Current.Session("AOCommandTimeOut"), 30)
            da.Fill(dt)
            Return dt
        Catch ex As SqlException
            Throw ex

        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Public Shared Function gf_GetDataTable(sqlcommand As SqlCommand) As DataTable
        Try
            Dim dt As New DataTable("DataTable")
            Dim nativeConnection As New SQLNative
            ' Any connection already set on the command is replaced by a new one to the SQLNative
            ' connection string.
            sqlcommand.Connection = New SqlConnection(nativeConnection.ConnectionString)
            Dim da As New SqlDataAdapter(sqlcommand)
            da.SelectCommand.CommandTimeout = If(HttpContext.Current.Session("AOCommandTimeOut") IsNot Nothing, HttpContext.Current.Session("AOCommandTimeOut"), 30)
            da.Fill(dt)
            Return dt
        Catch ex As SqlException
            Throw ex

        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Public Shared Sub gf_SetSessionListID(ByRef dataSource As Object, ByVal PK As String, ByVal sessionName As String, Optional ByVal idSeperator As String = ",")
        Try
            Dim sourceTable As DataTable = Nothing

            If TypeOf dataSource Is DataTable Then
                sourceTable = dataSource
            ElseIf TypeOf dataSource Is DataView Then
                ' A DataView contributes its underlying Table, so every row of that table is used,
                ' not only the rows the view shows.
                sourceTable = CType(dataSource, DataView).Table
            End If

            ' No rows, or a dataSource that is neither a DataTable nor a DataView, stores the
            ' empty GUID string.
            If sourceTable Is Nothing OrElse sourceTable.Rows.Count = 0 Then
                HttpContext.Current.Session(sessionName) = Guid.Empty.ToString
            ElseIf sourceTable.Rows.Count > 0 Then
                ' Each PK value is read as a nullable Guid and wrapped in single quotes. With the
                ' default separator, two rows give 'id1','id2', and a null key gives ''. A PK
                ' column that is not a Guid throws, and the empty Catch leaves the session entry
                ' unchanged.
                Dim _listIDs As String = String.Join(idSeperator, sourceTable.AsEnumerable().[Select](Function(d) "'" + d.Field(Of Guid?)(PK).ToString + "'").ToArray())
                If Not String.IsNullOrEmpty(_listIDs) Then
                    HttpContext.Current.Session(sessionName) = _listIDs
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class

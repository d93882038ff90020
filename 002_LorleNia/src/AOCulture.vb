' Keeps one set of locale preferences per web session (date pattern, phone format, currency
' culture) and uses it to format and parse currency, percentages, decimals and dates for pages,
' and to remember and restore the tab or record a user last viewed in a module. Both the AOCulture
' instance and the CultureInfo built from its currency locale live in the ASP.NET session under
' keys that contain the session ID, so the Shared members still act per session. gf_GetAoCulture
' has to run before formatting, because on first use it calls gf_Reset to load the preference row
' and build the CultureInfo. The currency-symbol, separator and parse-to-decimal helpers read that
' CultureInfo without calling it, so they depend on an earlier call. ApplyFormat and RemoveFormat
' dispatch on the Format enum, gf_ApplyFormat and gf_RemoveFormat apply them to controls, and the
' page helpers copy separators and the date pattern into hidden fields for client script.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
''' <summary>
''' Instances come only from the private constructor through MyCulture, so each session holds
''' exactly one object under CultureID.
''' </summary>
Public Class AOCulture
#Region "Application Wide Properties"
    Private _dateformat As String
    ''' <summary>
    ''' The getter turns the stored preference into a .NET pattern. It compares without regard to
    ''' case, and Nothing becomes empty through the concatenation. "DD/MM/YYYY" gives "dd/MM/yyyy"
    ''' and any other value gives "MM/dd/yyyy", so callers never get an empty string. Upper-casing
    ''' the result yields exactly "DD/MM/YYYY" or "MM/DD/YYYY", which is what the date helpers below
    ''' compare against.
    ''' </summary>
    Public Property DateFormat As String
        Get
            If (_dateformat & "").ToUpper = "DD/MM/YYYY" Then
                Return "dd/MM/yyyy"
            Else
                Return "MM/dd/yyyy"
            End If
        End Get
        Set(value As String)
            _dateformat = value
        End Set
    End Property

    Public Property TimeFormat As String

    Private _phoneFormat As String
    ''' <summary>
    ''' While NoPhoneFormat is set the getter hides the stored pattern and returns an empty string,
    ''' but the pattern is kept.
    ''' </summary>
    Public Property PhoneFormat As String
        Get
            If NoPhoneFormat Then
                Return String.Empty
            End If
            Return _phoneFormat
        End Get
        Set(value As String)
            If _phoneFormat <> value Then
                _phoneFormat = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Loaded from the preference column phone_number_split_extension.
    ''' </summary>
    Public Property PhoneNumberExtensionSpliter As String

    Public Property NoPhoneFormat As Boolean
    ''' <summary>
    ''' Holds the currency locale name from the preferences. gf_Reset normalises it to hyphen form
    ''' (for example en-US), and that name builds the session CultureInfo.
    ''' </summary>
    Public Property Cultrue As String
    Public ReadOnly Property AOCultInfo As CultureInfo
        Get
            Return _aoCultureInfo
        End Get

    End Property
    ''' <summary>
    ''' Finds out where the culture puts its currency symbol by formatting a sample amount and
    ''' looking at the first character. en-US gives "$1,234.00", which starts with a non-digit, so
    ''' the result is Prefix. de-DE gives "1.234,00 €", which starts with a digit, so the result is
    ''' Postfix.
    ''' </summary>
    Public ReadOnly Property AOCultSymbPos As CurrPosition
        Get
            ' If the session CultureInfo is Nothing, ToString gets a null provider and falls back
            ' to the current thread culture.
            Dim value = 1234.ToString("c", _aoCultureInfo)
            If IsNumeric(value.ToCharArray()(0)) Then
                Return CurrPosition.Postfix
            Else
                Return CurrPosition.Prefix
            End If
        End Get
    End Property
#End Region
#Region "Static Members & Application Session Id"
    Public Enum CurrPosition
        Prefix
        Postfix
    End Enum
    ''' <summary>
    ''' Session key for the AOCulture object. It reads HttpContext.Current.Session, so it needs a
    ''' request that has session state.
    ''' </summary>
    Public Shared ReadOnly Property CultureID As String
        Get
            Return "AOCultrue" & System.Web.HttpContext.Current.Session.SessionID
        End Get

    End Property
    ''' <summary>
    ''' Separate session key for the CultureInfo, so that the object and the culture can be stored
    ''' and replaced independently.
    ''' </summary>
    Public Shared ReadOnly Property _AoCultureID As String
        Get
            Return "_AOCultrue" & System.Web.HttpContext.Current.Session.SessionID
        End Get

    End Property
#End Region
#Region "Application Wide Object--session variable--on  appication session has ended the the object is lost"
    Private Shared _MyCulture As AOCulture
    ''' <summary>
    ''' Creates an empty AOCulture in the session on first access and always returns the session's
    ''' copy. gf_Reset fills the returned object in place through this property.
    ''' </summary>
    Public Shared ReadOnly Property MyCulture As AOCulture
        Get

            If System.Web.HttpContext.Current.Session(CultureID) Is Nothing Then
                System.Web.HttpContext.Current.Session(CultureID) = New AOCulture
            End If
            Return CType(System.Web.HttpContext.Current.Session(CultureID), AOCulture)

        End Get

    End Property
    ''' <summary>
    ''' Shared in declaration, but its storage is the session entry, so each user sees the culture
    ''' built by their own gf_Reset. It is Nothing until gf_Reset has run in this session, or if the
    ''' entry holds something other than a CultureInfo.
    ''' </summary>
    Private Shared Property _aoCultureInfo As CultureInfo
        Get
            If System.Web.HttpContext.Current.Session(_AoCultureID) Is Nothing Then
                Return Nothing
            End If
            Return TryCast(System.Web.HttpContext.Current.Session(_AoCultureID), CultureInfo)

        End Get
        Set(value As CultureInfo)
            System.Web.HttpContext.Current.Session(_AoCultureID) = value
        End Set
    End Property
    ''' <summary>
    ''' Private, so code outside the class can only reach the per-session instance through MyCulture
    ''' or gf_GetAoCulture.
    ''' </summary>
    Private Sub New()
       
    End Sub
#End Region
#Region "Function"
    ''' <summary>
    ''' Preferences load only when the session has no AOCulture yet. Later calls return the cached
    ''' object, so changes to the stored preferences show up only after gf_Reset or in a new
    ''' session.
    ''' </summary>
    Public Shared Function gf_GetAoCulture() As AOCulture
        If System.Web.HttpContext.Current.Session(CultureID) Is Nothing Then
            ' gf_Reset creates the session object through MyCulture and fills it, so the
            ' assignment below stores that same instance again.
            gf_Reset()
            System.Web.HttpContext.Current.Session(CultureID) = MyCulture
        End If
        Return CType(System.Web.HttpContext.Current.Session(CultureID), AOCulture)
    End Function
    ''' <summary>
    ''' Copies the first preference row onto the session object, then builds the session
    ''' CultureInfo. With no table or no rows, the fields keep their previous values and only the
    ''' culture is rebuilt.
    ''' </summary>
    Public Shared Sub gf_Reset()
        _MyCulture = New AOCulture
        Dim dt As DataTable = pref_User_functions.gf_GetPreferenceLocaleDataTable()
        If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then
            MyCulture.PhoneFormat = dt.Rows(0)("phone_number_format").ToString
            MyCulture.Cultrue = dt.Rows(0)("currency_locale").ToString
            MyCulture.DateFormat = dt.Rows(0)("date_format").ToString
            MyCulture.TimeFormat = dt.Rows(0)("time_format").ToString
            MyCulture.PhoneNumberExtensionSpliter = dt.Rows(0)("phone_number_split_extension").ToString
            ' Only the value "1" switches phone formatting off. Nothing here sets the flag back to
            ' False, so on an existing session object a True from before remains.
            If dt.Rows(0)("flag_use_no_phone_format").ToString = "1" Then
                MyCulture.NoPhoneFormat = True
            End If

        End If

        ' Falls back to the server culture name only when Cultrue is Nothing. Underscores become
        ' hyphens, so "en_US" turns into "en-US", the form CultureInfo accepts.
        MyCulture.Cultrue = If(MyCulture.Cultrue, CultureInfo.CurrentCulture.Name).Replace("_", "-")
        ' The CultureInfo constructor throws for names it does not know, and nothing here catches
        ' that.
        _aoCultureInfo = New CultureInfo(MyCulture.Cultrue)

    End Sub
#End Region
#Region "CurrencyFormat"
    ''' <summary>
    ''' Formats an amount as currency in the session culture with pDecPlaces decimals. For example,
    ''' 1234.5 gives "$1,234.50" in en-US and "1.234,50 €" in de-DE. Nothing, non-numeric input and
    ''' any exception all give "0".
    ''' </summary>
    Public Shared Function gf_ApplyCurrencyFormat(ByVal value As Object, Optional ByVal pDecPlaces As Integer = 2) As String
        gf_GetAoCulture()
        Try
            If value Is Nothing OrElse Not IsNumeric(value.ToString()) Then
                Return "0"
            Else
                ' CDec makes a Decimal. Under late binding, the TryParse below turns it back into
                ' a string with the server culture and parses it again.
                value = CDec(value)
            End If
            Dim amount As Decimal
            If Decimal.TryParse(value, amount) Then
                ' The precision specifier is appended to the format letter, so the default 2 gives
                ' "c2".
                Return amount.ToString("c" & pDecPlaces, _aoCultureInfo)

            End If
            Return value
        Catch ex As Exception
            Return "0"
        End Try

    End Function
#End Region
#Region "Percentage Format"
    ''' <summary>
    ''' "P" multiplies by 100 before formatting, so 0.125 with two decimals shows 12.50 followed or
    ''' preceded by the culture's percent sign. Input that is already a whole percentage is scaled
    ''' again.
    ''' </summary>
    Public Shared Function gf_ApplyPercentageFormat(value As Object, Optional pDecPlaces As Integer = 2) As String
        gf_GetAoCulture()
        Try
            If value Is Nothing OrElse Not IsNumeric(value.ToString()) Then
                Return "0"
            Else
                value = CDec(value)
            End If
            Dim amount As Decimal
            If Decimal.TryParse(value, amount) Then
                Return amount.ToString("P" & pDecPlaces, _aoCultureInfo)
            End If
            Return value
        Catch ex As Exception
            Return "0"
        End Try

    End Function
#End Region
#Region "Decimal Format"
    ''' <summary>
    ''' "f" writes the culture's decimal separator without group separators. 1234.5 gives "1234.50"
    ''' in en-US and "1234,50" in de-DE.
    ''' </summary>
    Public Shared Function gf_ApplyDecimalFormat(value As Object, Optional ByVal pDecPlaces As Integer = 2) As String
        gf_GetAoCulture()
        Try
            If value Is Nothing OrElse Not IsNumeric(value.ToString()) Then
                Return "0"
            Else
                value = CDec(value)
            End If
            Dim amount As Decimal
            If Decimal.TryParse(value, amount) Then
                Return amount.ToString("f" & pDecPlaces, _aoCultureInfo)
            End If
            Return value
        Catch ex As Exception
            Return "0"
        End Try

    End Function
#End Region
#Region "currency symbol"
    ''' <summary>
    ''' return string
    ''' </summary>
    Public Shared Function gf_getCurrencySymbol() As String
        ' Reads the session CultureInfo directly, so gf_GetAoCulture must have run in this session
        ' first.
        Return _aoCultureInfo.NumberFormat.CurrencySymbol
    End Function
#Region "decimal separator"
    ''' <summary>
    ''' Returns the currency decimal separator, not the number one; the two can differ in some
    ''' cultures.
    ''' </summary>
    Public Shared Function gf_getDecimalSeparator() As String
        Return _aoCultureInfo.NumberFormat.CurrencyDecimalSeparator
    End Function
#End Region
#End Region
#Region "Culture Specific Convertions"
    ''' <summary>
    ''' This overload takes a string and parses it with the server culture. It reformats only when
    ''' the stored locale contains a hyphen; otherwise, or when parsing fails, it returns the input
    ''' unchanged. Decimal keeps its scale, so "1234.50" comes out as "1234,50" for de-DE.
    ''' </summary>
    Public Shared Function gf_ApplyDecimalFormat(value As String) As String
        gf_GetAoCulture()
        Dim valueDec As Decimal
        Dim iret As Boolean = Decimal.TryParse(value, valueDec)
        If iret Then
            If MyCulture.Cultrue <> "" AndAlso MyCulture.Cultrue.Contains("-") Then
                ' A provider with no format string uses the general format, so no group separators
                ' and no fixed number of decimals are applied.
                Return valueDec.ToString(_aoCultureInfo)
            End If

        End If
        Return value

    End Function
    ''' <summary>
    ''' Convert Values in AO Currency format to system decimal value
    ''' </summary>
    Public Shared Function gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(value As String) As Decimal
        ' Strips the user's currency symbol and separators, rewrites the number in the server
        ' culture, then parses it. de-DE "1.234,56 €" becomes "1.234,56", then "1234,56", then
        ' "1234.56" on an en-US server, which parses to 1234.56. Empty input and any parse failure
        ' give zero.
        If String.IsNullOrEmpty(value) Then
            Return Decimal.Zero
        End If
        Try
            ' Needs the session CultureInfo from an earlier gf_GetAoCulture call.
            value = value.Replace(_aoCultureInfo.NumberFormat.CurrencySymbol, "")
            value = value.Trim()
            ' The dots must go before a comma decimal is mapped onto the server separator, or the
            ' new decimal point would also be removed.
            If _aoCultureInfo.NumberFormat.CurrencyGroupSeparator = "." Then
                value = value.Replace(".", "")
            End If
            If _aoCultureInfo.NumberFormat.CurrencyDecimalSeparator = "," Then
                value = value.Replace(_aoCultureInfo.NumberFormat.CurrencyDecimalSeparator,
                                      CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator)
            End If
            ' This second pair covers cultures without "."/"," separators. en-US "$1,234.56" loses
            ' its commas and keeps its point here. For fr-FR, the comma was already mapped above
            ' and its space group separator is removed here.
            If Not _aoCultureInfo.NumberFormat.CurrencyGroupSeparator = "." Then
                value = value.Replace(_aoCultureInfo.NumberFormat.CurrencyGroupSeparator, "")
            End If
            If Not _aoCultureInfo.NumberFormat.CurrencyDecimalSeparator = "," Then
                value = value.Replace(_aoCultureInfo.NumberFormat.CurrencyDecimalSeparator,
                                      CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator)
            End If
            value = value.Trim()
            ' NumberStyles.Currency parses with the server culture, so the separators written
            ' above are the ones it expects.
            Return Decimal.Parse(value, NumberStyles.Currency)
        Catch ex As FormatException
            Return Decimal.Zero
        Catch ex As Exception
            Return Decimal.Zero
        End Try

    End Function
    ''' <summary>
    ''' First tries the user's culture, allowing only a decimal point and thousands separators. A
    ''' sign or a leftover symbol fails that attempt and falls through to removing the user's
    ''' group separators and mapping the decimal separator onto the server's.
    ''' Example: de-DE "1.234,5" parses to 1234.5 on the first attempt.
    ''' </summary>
    Public Shared Function gf_ConvertAODecToSysDecValue(value As String) As Decimal
        If String.IsNullOrEmpty(value) Then
            Return Decimal.Zero
        End If
        Try

            ' Like the currency converter, this needs the session CultureInfo from an earlier
            ' gf_GetAoCulture call.
            value = value.Replace(_aoCultureInfo.NumberFormat.CurrencySymbol, "")
            Dim lstyl As NumberStyles = NumberStyles.AllowDecimalPoint Or System.Globalization.NumberStyles.AllowThousands
            ' Decimal.Zero is passed ByRef as a constant, so VB hands TryParse a temporary copy.
            ' The parsed value is thrown away and Parse below computes the result again.
            If Decimal.TryParse(value, lstyl, _aoCultureInfo, Decimal.Zero) Then

                Return Decimal.Parse(value, lstyl, _aoCultureInfo)

            End If
            ' The fallback uses the Number separators, not the Currency ones, before parsing with
            ' the server culture.
            value = value.Replace(_aoCultureInfo.NumberFormat.NumberGroupSeparator, "")
            value = value.Replace(_aoCultureInfo.NumberFormat.NumberDecimalSeparator,
                                  CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            Return Decimal.Parse(value.Trim(), NumberStyles.Currency)
        Catch ex As FormatException
            Return Decimal.Zero

        Catch ex As Exception
            Return Decimal.Zero
        End Try

    End Function
#Region "Date Formating"
    ''' <summary>
    ''' Parses with the server culture and writes the date in the user's day/month order. Empty
    ''' input is returned as it is, and text that cannot be parsed is replaced by today's date.
    ''' </summary>
    Public Shared Function gf_ApplyDateFormat(value As String) As String
        gf_GetAoCulture()
        Try
            If String.IsNullOrEmpty(value) Then
                Return value
            End If
            Dim tmpDateTime As DateTime
            ' The fallback to Today means unparseable text still yields a valid-looking date, not
            ' an error or an empty string.
            If Not DateTime.TryParse(value, tmpDateTime) Then
                tmpDateTime = Today
            End If
            If Not String.IsNullOrEmpty(MyCulture.DateFormat) Then
                If MyCulture.DateFormat.ToUpper = "MM/DD/YYYY" Then
                    ' In a custom format, "/" stands for the server culture's date separator, so a
                    ' de-DE server writes dots. Replace turns them back into slashes, so the
                    ' output is always slash-separated.
                    Return String.Format("{0:MM/dd/yyyy}", tmpDateTime).Replace(CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator, "/")
                ElseIf MyCulture.DateFormat.ToUpper = "DD/MM/YYYY" Then
                    Return String.Format("{0:dd/MM/yyyy}", tmpDateTime).Replace(CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator, "/")
                End If

            End If
            Return String.Empty
        Catch ex As Exception
            Return String.Empty
        End Try


    End Function
    ''' <summary>
    ''' AODateLong builds a long form from the first three letters of the day name, the month name,
    ''' a two-digit day and the year. Right-to-left cultures get the year before the day. Every
    ''' other Format value uses the general en-US or en-GB pattern, which includes the time.
    ''' </summary>
    Public Shared Function gf_ApplyDateTimeFormat(value As Date, format As Format) As String
        gf_GetAoCulture()
        If (format = format.AODateLong) Then
            ' Cultures whose full day names are two characters or fewer cannot be cut to three, so
            ' they take the whole pattern with the full day name.
            If value.ToString("dddd", _aoCultureInfo).Length > 2 Then
                If _aoCultureInfo.TextInfo.IsRightToLeft Then
                    Return value.ToString("dddd", _aoCultureInfo).Substring(0, 3) & value.ToString(", MMMM yyyy,dd", _aoCultureInfo)
                Else
                    Return value.ToString("dddd", _aoCultureInfo).Substring(0, 3) & value.ToString(", MMMM dd,yyyy", _aoCultureInfo)
                End If

            Else
                Return value.ToString("dddd, MMMM dd,yyyy", _aoCultureInfo)
            End If
        Else
            ' Chooses en-US or en-GB only to get month-first or day-first order.
            ' ToShortDateString, with the server culture, is used only if DateFormat is neither.
            If Not String.IsNullOrEmpty(MyCulture.DateFormat) Then
                If MyCulture.DateFormat.ToUpper = "MM/DD/YYYY" Then
                    Return value.ToString(New CultureInfo("en-US"))
                End If
                If MyCulture.DateFormat.ToUpper = "DD/MM/YYYY" Then
                    Return value.ToString(New CultureInfo("en-GB"))
                End If
            End If
            Return value.ToShortDateString
        End If

    End Function

    ''' <summary>
    ''' Turns user-typed text into a Date, trying the user's order first and then looser parses.
    ''' Nothing, or input that fails every attempt, gives today's date through the catch.
    ''' </summary>
    Public Shared Function gf_ConvertToSystemDate(value As String) As Date
        gf_GetAoCulture()
        Try
            If value.Contains("/") Then
                Dim dt As String() = value.Split("/"c)
                ' Pads the first two parts, so "3/5/" plus a year becomes "03/05/" plus that year,
                ' and the exact two-digit patterns below can match. Only the first two parts are
                ' touched.
                dt(0) = If(dt(0).Length < 2, "0" & dt(0), dt(0))
                dt(1) = If(dt(1).Length < 2, "0" & dt(1), dt(1))
                value = String.Join("/", dt)
            End If
            If Not String.IsNullOrEmpty(MyCulture.DateFormat) Then
                If MyCulture.DateFormat.ToUpper = "MM/DD/YYYY" Then
                    Dim tmpDate As Date
                    ' For month-first users it tries the exact pattern with en-US, then en-GB,
                    ' then a loose parse with the server culture.
                    If Date.TryParseExact(value, "MM/dd/yyyy", CultureInfo.GetCultureInfo("en-US"),
                                 DateTimeStyles.None, tmpDate) Then
                        Return tmpDate
                    End If
                    If Date.TryParseExact(value, "MM/dd/yyyy", CultureInfo.GetCultureInfo("en-GB"),
                                 DateTimeStyles.None, tmpDate) Then
                        Return tmpDate
                    End If
                    If Date.TryParse(value, tmpDate) Then
                        Return tmpDate
                    End If

                ElseIf MyCulture.DateFormat.ToUpper = "DD/MM/YYYY" Then
                    Dim tmpDate As Date

                    ' For day-first users it uses the server culture. In an exact pattern the
                    ' slash matches that culture's own date separator. Month-first is tried as a
                    ' second guess, before a loose parse.
                    If Date.TryParseExact(value, "dd/MM/yyyy", CultureInfo.CurrentCulture, DateTimeStyles.None,
                                                              tmpDate) Then
                        Return tmpDate
                    End If
                    If Date.TryParseExact(value, "MM/dd/yyyy", CultureInfo.CurrentCulture, DateTimeStyles.None,
                                                              tmpDate) Then
                        Return tmpDate
                    End If
                    If Date.TryParse(value, tmpDate) Then
                        Return tmpDate
                    End If
                End If
            End If
            ' The last attempt reads the text as en-US. If this throws, the catch returns today.
            Return Date.Parse(value, CultureInfo.GetCultureInfo("en-US"))
        Catch ex As Exception
            Return Now.Date

        End Try
    End Function

#End Region
    ''' <summary>
    ''' Puts the user's currency symbol, separators and a formatted sample amount into hidden fields
    ''' inside the hidden panel, then adds the date pattern field. The currency fields are created
    ''' only when the panel is missing. If gf_AddDateFormatInfo created the panel first, the guarded
    ''' lookups find no currency fields and leave them unset.
    ''' </summary>
    Public Shared Sub gf_AddDateFormatAndCurrencyInfo(ByRef sender As Page)
        gf_GetAoCulture()
        If _aoCultureInfo Is Nothing Then Exit Sub
        ' The panel is added to the form, and the form is not a naming container, so both
        ' Page.FindControl and Form.FindControl reach it by ID.
        If sender.FindControl("crInfocontainer") Is Nothing Then
            lf_addCurrencyFields(sender)
        End If
        Dim crInfoPanel As Panel = sender.Form.FindControl("crInfocontainer")
        Dim objnumberFormat = _aoCultureInfo.NumberFormat
        If Not crInfoPanel.FindControl("CrSymbol") Is Nothing Then
            CType(crInfoPanel.FindControl("CrSymbol"), HiddenField).Value = objnumberFormat.CurrencySymbol
        End If
        ' The sample amount, for example "$12,345,600.57" in en-US, shows client code where the
        ' symbol goes, the grouping and the rounding to the culture's decimal places.
        Dim testValue As Decimal = 12345600.568D
        If Not crInfoPanel.FindControl("crTestValue") Is Nothing Then
            CType(crInfoPanel.FindControl("crTestValue"), HiddenField).Value = testValue.ToString("c", _aoCultureInfo)
        End If
        If Not crInfoPanel.FindControl("CrDecimalSeperator") Is Nothing Then
            CType(crInfoPanel.FindControl("CrDecimalSeperator"), HiddenField).Value = objnumberFormat.CurrencyDecimalSeparator
        End If
        If Not crInfoPanel.FindControl("CrGroupSeperator") Is Nothing Then
            CType(crInfoPanel.FindControl("CrGroupSeperator"), HiddenField).Value = objnumberFormat.CurrencyGroupSeparator
        End If
        lf_addAODateFields(sender)

    End Sub
    ''' <summary>
    ''' Writes the server culture's currency and number separators into hidden fields so client
    ''' script can convert back to server format. It does not call gf_GetAoCulture and exits when
    ''' the session culture has not been built yet.
    ''' </summary>
    Public Shared Sub gf_AddSystemCurrencyInfo(ByRef sender As Page)
        If _aoCultureInfo Is Nothing Then Exit Sub
        If sender.FindControl("sysInfocontainer") Is Nothing Then
            lf_addSysCurrencyFields(sender)
        End If
        Dim crInfoPanel As Panel = sender.Form.FindControl("sysInfocontainer")
        ' Uses the server thread culture, not the user's, which is the point of these fields.
        Dim objnumberFormat = CultureInfo.CurrentCulture.NumberFormat
        If Not crInfoPanel.FindControl("sysSymbol") Is Nothing Then
            CType(crInfoPanel.FindControl("sysSymbol"), HiddenField).Value = objnumberFormat.CurrencySymbol
        End If
        Dim testValue As Decimal = 12345600.568D
        If Not crInfoPanel.FindControl("sysTestValue") Is Nothing Then
            CType(crInfoPanel.FindControl("sysTestValue"), HiddenField).Value = 123456.256.ToString("c", CultureInfo.CurrentCulture)
        End If
        If Not crInfoPanel.FindControl("sysDecimalSeperator") Is Nothing Then
            CType(crInfoPanel.FindControl("sysDecimalSeperator"), HiddenField).Value = objnumberFormat.CurrencyDecimalSeparator
        End If
        If Not crInfoPanel.FindControl("sysGroupSeperator") Is Nothing Then
            CType(crInfoPanel.FindControl("sysGroupSeperator"), HiddenField).Value = objnumberFormat.CurrencyGroupSeparator
        End If
        If Not crInfoPanel.FindControl("NumDecimalSeperator") Is Nothing Then
            CType(crInfoPanel.FindControl("NumDecimalSeperator"), HiddenField).Value = objnumberFormat.NumberDecimalSeparator
        End If
        If Not crInfoPanel.FindControl("NumGroupSeperator") Is Nothing Then
            CType(crInfoPanel.FindControl("NumGroupSeperator"), HiddenField).Value = objnumberFormat.NumberGroupSeparator
        End If

    End Sub

    ''' <summary>
    ''' Adds four empty hidden fields that gf_AddDateFormatAndCurrencyInfo fills. Calling it again
    ''' on the same page would add controls with the same IDs.
    ''' </summary>
    Public Shared Sub lf_addCurrencyFields(ByRef sender As Page)
        Dim pan As Panel = lf_AddContainer(sender)
        Dim hiddenField As New HiddenField
        hiddenField.ID = "CrSymbol"
        pan.Controls.Add(hiddenField)
        hiddenField = New HiddenField
        hiddenField.ID = "CrDecimalSeperator"
        pan.Controls.Add(hiddenField)
        hiddenField = New HiddenField
        hiddenField.ID = "CrGroupSeperator"
        pan.Controls.Add(hiddenField)
        hiddenField = New HiddenField
        hiddenField.ID = "crTestValue"
        pan.Controls.Add(hiddenField)

    End Sub
    Public Shared Sub lf_addSysCurrencyFields(ByRef sender As Page)
        Dim pan As Panel = lf_AddContainer(sender)
        Dim hiddenField As New HiddenField
        hiddenField.ID = "sysSymbol"
        pan.Controls.Add(hiddenField)
        hiddenField = New HiddenField
        hiddenField.ID = "sysDecimalSeperator"
        pan.Controls.Add(hiddenField)
        hiddenField = New HiddenField
        hiddenField.ID = "sysGroupSeperator"
        pan.Controls.Add(hiddenField)
        hiddenField = New HiddenField
        hiddenField.ID = "sysTestValue"
        pan.Controls.Add(hiddenField)

    End Sub
    ''' <summary>
    ''' Creates or updates the AODateFormat field with "MM/DD/YYYY" or "DD/MM/YYYY", as produced by
    ''' the DateFormat getter.
    ''' </summary>
    Public Shared Sub lf_addAODateFields(ByRef sender As Page)
        Dim pan As Panel = lf_AddContainer(sender)
        If pan.FindControl("AODateFormat") IsNot Nothing Then
            CType(pan.FindControl("AODateFormat"), HiddenField).Value = MyCulture.DateFormat.ToUpper

        Else
            Dim hiddenField As New HiddenField
            hiddenField.ID = "AODateFormat"
            hiddenField.Value = MyCulture.DateFormat.ToUpper

            pan.Controls.Add(hiddenField)
        End If

    End Sub

    ''' <summary>
    ''' Returns the single hidden panel, creating it in the page's form on first call. It needs a
    ''' page with a server form.
    ''' </summary>
    Public Shared Function lf_AddContainer(ByRef sender As Page) As Panel
        If sender.FindControl("crInfocontainer") Is Nothing Then

            Dim pan As Panel = New Panel
            pan.ID = "crInfocontainer"
            ' display:none keeps the hidden fields' container out of the layout while they still
            ' post back and stay in the DOM for script.
            pan.Style.Add("display", "none")
            sender.Form.Controls.Add(pan)
            Return pan
        Else
            Return sender.FindControl("crInfocontainer")
        End If
    End Function

    ''' <summary>
    ''' Adds only the date-pattern field, not the currency fields, to the shared panel.
    ''' </summary>
    Public Shared Sub gf_AddDateFormatInfo(ByRef sender As Page)
        gf_GetAoCulture()
        If _aoCultureInfo Is Nothing Then Exit Sub
        If sender.FindControl("crInfocontainer") Is Nothing Then
            lf_AddContainer(sender)
        End If
        Dim crInfoPanel As Panel = sender.Form.FindControl("crInfocontainer")
        Dim objnumberFormat = _aoCultureInfo.NumberFormat

        lf_addAODateFields(sender)
    End Sub
    ''' <summary>
    ''' For the range selector, the AODateFormat field goes inside the user control itself instead
    ''' of the page panel, so each selector carries its own copy.
    ''' </summary>
    Public Shared Sub gf_AddDateFormatInfo(ByRef sender As DateTimeRangeSelector)
        gf_GetAoCulture()
        If Not _aoCultureInfo Is Nothing Then
            Dim objnumberFormat = _aoCultureInfo.NumberFormat
            If sender.FindControl("AODateFormat") Is Nothing Then
                Dim hiddenField As New HiddenField
                hiddenField.ID = "AODateFormat"
                hiddenField.Value = MyCulture.DateFormat.ToUpper

                sender.Controls.Add(hiddenField)
            Else
                CType(sender.FindControl("AODateFormat"), HiddenField).Value = MyCulture.DateFormat.ToUpper

            End If

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Formats each control's text in place by its exact runtime type name, so subclasses of
    ''' TextBox or Label do not match and are skipped.
    ''' </summary>
    Public Shared Sub gf_ApplyFormat(AOformat As Format, ByVal ParamArray _cntr() As Control)
        For Each ctl As Control In _cntr
            Select Case ctl.GetType.Name
                Case "TextBox"
                    If AOformat = Format.AODateLong Then
                        ' Before a long date replaces a text box's text, the raw value is copied
                        ' into the companion hidden field "<ID>_HdenValue" so the parseable form
                        ' can still be read later.
                        If Not CType(ctl, TextBox).Page.FindControl(ctl.ID & "_HdenValue") Is Nothing Then
                            CType(CType(ctl, TextBox).Page.FindControl(ctl.ID & "_HdenValue"), HiddenField).Value = CType(ctl, TextBox).Text

                        End If
                    End If
                    CType(ctl, TextBox).Text = ApplyFormat(CType(ctl, TextBox).Text, AOformat)
                Case "Label"
                    CType(ctl, Label).Text = ApplyFormat(CType(ctl, Label).Text, AOformat)
                Case "Hidden", "HiddenField"
                    CType(ctl, HiddenField).Value = ApplyFormat(CType(ctl, HiddenField).Value, AOformat)
                Case "datetimerangeselector_ascx"
                    ' The type name "datetimerangeselector_ascx" is how the compiled user control
                    ' appears. Its nullable dates are turned into strings with the server culture
                    ' before ApplyFormat gets them.
                    Dim _sender As DateTimeRangeSelector = ctl
                    If (_sender.ToDate.HasValue) Then

                        _sender.lf_SetTextBoxDate(DateTimeRangeSelector.DateType.ToDate, ApplyFormat(_sender.ToDate, AOformat))
                    End If
                    If (_sender.FromDate.HasValue) Then

                        _sender.lf_SetTextBoxDate(DateTimeRangeSelector.DateType.FromDate, ApplyFormat(_sender.FromDate, AOformat))
                    End If

            End Select

        Next

    End Sub
    ''' <summary>
    ''' Formats one string for the given Format and returns it without a declared type, so the
    ''' result is Object. Because enum aliases share values, Money or Amount land in the AOCurrency
    ''' case. Empty input, and values such as None or Percentage, come back unchanged.
    ''' </summary>
    Public Shared Function ApplyFormat(_value As String, _aoformat As Format)
        If Not String.IsNullOrEmpty(_value) Then
            Select Case _aoformat
                Case Format.AOCurrency
                    Dim value As Decimal
                    If Not Decimal.TryParse(_value, value) Then
                        value = gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(_value)
                    End If

                    ' A zero, including text that could not be parsed because the converter
                    ' returns zero on failure, is shown as the culture's formatted zero, for
                    ' example "$0.00".
                    If Decimal.Compare(value, Decimal.Zero) = 0 Then
                        Return gf_ApplyCurrencyFormat("0.00")
                    Else
                        _value = gf_ApplyCurrencyFormat(value)
                    End If

                Case Format.AODate
                    Dim value As Date
                    If Date.TryParse(_value, value) Then
                        ' Only text the server culture can parse is reformatted; anything else is
                        ' returned as typed.
                        _value = gf_ApplyDateFormat(_value)
                    Else
                        Return _value
                    End If
                Case Format.AODateTime, Format.AODateLong
                    Dim value As Date
                    If Date.TryParse(_value, value) Then
                        ' CType parses the string into a Date again with the server culture before
                        ' the date-time formatter runs.
                        _value = gf_ApplyDateTimeFormat(CType(_value, Date), _aoformat)
                    Else
                        Return _value
                    End If
                Case Format.Number2Decimal
                    ' CObj selects the Object overload, which writes two decimals without group
                    ' separators.
                    _value = gf_ApplyDecimalFormat(CObj(_value), 2)
            End Select
        End If
        Return _value
    End Function
    ''' <summary>
    ''' Reverses gf_ApplyFormat for text boxes, labels and hidden fields by exact type name. Range
    ''' selectors are not handled here.
    ''' </summary>
    Public Shared Sub gf_RemoveFormat(AOformat As Format, ByVal ParamArray _cntr() As Control)
        For Each ctl As Control In _cntr
            Select Case ctl.GetType.Name
                Case "TextBox"
                    CType(ctl, TextBox).Text = RemoveFormat(CType(ctl, TextBox).Text, AOformat)
                Case "Label"
                    CType(ctl, Label).Text = RemoveFormat(CType(ctl, Label).Text, AOformat)
                Case "Hidden"
                    CType(ctl, HiddenField).Value = RemoveFormat(CType(ctl, HiddenField).Value, AOformat)
                Case "HiddenField"
                    CType(ctl, HiddenField).Value = RemoveFormat(CType(ctl, HiddenField).Value, AOformat)
            End Select

        Next

    End Sub
    ''' <summary>
    ''' Returns a Decimal or a Date boxed as Object, which the caller's assignment turns back into
    ''' text in the server culture. AODateLong and Percentage have no case here, so those values
    ''' come back unchanged.
    ''' </summary>
    Public Shared Function RemoveFormat(_value As String, _aoformat As Format)
        If Not String.IsNullOrEmpty(_value) Then
            Select Case _aoformat
                ' Currency text comes back as a Decimal, and zero on any failure.
                Case Format.AOCurrency
                    Return gf_ConvertAOCurrencyFormatedValueToSystemDecimalValue(_value)

                Case Format.AODate
                    Return gf_ConvertToSystemDate(_value)
                Case Format.AODateTime
                    Return gf_ConvertToSystemDate(_value)
                Case Format.Number2Decimal
                    Return gf_ConvertAODecToSysDecValue(_value)
            End Select
        End If
        Return _value
    End Function

#Region "User Page View"
    ''' <summary>
    ''' Records the module's current tab and record ID for the user, but only when the user has
    ''' maintain-state enabled. It updates the existing row and inserts one when the update reports
    ''' zero rows. Any exception is swallowed, so a failure leaves the previous saved view in place.
    ''' </summary>
    Public Shared Sub gf_SaveUserPageView(ByRef sender As Page, sendermodule As Security.SecModules, tabName As String, Optional id As String = "")
        Try
            If Not gf_flag_maintain_state(sender) Then
                Return
            End If
            ' The module name is stored in upper case, matching the lookup in gf_SetUserPageView.
            If mdlData.gf_ExecuteQuery(CType(sender.Session("cnGlobal"), SqlConnection), "UPDATE user_Registry SET selected_tab='" & lf_SqlText(tabName) & "' ,selectedID='" & lf_SqlText(id) & "'  where user_id='" & sender.Session("gs_user_id") & "' and module_name='" & sendermodule.ToString.ToUpper & "'") = 0 Then
                mdlData.gf_ExecuteQuery(CType(sender.Session("cnGlobal"), SqlConnection), "INSERT INTO  user_Registry (user_id,module_name, selected_tab,selectedID) VALUES('" & sender.Session("gs_user_id") & "' ,'" & sendermodule.ToString.ToUpper & "','" & lf_SqlText(tabName) & "','" & lf_SqlText(id) & "')")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Nothing becomes empty, and each single quote is doubled, so "it's" becomes "it''s" inside
    ''' the quoted value.
    ''' </summary>
    Private Shared Function lf_SqlText(value As String) As String
        Return If(value, String.Empty).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Restores the saved view by transferring to the module's detail URL for the first saved row.
    ''' Every URL carries PVR=1, so on the target page gf_PageHasState returns True and the restore
    ''' does not loop.
    ''' </summary>
    Public Shared Sub gf_SetUserPageView(ByRef sender As Page, sendermodule As Security.SecModules)
        Dim url As String
        Dim dt As DataTable
        Dim node As TreeNode
        Try
            If Not gf_flag_maintain_state(sender) Then
                Return
            End If
            ' A request that already names a tab or record, or that came from search or a log, is
            ' left alone.
            If gf_PageHasState(sender, sendermodule) Then
                Return
            End If
            dt = TypeHelper.gf_GetDataTable("SELECT selected_tab,selectedid FROM user_Registry where user_id='" & sender.Session("gs_user_id") & "' and module_name='" & sendermodule.ToString.ToUpper & "'")
            ' Setting DetailPage to the module before the transfer makes gf_PageHasState return
            ' True for later requests to this module in the session.
            HttpContext.Current.Session("DetailPage") = sendermodule.ToString()
            ' Only the first row is acted on: each branch either returns, leaves the loop, or
            ' transfers and then leaves.
            For Each row As Object In dt.Rows
                Select Case sendermodule
                    Case Security.SecModules.TimeExpense
                        url = "../TimeExpense/TimeAndExpense.aspx?Page=Time&destinationpage=" & row("selected_tab") & "&id=" & row("selectedID") & "&PVR=1"
                        If row("selected_tab") = "TEList" Then
                            url = "../TimeExpense/TEList.aspx?Page=Time&PVR=1"
                        End If
                    Case Security.SecModules.Contacts
                        ' A saved "List" tab means the contact list, which is already the current
                        ' page, so no transfer happens.
                        If row("selected_tab") <> "List" Then
                            url = "../Contact/ContactEdit.aspx?Page=Contact&ContactId=" & row("selectedID") & "&cancel=" & row("selected_tab") & "&ContactStatus=True&PVR=1"
                        Else
                            Exit For
                        End If
                    Case Security.SecModules.Calendar
                        url = "../Cal/CalendarDetailView.aspx?Page=Calendar&SelectedTab=" & row("selected_tab") & "&pEventID=" & row("selectedID") & "&PVR=1"
                        If row("selected_tab") = "Calendar" Then
                            Exit For
                        End If
                        ' If the query string already selects the saved calendar tab, the page
                        ' shows it without a transfer.
                        If sender.Request.QueryString("SelectedTab") IsNot Nothing AndAlso sender.Request.QueryString("SelectedTab") = row("selected_tab") Then
                            Return
                        End If
                        If row("selected_tab") = "MyList" Then
                            url = "../Cal/EventList.aspx?Page=Calendar&PVR=1"
                        End If
                    Case Security.SecModules.Projects
                        url = "../Project/ProjectDetailView.aspx?Page=Project&_setTab=" & row("selected_tab") & "&pid=" & row("selectedID") & "&PVR=1"
                        If row("selected_tab") = "MyList" Then
                            Exit For
                        End If
                        If sender.Request.QueryString("SelectedTab") IsNot Nothing AndAlso sender.Request.QueryString("SelectedTab") = row("selected_tab") Then
                            Return
                        End If
                        If row("selected_tab") = "MyList" Then
                            url = "../Cal/EventList.aspx?Page=Calendar&PVR=1"
                        End If
                    ' Custom reports are restored on the client: the saved tab text, encoded for a
                    ' JavaScript string, is put in sNodeText by a startup script, and no transfer
                    ' happens.
                    Case Security.SecModules.CustomReports
                        url = CStr(row("selected_tab"))
                        If Not String.IsNullOrEmpty(url) Then
                            url = "<script type=""text/javascript"">  sNodeText='" & HttpUtility.JavaScriptStringEncode(url) & "';  </script>"
                            sender.ClientScript.RegisterStartupScript(sender.GetType(), "RestoreView", url, False)
                        End If
                        Return
                    Case Security.SecModules.Reports
                        ' For standard reports the saved tab is a value path in the
                        ' tvStandardReports tree. The node is selected and its ancestors expanded,
                        ' and a missing node leaves the tree unchanged.
                        node = CType(sender.FindControl("tvStandardReports"), TreeView).FindNode(CStr(row("selected_tab")))
                        If node Is Nothing Then
                            Return
                        End If
                        node.Selected = True
                        expandeNodeParent(node)
                        Return
                    Case Security.SecModules.BillingPayments
                        If row("selected_tab") = "projectsTab" Then
                            Return
                        End If
                        url = "../Billing/Billing.aspx?Page=Billing&SelTab=" & row("selected_tab") & "&pid=" & row("selectedID") & "&PVR=1"
                    Case Else
                        Return
                End Select
                ' Server.Transfer runs the target page inside this same request, so the browser
                ' address does not change.
                sender.Server.Transfer(url)
                Exit For
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Recurses to the root first, so expansion runs from the top down to the node itself.
    ''' </summary>
    Private Shared Sub expandeNodeParent(ByRef node As TreeNode)
        If node.Parent IsNot Nothing Then
            expandeNodeParent(node.Parent)
        End If
        node.Expand()
    End Sub

    ''' <summary>
    ''' Says whether the request already determines what the page shows, in which case no saved view
    ''' is applied. Module-specific query keys count, except a calendar SelectedTab of "Calendar".
    ''' An exception falls through to the end of the function, which returns False.
    ''' </summary>
    Public Shared Function gf_PageHasState(ByRef sender As Page, sendermodule As Security.SecModules) As Boolean
        Try
            ' PVR=1 marks a request produced by gf_SetUserPageView's transfer.
            If sender.Request.QueryString("PVR") IsNot Nothing AndAlso sender.Request.QueryString("PVR") = "1" Then
                Return True
            End If
            If sender.Request.QueryString("requestFromSearch") IsNot Nothing OrElse sender.Request.QueryString("LogPage") IsNot Nothing Then
                Return True
            End If
            Select Case sendermodule
                Case Security.SecModules.TimeExpense
                    If Not sender.Request.QueryString("destinationpage") Is Nothing Then
                        HttpContext.Current.Session("DetailPage") = sendermodule.ToString()
                        Return True
                    End If
                Case Security.SecModules.Contacts
                    If Not sender.Request.QueryString("List") Is Nothing Then
                        Return True
                    End If
                    If Not sender.Request.QueryString("AssignContact") Is Nothing Then
                        Return True
                    End If
                Case Security.SecModules.Calendar
                    If Not sender.Request.QueryString("SelectedTab") Is Nothing Then
                        If Not sender.Request.QueryString("SelectedTab") = "Calendar" Then
                            Return True
                        End If
                    End If
                Case Security.SecModules.Projects
                    If Not sender.Request.QueryString("_setTab") Is Nothing Then
                        Return True
                    End If
                    If Not sender.Request.QueryString("ListType") Is Nothing Then
                        Return True
                    End If
                Case Security.SecModules.BillingPayments
                    If Not sender.Request.QueryString("SelTab") Is Nothing Then
                        Return True
                    End If
            End Select
            ' Once a module's detail view has been shown in this session, later visits to the
            ' module keep the current page.
            If HttpContext.Current.Session("DetailPage") IsNot Nothing AndAlso HttpContext.Current.Session("DetailPage") = sendermodule.ToString() Then
                Return True
            End If
            Return False
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Reads the user's maintain-state flag once per session and caches it. A bit column comes back
    ''' as "True" and an integer as "1", so both count as on. Errors, including a missing result,
    ''' give False, and the next call queries again.
    ''' </summary>
    Public Shared Function gf_flag_maintain_state(ByRef sender As Page) As Boolean
        Try
            ' A missing or empty cached value triggers the query, so a cached False or "0" is not
            ' queried again.
            If sender.Session("maintain_state") Is Nothing OrElse String.IsNullOrEmpty(sender.Session("maintain_state").ToString()) Then
                Dim query As Object = "SELECT isnull(flag_maintain_state,0) FROM [user_table] WHERE [user_id] = '" & sender.Session("gs_user_id") & "';"
                sender.Session("maintain_state") = mdlData.gf_ExecuteQueryScalar(CStr(query), CType(HttpContext.Current.Session("cnGlobal"), SqlConnection))
            End If
            Return sender.Session("maintain_state").ToString() = "1" OrElse sender.Session("maintain_state").ToString() = "True"
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Aliases take the value of the member they name, so Select Case cannot tell Money from
    ''' AOCurrency. Members without a value follow the previous one: after SubTotal, which is 3,
    ''' Number2Decimal becomes 4 and None becomes 5.
    ''' </summary>
    Public Enum Format
        AODate
        AODateTime
        AODateLong
        AOCurrency
        ' The names 001's pages use for the same formats.
        [Date] = AODate
        Date2 = AODate
        Currency = AOCurrency
        DateFormat = AODate
        Date_sh = AODate
        Date_Long = AODateLong
        CurrencyFormat = AOCurrency
        CurrencyAbbreviated = AOCurrency
        CURRENCY_TYPE = AOCurrency
        Money = AOCurrency
        SubTotal = AOCurrency
        ' A number with two decimals in the user's format.
        Number2Decimal
        ' Left as it is.
        None
        ' The date filters of 001's contact and calendar pages.
        Date_Format = AODate
        FTP_DateTxtFromTo = AODate
        NoFormat = None
        ' Contact_Invoice's filter dates: no format of its own, so the text is left as it is.
        CurrencyNoDollar = None
        ' The project general and performance pages' totals.
        CurrencyDollarNoCent = AOCurrency
        ' The General tab's start and completion dates, read and shown as typed.
        Percentage = None
        Amount = AOCurrency
        Text = None
        ' Dates and currency as 001's project log, task and budget pages name them.
        ShortDate = AODate
        Dates = AODate
        ApplyCultureOnly = AODate
        RegularExpressions = AODate
        IsMaskValueCurrency = AOCurrency
        ' The document pages' dates.
        DateFormats = AODate
        ''' <summary>
        ''' DateTime takes the value of AODateTime, so ApplyFormat handles it through the same case
        ''' as AODateLong.
        ''' </summary>
        DateTime = AODateTime
    End Enum
End Class

' Holds process-wide shared state and helpers. These include a normalized SQL connection string
' that GetDatabaseVersion and GetSchoolName open through SqlDataAccessLayer, and the TransmitUsage
' enum that ComHelper passes with each command. There are also description-based enum lookup, a
' character-shifting text transform, and the log and timeout file paths in the program folder. All
' members are shared, so every caller in the process sees the same values.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Windows.Forms.Application
Imports System.Security.Principal

Public NotInheritable Class Constants
    ''' <summary>
    ''' Normalized by the ConnectionString setter. It is Nothing until set, and becomes Nothing
    ''' again after an unparsable value.
    ''' </summary>
    Private Shared _connString As String
    Private Shared _userID As Integer
    Private Shared _logId As Integer
    Private Shared _extraDataID As Integer
    Private Shared _oldExtraDataID As Integer

    Public Shared Property ConnectionString() As String
        Get
            Return _connString
        End Get
        Set(ByVal value As String)
            ' Reparses only when the text differs. An unparsable string sets Nothing instead of
            ' throwing, and a string with no Initial Catalog gets a fixed default database name.
            ' The stored text is the builder's rebuilt form, so it can differ from the value
            ' assigned.
            If _connString <> value Then
                Try
                    Dim SBuilder As New SqlConnectionStringBuilder(value)
                    If SBuilder.InitialCatalog.Trim = String.Empty Then
                        SBuilder.InitialCatalog = "Zalnevel"
                    End If
                    _connString = SBuilder.ConnectionString
                Catch ex As Exception
                    _connString = Nothing
                End Try
            End If
        End Set
    End Property


    Public Const TechSupport As String = "Please contact Zalnevel Technical Support" & vbCrLf &
                                         "(800) 555-0100"

    ''' <summary>
    ''' Reads the database-level extended property named VER and returns it as a Version. Any
    ''' failure, or a missing property, gives 0.0, which compares below MinDBVersion.
    ''' </summary>
    Public Shared Function GetDatabaseVersion() As Version
        Dim retVersion As New Version
        Try
            Using dal As New SqlDataAccessLayer
                dal.CreateConnection(ConnectionString)
                dal.Query = "SELECT value FROM fn_listextendedproperty('VER', default, default, default, default, default, default)"
                Dim retVal As Object = dal.ExecuteScalar()
                If retVal IsNot Nothing Then
                    Dim numVal As String = retVal.ToString()
                    ' A three-part value gains a fourth part, so "10.3.22181" becomes
                    ' 10.3.22181.0, matching the four-part form of MinDBVersion.
                    If (numVal.Split(New Char() {"."c}).Length = 3) Then numVal += ".0"
                    retVersion = New Version(numVal)
                End If
            End Using
        Catch
            'do nothing.
        End Try
        Return retVersion
    End Function

    Public Shared ReadOnly MinDBVersion As New Version("10.3.22181.1")

    Public Shared Function GetSchoolName(ByVal schoolID As Integer) As String
        Dim schoolName As String = String.Empty
        Using dal As New SqlDataAccessLayer
            dal.CreateConnection(ConnectionString, Nothing)
            dal.Query = "G_Schools_GetInfoBySchoolID"
            dal.AddParameter("@SchoolID", schoolID)
            Using dt As DataTable = dal.ExecuteDataTable
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    schoolName = DirectCast(dt.Rows(0).Item("SchoolName"), String)
                End If
            End Using
        End Using
        Return schoolName
    End Function

#Region "Enumerations"

    Public Enum ImportType
        DoNotImport
        IncludeHidden
        VisibleOnly
    End Enum


    Public Enum ListUsage
        Person
        Additional
        Restricted
    End Enum


    ''' <summary>
    ''' ComHelper passes these to TransmitToTELSAVIA, which logs them and gives CodeDump a longer
    ''' read timeout. None carries a Description attribute, so the log shows the member name.
    ''' </summary>
    Public Enum TransmitUsage
        BuildDate
        SerialNumber
        ModelIDNumber
        NumberofCodes
        BeepLong
        BeepShort
        CodeListStart
        CodeListAppend
        DoorbellOff
        DoorbellOn
        DoorbellRelayOff
        CodeDump
        LengthCodeList
        ReadyLiteTimeOut
        AttemptsBeforeDoorbell
        DoorStrikeRelay
        AnnouncementRelayOff
        AnnouncementRelayOn
        DoorbellRelayOn
        CodeTransmit
    End Enum

#End Region

#Region "Functions from other dll"
    ''' <summary>
    ''' Looks up the field named by the value's text and returns its first Description attribute, or
    ''' the text itself if there is none. Any exception, such as a value with no matching field,
    ''' returns an empty string.
    ''' </summary>
    Public Shared Function GetEnumDescription(ByVal enumeration As Object) As String
        'Returns the description of the Enumeration when it can be found.
        Try
            Dim desc() As System.ComponentModel.DescriptionAttribute = CType(enumeration.GetType().GetField(enumeration.ToString()).GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False), System.ComponentModel.DescriptionAttribute())
            If desc IsNot Nothing AndAlso desc.Length > 0 Then
                Return desc(0).Description
            Else
                Return enumeration.ToString()
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Shared Function ParseEnum(ByVal enumType As Type, ByVal value As String) As Object
        Return ParseEnum(enumType, value, False)
    End Function

    ''' <summary>
    ''' Tries each member's description first, then falls back to Enum.Parse on the member names,
    ''' which throws when nothing matches. An empty or Nothing value throws ArgumentNullException.
    ''' With ignoreCase both sides are lowercased, so "beeplong" finds BeepLong.
    ''' </summary>
    Public Shared Function ParseEnum(ByVal enumType As Type, ByVal value As String, ByVal ignoreCase As Boolean) As Object
        'Use the enum's description attribute value when comparing

        If String.IsNullOrEmpty(value) Then
            Throw New ArgumentNullException("value")
        End If

        If ignoreCase Then
            value = value.ToLower()
        End If

        For Each enumValue As [Enum] In [Enum].GetValues(enumType)
            Dim description As String = GetEnumDescription(enumValue)
            If ignoreCase Then
                description = description.ToLower()
            End If
            If description = value Then
                Return enumValue
            End If
        Next

        Return [Enum].Parse(enumType, value, ignoreCase)
    End Function

    ''' <summary>
    ''' Shifts each character code below 128 up by 100 and each code above 128 down by 100, so a
    ''' second call restores ordinary printable ASCII text. For example, "A" (65) becomes code 165
    ''' and then 65 again.
    ''' </summary>
    Public Shared Function SimpleEncrypt(ByVal TheText As String) As String
        'Just a simple encryption
        Dim Curr_Letter_Pos As Integer
        Dim New_Letter As String = Nothing
        'Encrypts string 1 letter at a time
        For Curr_Letter_Pos = 1 To TheText.Length
            'Converts each letter to unicode
            If Convert.ToInt32(TheText.Chars(Curr_Letter_Pos - 1)) < 128 Then 'Encrypt (Add 100)
                New_Letter = Convert.ToString(Convert.ToInt32(TheText.Chars(Curr_Letter_Pos - 1)) + 100)
            ElseIf Convert.ToInt32(TheText.Chars(Curr_Letter_Pos - 1)) > 128 Then ' Decrypt (subtract 100)
                New_Letter = Convert.ToString(Convert.ToInt32(TheText.Chars(Curr_Letter_Pos - 1)) - 100)
            End If
            'Converts the number that unicode used to represent letters and gives the new asci character a letter value
            TheText = TheText.Remove(Curr_Letter_Pos - 1, 1).Insert(Curr_Letter_Pos - 1, ChrW(CType(New_Letter, Integer)).ToString)
        Next
        Return TheText
    End Function

    ''' <summary>
    ''' Built from the startup folder, adding a backslash only if one is missing, so it always names
    ''' logfile.log in the program folder.
    ''' </summary>
    Public Shared ReadOnly Property LogFile() As String
        Get
            LogFile = Application.StartupPath
            If LogFile.Substring(LogFile.Length - 1, 1) <> "\" Then LogFile &= "\"
            LogFile &= "logfile.log"
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Built the same way as LogFile. ComHelper.GetTimeOut uses this file's age to choose a 5 or 15
    ''' second timeout.
    ''' </summary>
    Public Shared ReadOnly Property TimeOutFile() As String
        Get
            TimeOutFile = Application.StartupPath
            If TimeOutFile.Substring(TimeOutFile.Length - 1, 1) <> "\" Then
                TimeOutFile &= "\"
            End If
            TimeOutFile &= "timeout.log"
        End Get
    End Property


#Region "Instance Data Members"

    ''' <summary>
    ''' These shared properties hold one value for the whole process, not one per object.
    ''' </summary>
    Public Shared Property UserId As Integer
        Get
            Return _userID
        End Get
        Set(ByVal value As Integer)
            _userID = value
        End Set
    End Property

    Public Shared Property LogId As Integer
        Get
            Return _logId
        End Get
        Set(ByVal value As Integer)
            _logId = value
        End Set
    End Property

    Public Shared Property ExtraDataID As Integer
        Get
            Return _extraDataID
        End Get
        Set(ByVal value As Integer)
            _extraDataID = value
        End Set
    End Property

    Public Shared Property OldExtraDataID As Integer
        Get
            Return _oldExtraDataID
        End Get
        Set(ByVal value As Integer)
            _oldExtraDataID = value
        End Set
    End Property
#End Region

    Public Const NullDate As Date = #1/1/1900#
    Public Const NullString As String = Nothing
    Public Const EmptyString As String = ""
    Public Const KEY As String = "<ENCRYPTION_KEY>"
    ''' <summary>
    ''' The ASCII record separator character, code 30.
    ''' </summary>
    Public Const SEPERATOR As String = Chr(30)
    ''' <summary>
    ''' The leading backslash lets this be appended directly to a folder path that has no trailing
    ''' separator.
    ''' </summary>
    Public Const FILE_NAME As String = "\codes.telsavia"

End Class

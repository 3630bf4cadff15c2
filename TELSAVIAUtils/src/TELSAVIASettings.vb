' Holds one school's TELSAVIA configuration. It is loaded from the database on construction and
' written back through stored procedures keyed by this machine's identifier. The constructor reads
' the school's ShowTELSAVIA option, then the machine's setting rows, snapshots the values into the
' _original fields and finally loads the school's serial numbers. The snapshots back two edit
' groups, each with its own dirty flag, cancel and save: a main group (school, code flags, import
' types) and a settings group (port, bells, delays, digits). NumberOfDigits is kept per school in
' the options-school table, while the machine row holds the marker -999 in its place.
Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' Class to contain the settings for TELSAVIA - one instance per school?
''' </summary>
Public NotInheritable Class TELSAVIASettings
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' -1 means the option ID for TELSAVIA_NumberOfDigits has not been found yet.
    ''' SetSettingToOptionsSchool caches it on the first lookup that returns a row.
    ''' </summary>
    Dim _numberOfDigitsOptionID As Integer = -1

    ''' <summary>
    ''' Read and written by SetSettingToOptionsSchool; any value other than -1 skips the ID lookup
    ''' there, so assigning it from outside decides which option row the digit count is written to.
    ''' </summary>
    Public Property NumberOfDigitsOptionID As Integer
        Get
            Return _numberOfDigitsOptionID
        End Get
        Set(ByVal value As Integer)
            _numberOfDigitsOptionID = value
        End Set
    End Property
    ''' <summary>
    ''' Raised only through NotifyPropertyChanged, which only the NumberOfDigits setter calls; every
    ''' other property changes without notification.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    'Informs the UI component(s) that the value has changed, which notifies them to update accordingly.
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub
    ''' <summary>
    ''' 0 marks the ShowTELSAVIA option ID as not yet looked up; the getter below fills it lazily.
    ''' </summary>
    Private _optionID As Integer = 0
    Public Property OptionID As Integer
        Get
            ' 0 means not looked up yet. If no ShowTELSAVIA row exists, the ID stays 0, the query
            ' repeats on every read, and ToggleTELSAVIAEnable passes 0.
            If _optionID = 0 Then
                Using Connection As New SqlDataAccessLayer
                    Connection.CreateConnection(ConnectionString, Nothing)
                    Connection.Query = "G_OptionsDefault_ID_ByDescription"
                    Connection.AddParameter("@Description", "ShowTELSAVIA")

                    Using table As DataTable = Connection.ExecuteDataTable
                        If table IsNot Nothing Then
                            If table.Rows.Count > 0 Then
                                ' The cell is converted implicitly to Integer; once non-zero,
                                ' later reads return the cached ID without a query.
                                _optionID = table.Rows(0)("OptionsDefaultID")
                            End If
                        End If
                    End Using
                End Using
            End If
            Return _optionID
        End Get
        Set(value As Integer)
            If _optionID <> value Then
                _optionID = value
            End If
        End Set
    End Property
    Private _schoolID As Integer = 0
    Private _snList As New List(Of String)
    ''' <summary>
    ''' GetDBSN appends to whatever list is current, so replacing the list through this setter means
    ''' later GetDBSN calls add to the new list.
    ''' </summary>
    Public Property SchoolSN As List(Of String)
        Get
            Return _snList
        End Get
        Set(value As List(Of String))
            _snList = value
        End Set
    End Property
    ''' <summary>
    ''' Filled from the school's ShowTELSAVIA option by TelsaviaIsEnabled during construction; it is
    ''' outside every dirty flag and cancel method.
    ''' </summary>
    Public Property TelsaviaEnabled As Boolean
    Private _serialNumber As String
    Private _numberOfCodes As String
    Private _friendlyName As String = String.Empty
    ''' <summary>
    ''' Changing SchoolID does not reload the settings, serial numbers or enabled flag; it only
    ''' changes which school later saves and lookups use, and it counts toward isMainDirty.
    ''' </summary>
    Public Property SchoolID As Integer
        Get
            Return _schoolID
        End Get

        Set(value As Integer)
            If _schoolID <> value Then
                _schoolID = value
            End If
        End Set
    End Property

    Public Property SerialNumber As String
        Get
            Return _serialNumber
        End Get
        Set(value As String)
            _serialNumber = value
        End Set
    End Property

    Public Property NumberOfCodes As String
        Get
            Return _numberOfCodes
        End Get
        Set(value As String)
            _numberOfCodes = value
        End Set
    End Property
    ''' <summary>
    ''' Loaded lazily through GetFriendlyName. When the database has no name, the getter returns the
    ''' not-configured text but leaves the field empty, so every read repeats the query until a name
    ''' is found or assigned.
    ''' </summary>
    Public Property FriendlyName As String
        Get
            If _friendlyName = String.Empty Then
                _friendlyName = GetFriendlyName()
                If _friendlyName = String.Empty Then
                    Return "FriendlyName is Not Configured"
                Else
                    Return _friendlyName
                End If
            Else
                Return _friendlyName
            End If


        End Get
        Set(value As String)
            ' Nothing is ignored, but assigning an empty string clears the cached name and makes
            ' the next read query the database again.
            If Not value Is Nothing Then
                _friendlyName = value
            End If

        End Set
    End Property

    ''' <summary>
    ''' Kept when no telsavia_serialport row exists.
    ''' </summary>
    Public Property SerialPort As String = "None Selected"
    ''' <summary>
    ''' CodeEntryDelay, the bell values and WaitFor are read from the machine rows with
    ''' Integer.Parse and written back as text.
    ''' </summary>
    Public Property CodeEntryDelay As Integer
    Public Property GuestDoorBell As Integer
    Public Property AnnouncementBell As Integer
    Public Property RingTheBell As Integer
    Private _numberOfDigits As Integer = 2
    ''' <summary>
    ''' Any real change clears every code list in CodeLists and raises PropertyChanged. This also
    ''' happens during ReadSettings and CancelSettings, while assigning the same value does neither.
    ''' </summary>
    Public Property NumberOfDigits As Integer
        Get
            Return _numberOfDigits
        End Get
        Set(value As Integer)
            If _numberOfDigits <> value Then
                _numberOfDigits = value
                CodeLists.ClearAllLists()
                NotifyPropertyChanged("NumberOfDigits")
            End If
        End Set
    End Property

    Public Property WaitFor As Integer
    ''' <summary>
    ''' Kept when no telsavia_unlockdoorfor row exists.
    ''' </summary>
    Public Property UnlockDoorFor As Integer = -1
    Public Property AdditionalCodes As Boolean
    Public Property RestrictedCodes As Boolean
    Public Property Accounts As ImportType = ImportType.DoNotImport
    Public Property Employees As ImportType = ImportType.DoNotImport
    Public Property Vendors As ImportType = ImportType.DoNotImport
    Private _originalTelsaviaEnabled As Boolean
    Private _originalSchoolID As Integer
    Private _originalSerialPort As String
    Private _originalCodeEntryDelay As Integer
    Private _originalGuestDoorBell As Integer
    Private _originalAnnouncementBell As Integer
    Private _originalRingTheBell As Integer
    Private _originalNumberOfDigits As Integer
    Private _originalWaitFor As Integer
    Private _originalUnlockDoorFor As Integer
    Private _originalAdditionalCodes As Boolean
    Private _originalRestrictedCodes As Boolean
    Private _originalHiddenAccounts As ImportType
    Private _originalHiddenEmployees As ImportType
    Private _originalHiddenVendors As ImportType
    ''' <summary>
    ''' Shared by all instances; set only by SaveSettings, as NumberOfDigits plus two.
    ''' </summary>
    Public Shared Property NumDigits As Integer


    Public Event DigitsChanged(ByVal name As String)

    ''' <summary>
    ''' Create a new instance of TELSAVIASettings object
    ''' </summary>
    Public Sub New(sID As Integer)
        ' The order matters: ReadSettings needs SchoolID to read or write the school's digit
        ' count, and the snapshot must follow the read so that freshly loaded values do not count
        ' as dirty.
        SchoolID = sID
        TelsaviaIsEnabled(SchoolID)
        ReadSettings()
        SaveAllOriginalValues()
        GetDBSN()
    End Sub
    ''' <summary>
    ''' True when either isMainDirty or isSettingsDirty is true. Each comparison is against the
    ''' snapshot taken at construction or by the last matching save.
    ''' </summary>
    Public ReadOnly Property isDirty As Boolean
        Get
            ' TelsaviaEnabled is not compared here. Enabling is saved separately through
            ' ToggleTELSAVIAEnable.
            Return Me.SchoolID <> _originalSchoolID OrElse Me.SerialPort <> _originalSerialPort OrElse
                    Me.CodeEntryDelay <> _originalCodeEntryDelay OrElse Me.GuestDoorBell <> _originalGuestDoorBell OrElse
                    Me.AnnouncementBell <> _originalAnnouncementBell OrElse Me.RingTheBell <> _originalRingTheBell OrElse
                    Me.NumberOfDigits <> _originalNumberOfDigits OrElse Me.WaitFor <> _originalWaitFor OrElse
                    Me.UnlockDoorFor <> _originalUnlockDoorFor OrElse Me.AdditionalCodes <> _originalAdditionalCodes OrElse
                    Me.RestrictedCodes <> _originalRestrictedCodes OrElse Me.Accounts <> _originalHiddenAccounts OrElse
                    Me.Employees <> _originalHiddenEmployees OrElse Me.Vendors <> _originalHiddenVendors

        End Get
    End Property
    ''' <summary>
    ''' Covers exactly the fields written by SaveMain and restored by CancelMain.
    ''' </summary>
    Public ReadOnly Property isMainDirty As Boolean
        Get
            Return Me.SchoolID <> _originalSchoolID OrElse Me.AdditionalCodes <> _originalAdditionalCodes OrElse
                    Me.RestrictedCodes <> _originalRestrictedCodes OrElse Me.Accounts <> _originalHiddenAccounts OrElse
                    Me.Employees <> _originalHiddenEmployees OrElse Me.Vendors <> _originalHiddenVendors
        End Get
    End Property
    ''' <summary>
    ''' Restores the main group from its snapshot without touching the database; SchoolID is set
    ''' back too, which reloads nothing.
    ''' </summary>
    Public Sub CancelMain()
        Me.SchoolID = _originalSchoolID
        Me.AdditionalCodes = _originalAdditionalCodes
        Me.RestrictedCodes = _originalRestrictedCodes
        Me.Accounts = _originalHiddenAccounts
        Me.Employees = _originalHiddenEmployees
        Me.Vendors = _originalHiddenVendors
    End Sub
    ''' <summary>
    ''' Covers exactly the fields written by SaveSettings and restored by CancelSettings.
    ''' </summary>
    Public ReadOnly Property isSettingsDirty As Boolean
        Get
            Return Me.SerialPort <> _originalSerialPort OrElse
                    Me.CodeEntryDelay <> _originalCodeEntryDelay OrElse Me.GuestDoorBell <> _originalGuestDoorBell OrElse
                    Me.AnnouncementBell <> _originalAnnouncementBell OrElse Me.RingTheBell <> _originalRingTheBell OrElse
                    Me.NumberOfDigits <> _originalNumberOfDigits OrElse Me.WaitFor <> _originalWaitFor OrElse
                    Me.UnlockDoorFor <> _originalUnlockDoorFor
        End Get
    End Property
    ''' <summary>
    ''' Restoring NumberOfDigits goes through its setter, so if the digit count had changed, the
    ''' code lists are cleared again and PropertyChanged is raised.
    ''' </summary>
    Public Sub CancelSettings()
        Me.SerialPort = _originalSerialPort
        Me.CodeEntryDelay = _originalCodeEntryDelay
        Me.GuestDoorBell = _originalGuestDoorBell
        Me.AnnouncementBell = _originalAnnouncementBell
        Me.RingTheBell = _originalRingTheBell
        Me.NumberOfDigits = _originalNumberOfDigits
        Me.WaitFor = _originalWaitFor
        Me.UnlockDoorFor = _originalUnlockDoorFor
    End Sub
    Public Sub SaveSettings()
        Using dataLayer As New SqlDataAccessLayer
            dataLayer.CreateConnection(Constants.ConnectionString, Nothing)
            dataLayer.Query = "G_TELSAVIA_SaveSettingsByMachineName"

            dataLayer.AddParameter("@MachineName", MachineSpecificSetting.UniqueIdentifier)
            dataLayer.AddParameter("@SerialPort", Me.SerialPort.ToString)
            dataLayer.AddParameter("@CodeEntryDelay", Me.CodeEntryDelay.ToString)
            dataLayer.AddParameter("@GuestDoorBell", Me.GuestDoorBell.ToString)
            dataLayer.AddParameter("@AnnouncementBell", Me.AnnouncementBell.ToString)
            dataLayer.AddParameter("@RingTheBell", Me.RingTheBell.ToString)
            ' The machine row always receives the marker -999 instead of the digit count.
            ' ReadSettings treats -999 as "read the value from the school options", and
            ' SetSettingToOptionsSchool writes the real count after this call.
            dataLayer.AddParameter("@NumberOfDigits", "-999")
            dataLayer.AddParameter("@WaitFor", Me.WaitFor.ToString)
            dataLayer.AddParameter("@UnlockDoorFor", Me.UnlockDoorFor.ToString)

            dataLayer.ExecuteNonQuery()
        End Using
        'save to option school
        'Need to treat the NumberOfDigits differently, as it determines the keypad's code length
        SetSettingToOptionsSchool()
        ' Refreshes only the settings snapshot, so unsaved main-group edits stay dirty. Afterwards
        ' NumDigits becomes NumberOfDigits plus two, for example 4 for the default of 2.
        SaveSettingOriginalValues()
        'set the global NumDigits
        NumDigits = NumberOfDigits + 2
    End Sub
    Public Sub SaveMain()
        Using dataLayer As New SqlDataAccessLayer
            dataLayer.CreateConnection(Constants.ConnectionString, Nothing)
            dataLayer.Query = "G_TELSAVIA_SaveMainByMachineName"

            dataLayer.AddParameter("@MachineName", MachineSpecificSetting.UniqueIdentifier)
            dataLayer.AddParameter("@SchoolID", Me.SchoolID.ToString)
            ' Booleans go out as "True" or "False", which Boolean.Parse in ReadSettings reads
            ' back.
            dataLayer.AddParameter("@AdditionalCodes", Me.AdditionalCodes.ToString)
            dataLayer.AddParameter("@RestrictedCodes", Me.RestrictedCodes.ToString)
            ' ImportType values are written as GetEnumDescription text but read back by
            ' ReadSettings with Enum.Parse, which accepts only member names or numbers, so the
            ' stored text must be one of those for the next load to succeed.
            dataLayer.AddParameter("@Families", GetEnumDescription(Accounts))
            dataLayer.AddParameter("@Employees", GetEnumDescription(Employees))
            dataLayer.AddParameter("@Vendors", GetEnumDescription(Vendors))
            dataLayer.ExecuteNonQuery()
        End Using
        ' Refreshes only the main snapshot, leaving settings-group edits dirty.
        SaveMainOriginalValues()
    End Sub
    ''' <summary>
    ''' The original values are refreshed after both database writes. NumDigits is not updated.
    ''' </summary>
    Public Sub SaveAll()
        ' Writes both groups in one stored-procedure call. ReadSettings also calls this during
        ' construction to rewrite a machine row that held a real digit count.
        Using dataLayer As New SqlDataAccessLayer
            dataLayer.CreateConnection(Constants.ConnectionString, Nothing)
            dataLayer.Query = "G_TELSAVIA_SaveAllByMachineName"

            dataLayer.AddParameter("@MachineName", MachineSpecificSetting.UniqueIdentifier)

            dataLayer.AddParameter("@SchoolID", Me.SchoolID.ToString)
            dataLayer.AddParameter("@SerialPort", Me.SerialPort.ToString)
            dataLayer.AddParameter("@CodeEntryDelay", Me.CodeEntryDelay.ToString)
            dataLayer.AddParameter("@GuestDoorBell", Me.GuestDoorBell.ToString)
            dataLayer.AddParameter("@AnnouncementBell", Me.AnnouncementBell.ToString)
            dataLayer.AddParameter("@RingTheBell", Me.RingTheBell.ToString)
            ' Same -999 marker as SaveSettings; the digit count goes to the school options through
            ' SetSettingToOptionsSchool after this write.
            dataLayer.AddParameter("@NumberOfDigits", "-999")
            dataLayer.AddParameter("@WaitFor", Me.WaitFor.ToString)
            dataLayer.AddParameter("@UnlockDoorFor", Me.UnlockDoorFor.ToString)
            dataLayer.AddParameter("@AdditionalCodes", Me.AdditionalCodes.ToString)
            dataLayer.AddParameter("@RestrictedCodes", Me.RestrictedCodes.ToString)
            dataLayer.AddParameter("@Families", GetEnumDescription(Accounts))
            dataLayer.AddParameter("@Employees", GetEnumDescription(Employees))
            dataLayer.AddParameter("@Vendors", GetEnumDescription(Vendors))
            dataLayer.ExecuteNonQuery()
        End Using
        SetSettingToOptionsSchool()
        SaveAllOriginalValues()
    End Sub
    Private Sub SaveSettingOriginalValues()
        _originalSerialPort = SerialPort
        _originalCodeEntryDelay = CodeEntryDelay
        _originalGuestDoorBell = GuestDoorBell
        _originalAnnouncementBell = AnnouncementBell
        _originalRingTheBell = RingTheBell
        _originalNumberOfDigits = NumberOfDigits
        _originalWaitFor = WaitFor
        _originalUnlockDoorFor = UnlockDoorFor
    End Sub
    Private Sub SaveMainOriginalValues()
        _originalSchoolID = SchoolID
        _originalAdditionalCodes = AdditionalCodes
        _originalRestrictedCodes = RestrictedCodes
        _originalHiddenAccounts = Accounts
        _originalHiddenEmployees = Employees
        _originalHiddenVendors = Vendors
    End Sub
    ''' <summary>
    ''' Also records TelsaviaEnabled, which no dirty flag reads; called by the constructor and by
    ''' SaveAll.
    ''' </summary>
    Private Sub SaveAllOriginalValues()
        _originalTelsaviaEnabled = TelsaviaEnabled
        _originalSchoolID = SchoolID
        _originalSerialPort = SerialPort
        _originalCodeEntryDelay = CodeEntryDelay
        _originalGuestDoorBell = GuestDoorBell
        _originalAnnouncementBell = AnnouncementBell
        _originalRingTheBell = RingTheBell
        _originalNumberOfDigits = NumberOfDigits
        _originalWaitFor = WaitFor
        _originalUnlockDoorFor = UnlockDoorFor
        _originalAdditionalCodes = AdditionalCodes
        _originalRestrictedCodes = RestrictedCodes
        _originalHiddenAccounts = Accounts
        _originalHiddenEmployees = Employees
        _originalHiddenVendors = Vendors
    End Sub
    Private Sub ReadSettings()
        ' Set when a machine row held a real digit count rather than -999. It triggers SaveAll
        ' once the read is finished, which rewrites that row with -999.
        Dim saveFlag As Boolean
        ' Read from the database where MachineName = SystemMachineName
        Using dataLayer As New SqlDataAccessLayer
            dataLayer.CreateConnection(Constants.ConnectionString, Nothing)
            dataLayer.Query = "G_TELSAVIA_ReadSettingsByMachineName"
            dataLayer.AddParameter("@MachineName", MachineSpecificSetting.UniqueIdentifier)

            Using dt As DataTable = dataLayer.ExecuteDataTable

                Dim settingvalue As String

                If dt IsNot Nothing Then
                    ' Each row is one key/value pair; keys are trimmed and lower-cased before
                    ' matching, and unknown keys are ignored. A value that fails Integer.Parse,
                    ' Boolean.Parse or Enum.Parse throws and aborts construction.
                    For r As Integer = 0 To dt.Rows.Count - 1
                        Dim settingkey As String = dt.Rows(r)("SettingKey")
                        settingvalue = dt.Rows(r)("SettingValue")
                        Select Case settingkey.Trim.ToLower
                            ' The stored school ID is ignored; SchoolID always comes from the
                            ' constructor argument.
                            Case "telsavia_schoolid"
                            Case "telsavia_serialport"
                                Me.SerialPort = settingvalue
                            Case "telsavia_codeentrydelay"
                                Me.CodeEntryDelay = Integer.Parse(settingvalue)
                            Case "telsavia_guestdoorbell"
                                Me.GuestDoorBell = Integer.Parse(settingvalue)
                            Case "telsavia_announcementbell"
                                Me.AnnouncementBell = Integer.Parse(settingvalue)
                            Case "telsavia_ringthebell"
                                Me.RingTheBell = Integer.Parse(settingvalue)
                            Case "telsavia_numberofdigits"
                                ' Example: a stored 3 goes through the setter (clearing code
                                ' lists, since the starting value is 2), is copied to the school
                                ' option at once, and SaveAll later replaces the machine value
                                ' with -999. A stored -999 is briefly assigned, then replaced by
                                ' the school option value.
                                Me.NumberOfDigits = Integer.Parse(settingvalue)
                                If Me.NumberOfDigits = -999 Then
                                    GetSettingFromOptionsSchool()
                                Else
                                    saveFlag = True
                                    SetSettingToOptionsSchool()
                                End If
                            Case "telsavia_waitfor"
                                Me.WaitFor = Integer.Parse(settingvalue)
                            Case "telsavia_unlockdoorfor"
                                Me.UnlockDoorFor = Integer.Parse(settingvalue)
                            Case "telsavia_additionalcodes"
                                Me.AdditionalCodes = Boolean.Parse(settingvalue)
                            Case "telsavia_restrictedcodes"
                                Me.RestrictedCodes = Boolean.Parse(settingvalue)
                            Case "telsavia_families"
                                ' Enum.Parse here is case-sensitive, so the stored text must match
                                ' an ImportType member name exactly or be its number.
                                Me.Accounts = CType([Enum].Parse(GetType(ImportType), settingvalue), ImportType)
                            Case "telsavia_employees"
                                Me.Employees = CType([Enum].Parse(GetType(ImportType), settingvalue), ImportType)
                            Case "telsavia_vendors"
                                Me.Vendors = CType([Enum].Parse(GetType(ImportType), settingvalue), ImportType)
                        End Select
                    Next
                End If
            End Using
        End Using
        ' Runs only after the data table and connection are disposed, so the save opens its own
        ' connection rather than nesting inside the read.
        If saveFlag Then SaveAll()
    End Sub
    Private Sub GetSettingFromOptionsSchool()
        'set default value for TELSAVIA_NumberOfDigits
        Using Connection As New SqlDataAccessLayer
            Connection.CreateConnection(ConnectionString, Nothing)
            Connection.Query = "G_OptionsSchool_Value_ByDescriptionSchool"
            Connection.AddParameter("@Description", "TELSAVIA_NumberOfDigits")
            Connection.AddParameter("@SchoolID", SchoolID)
            Using table As DataTable = Connection.ExecuteDataTable
                If table IsNot Nothing Then
                    ' With no option row for this school, the count falls back to 2.
                    If table.Rows.Count > 0 Then
                        ' The cell is converted implicitly to String; a non-numeric value throws
                        ' from Integer.Parse.
                        Dim value As String = table.Rows(0)("Value")
                        NumberOfDigits = Integer.Parse(value)
                    Else
                        NumberOfDigits = 2
                    End If
                End If
            End Using
        End Using
    End Sub
    Private Sub SetSettingToOptionsSchool()
        ' The option ID lookup is cached once it finds a row; a lookup with no row leaves -1, so
        ' the next call queries again.
        If NumberOfDigitsOptionID = -1 Then
            'Bring and save default ID of TELSAVIA_NumberOfDigits
            Using Connection As New SqlDataAccessLayer
                Connection.CreateConnection(ConnectionString, Nothing)
                Connection.Query = "G_OptionsDefault_ID_ByDescription"
                Connection.AddParameter("@Description", "TELSAVIA_NumberOfDigits")
                Using table As DataTable = Connection.ExecuteDataTable
                    If table IsNot Nothing Then
                        If table.Rows.Count > 0 Then
                            NumberOfDigitsOptionID = Integer.Parse(table.Rows(0)("OptionsDefaultID").ToString)
                        End If
                    End If
                End Using
            End Using
        End If

        ' Without a known option ID, nothing is written and no error is raised.
        If NumberOfDigitsOptionID <> -1 Then
            Using Connection As New SqlDataAccessLayer
                Connection.CreateConnection(ConnectionString, Nothing)
                ' Insert-or-update of this school's option row, storing the count as text that
                ' GetSettingFromOptionsSchool parses back.
                Connection.Query = "G_OptionsSchool_BackDoorInsertUpdate"
                Connection.AddParameter("@SchoolID", SchoolID)
                Connection.AddParameter("@DefaultOptionID", NumberOfDigitsOptionID)
                Connection.AddParameter("@Value", NumberOfDigits.ToString)
                Connection.ExecuteNonQuery()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' With no ShowTELSAVIA row, the local stays False, so such a school counts as disabled.
    ''' Boolean.Parse ignores case and surrounding spaces but throws on any other text.
    ''' </summary>
    Private Sub TelsaviaIsEnabled(ByVal schoolID As Integer)
        Dim value As Boolean

        Using Connection As New SqlDataAccessLayer
            Connection.CreateConnection(ConnectionString, Nothing)
            Connection.Query = "G_OptionsSchool_Value_ByDescriptionSchool"
            Connection.AddParameter("@Description", "ShowTELSAVIA")
            Connection.AddParameter("@SchoolID", schoolID)

            Using table As DataTable = Connection.ExecuteDataTable
                If table IsNot Nothing Then
                    If table.Rows.Count > 0 Then
                        value = Boolean.Parse(table.Rows(0)("Value"))
                    End If
                End If
            End Using
        End Using

        ' Written to the property but not to _originalTelsaviaEnabled, which is filled only by
        ' SaveAllOriginalValues.
        TelsaviaEnabled = value
    End Sub

    ''' <summary>
    ''' Writes to the school passed in, which need not be Me.SchoolID, and reads OptionID for the
    ''' ShowTELSAVIA ID, which may trigger that property's lookup.
    ''' </summary>
    Public Sub ToggleTELSAVIAEnable(ByVal value As Boolean, ByVal schoolID As Integer)
        Using Connection As New SqlDataAccessLayer
            Connection.CreateConnection(ConnectionString, Nothing)
            Connection.Query = "G_OptionsSchool_BackDoorInsertUpdate"
            Connection.AddParameter("@SchoolID", schoolID)
            Connection.AddParameter("@DefaultOptionID", OptionID)
            ' Boolean.ToString gives "True" or "False", which TelsaviaIsEnabled parses back. The
            ' TelsaviaEnabled property is not updated by this call.
            Connection.AddParameter("@Value", value.ToString)
            Connection.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Shared, so it can be called without loading any settings.
    ''' </summary>
    Public Shared Sub LaunchHelpLink(ByVal formKey As String)
        'Launch a help page on the online help site
        Dim HELP_LINK As String = "https://support.example/desktop/en/search?query={0}"

        ' An empty key is rejected with ArgumentNullException as well as a Nothing key.
        If String.IsNullOrEmpty(formKey) Then
            Throw New ArgumentNullException("formKey")
        End If

        ' Any failure to start the process is caught and shown as a warning box instead of
        ' propagating to the caller.
        Try
            System.Diagnostics.Process.Start(String.Format(HELP_LINK, formKey))
        Catch e As Exception
            MessageBox.Show("An unexpected error was encountered while launching the help link.", "Help", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Public Sub GetDBSN()

        Using dataLayer As New SqlDataAccessLayer
            dataLayer.CreateConnection(Constants.ConnectionString, Nothing)
            dataLayer.Query = "G_ExtrasData_TELSAVIA_GetSN_School"
            dataLayer.AddParameter("@SchoolID", Me.SchoolID)

            Using Reader As SqlClient.SqlDataReader = dataLayer.ExecuteReader()
                ' Each row's first column is appended as text. The list is never cleared, so each
                ' further call adds the serial numbers again.
                While (Reader.Read())
                    Me._snList.Add(Reader(0).ToString())
                End While
            End Using
        End Using
    End Sub
    Public Function GetFriendlyName() As String
        Using dataLayer As New SqlDataAccessLayer
            dataLayer.CreateConnection(Constants.ConnectionString, Nothing)
            dataLayer.Query = "G_ExtrasData_TELSAVIA_GetFriendlyName"
            dataLayer.AddParameter("@SchoolID", Me.SchoolID)
            dataLayer.AddParameter("@KeyValue", Me.SerialNumber)

            Dim value As Object = dataLayer.ExecuteScalar()
            ' Nothing means no row. A DBNull result also becomes an empty string through ToString,
            ' and both cases lead FriendlyName to show the not-configured text.
            If Not value Is Nothing Then
                Return value.ToString()
            Else
                Return String.Empty
            End If
        End Using
    End Function
    Public Function SetFriendlyName() As Boolean
        Dim returnValue As Integer
        Using dataLayer As New SqlDataAccessLayer
            dataLayer.CreateConnection(Constants.ConnectionString, Nothing)
            dataLayer.Query = "G_ExtrasData_TELSAVIA_SetFriendlyName"
            dataLayer.AddParameter("@SchoolID", Me.SchoolID)
            ' Reading FriendlyName below may itself query the database when no name is cached.
            dataLayer.AddParameter("@KeyValue", $"{Me.SerialNumber}")
            ' The not-configured text is sent as an empty name, so it is never stored as a name.
            If Me.FriendlyName = "FriendlyName is Not Configured" Then
                dataLayer.AddParameter("@Data1", "")
            Else
                dataLayer.AddParameter("@Data1", Me.FriendlyName)
            End If

            ' The stored procedure's scalar result decides the outcome: only -1 reports failure,
            ' and any other number counts as success.
            returnValue = dataLayer.ExecuteScalarInt()

        End Using
        If returnValue = -1 Then
            Return False
        Else
            Return True
        End If
    End Function
End Class

Imports System.ComponentModel

''' <summary>
''' One entry code of a list: a person's code from the host program's database (Table 1) or one
''' of TELSAVIA's own additional or restricted codes (any other Table).
''' </summary>
Public NotInheritable Class BasicTELSAVIAItem
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _first As String = String.Empty
    Private _last As String = String.Empty
    Private _code As String = String.Empty
    Private _restrict As Boolean
    Private _originalFirst As String = String.Empty
    Private _originalLast As String = String.Empty
    Private _originalCode As String = String.Empty
    Private _originalRestrict As Boolean

    Public Sub New()
    End Sub

    Public Property First As String
        Get
            Return _first
        End Get
        Set(value As String)
            _first = If(value, String.Empty)
            NotifyPropertyChanged("First")
        End Set
    End Property

    Public Property Last As String
        Get
            Return _last
        End Get
        Set(value As String)
            _last = If(value, String.Empty)
            NotifyPropertyChanged("Last")
        End Set
    End Property

    Public Property Code As String
        Get
            Return _code
        End Get
        Set(value As String)
            _code = If(value, String.Empty)
            NotifyPropertyChanged("Code")
        End Set
    End Property

    ''' <summary>
    ''' An additional code that is kept but not transmitted.
    ''' </summary>
    Public Property Restrict As Boolean
        Get
            Return _restrict
        End Get
        Set(value As Boolean)
            _restrict = value
            NotifyPropertyChanged("Restrict")
        End Set
    End Property

    Public Property CodeToTransmit As String = String.Empty
    Public Property ID As Integer
    Public Property Table As Integer
    Public Property TableDisplay As String = String.Empty

    Public ReadOnly Property isNew As Boolean
        Get
            Return ID = 0
        End Get
    End Property

    Public ReadOnly Property isDirty As Boolean
        Get
            Return isNew OrElse _first <> _originalFirst OrElse _last <> _originalLast OrElse
                _code <> _originalCode OrElse _restrict <> _originalRestrict
        End Get
    End Property

    ''' <summary>
    ''' Takes the current values as the ones loaded or saved.
    ''' </summary>
    Friend Sub MarkClean()
        _originalFirst = _first
        _originalLast = _last
        _originalCode = _code
        _originalRestrict = _restrict
        NotifyPropertyChanged("isDirty")
    End Sub

    ''' <summary>
    ''' Removes a saved item's row from the database. A new item has no row, so only True is
    ''' returned.
    ''' </summary>
    Public Function Delete() As Boolean
        If Not isNew Then
            Using dataLayer As New SqlDataAccessLayer
                dataLayer.CreateConnection(ConnectionString, Nothing)
                dataLayer.Query = "G_TELSAVIA_Codes_Delete"
                dataLayer.AddParameter("@ID", ID)
                dataLayer.ExecuteNonQuery()
            End Using
        End If
        Return True
    End Function

    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub
End Class

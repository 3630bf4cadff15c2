''' <summary>
''' Another DataAccessLayerException subtype, distinct from the deadlock one so handlers can tell
''' the cases apart; all three constructors only forward to the base.
''' </summary>
Public Class DataAccessLayerForeignKeyException
    Inherits DataAccessLayerException

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class

''' <summary>
''' Subtype of DataAccessLayerException that callers can catch alone or through the base type; its
''' constructors only forward their arguments.
''' </summary>
Public Class DataAccessLayerLoginException : Inherits DataAccessLayerException

    Public Sub New()
    End Sub

    Public Sub New(
      ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(
      ByVal message As String,
      ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class

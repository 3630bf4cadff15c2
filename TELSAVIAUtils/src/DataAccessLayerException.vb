''' <summary>
''' Base exception for data-access errors; its three constructors only forward the message and inner
''' exception to Exception.
''' </summary>
Public Class DataAccessLayerException : Inherits Exception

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

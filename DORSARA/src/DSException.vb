''' <summary>
''' Raised by SQLClass and SQLClass2 when a statement fails. It keeps the statements that were run
''' and the index of the one that failed, for whoever catches it.
''' </summary>
Public Class DSException
    Inherits Exception

    Public ReadOnly Statements() As String
    Public ReadOnly Index As Integer

    Public Sub New(ByVal aMessage As String, ByVal aStatements() As String, ByVal aIndex As Integer, ByVal aInnerException As Exception)
        MyBase.New(aMessage, aInnerException)
        Statements = aStatements
        Index = aIndex
    End Sub

End Class

''' <summary>
''' Shared module state: a list of strings and one text value.
''' </summary>
Module Parameters
    Public HelloList As New List(Of String)
    Public sendNextData As String = ""
End Module

' Replacement of the ProfilerData library: one profile of a collection exported from DVD Profiler.

''' <summary>
''' A profile, read from the children of one DVD element of the export.
''' </summary>
Public Class clsProfile
    Public Property ID As String
    Public Property ID_Type As String
    Public Property Title As String
End Class

' Replacement of the ProfilerData library: reads a collection exported from DVD Profiler.
Imports System.ComponentModel

''' <summary>
''' Reads an export (root element Collection, one DVD element per profile) in the background.
''' ProgressChanged and RunWorkerCompleted are raised on the thread that called Load.
''' </summary>
Public Class ProData
    Inherits BackgroundWorker

    Public Structure TitleID
        Public Title As String
        Public ID As String
    End Structure

    ''' <summary>
    ''' Every profile of the export, keyed by its ID; filled while loading.
    ''' </summary>
    Public Property ProfilerDictionary As New Dictionary(Of String, clsProfile)
    Public Property TitleList As TitleID() = {}

    ''' <summary>
    ''' Starts reading FileName; progress is reported in percent. Argument is not used.
    ''' </summary>
    Public Sub Load(FileName As String, Argument As String)
        WorkerReportsProgress = True
        RunWorkerAsync(FileName)
    End Sub

    Protected Overrides Sub OnDoWork(e As DoWorkEventArgs)
        Dim DVDs As List(Of XElement) = XDocument.Load(CStr(e.Argument)).Root.Elements("DVD").ToList()
        Dim Titles As New List(Of TitleID)
        Dim Percent As Integer = -1
        For Index As Integer = 0 To DVDs.Count - 1
            Dim Prof As New clsProfile With {
                .ID = CStr(DVDs(Index).Element("ID")),
                .ID_Type = CStr(DVDs(Index).Element("ID_Type")),
                .Title = CStr(DVDs(Index).Element("Title"))
            }
            ProfilerDictionary(Prof.ID) = Prof
            Titles.Add(New TitleID With {.Title = Prof.Title, .ID = Prof.ID})
            ' Progress is reported only when the percentage changes, so large exports do not flood
            ' the caller.
            Dim Done As Integer = (Index + 1) * 100 \ DVDs.Count
            If Done <> Percent Then
                Percent = Done
                ReportProgress(Percent)
            End If
        Next
        TitleList = Titles.ToArray()
    End Sub
End Class

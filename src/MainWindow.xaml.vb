' Lets the user open an XML collection export, looks up each profile's contribution-notes page on
' a web forum, and lists the profiles whose page says no comments were submitted. Loading runs
' through a ProData object that reports progress and completion events. The completion handler
' copies the loaded dictionary and calls Run, which resets the UI and starts the asynchronous
' CheckAllNotes loop. The loop fetches one page at a time through GetContribNotes, so the Abort
' menu can set a shared flag between requests. The finished list can be saved as a flag-set file,
' and closing asks for confirmation while that list is unsaved.
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports ProfilerData

Class MainWindow
   ''' <summary>
   ''' Set by the Abort menu and read at the top of each CheckAllNotes iteration, so an abort takes
   ''' effect after the current request finishes.
   ''' </summary>
   Private m_AbortFlag As Boolean = False
   ''' <summary>
   ''' One client is reused for every lookup instead of one per profile.
   ''' </summary>
   Private m_client As New System.Net.Http.HttpClient
   ''' <summary>
   ''' Taken from the loader when loading completes; its entries are visited in index order by
   ''' CheckAllNotes.
   ''' </summary>
   Private m_Dict As Dictionary(Of String, clsProfile)
   ''' <summary>
   ''' False while found profiles are unsaved; set to true by a confirmed save, or when a check
   ''' finds nothing.
   ''' </summary>
   Private m_FlagsSaved As Boolean
   Private m_List() As ProData.TitleID
   Private m_objData As ProData
   ''' <summary>
   ''' Start of the current check, used for the remaining-time estimate and the total time.
   ''' </summary>
   Private m_Started As Date
   Private Const m_cLookupURL As String = "https://www.invelos.com/Forums.aspx?task=contributionnotes&type=DVD&ProfileUPC="
   ''' <summary>
   ''' Marker text searched for in each fetched page; a page containing it puts the profile on the
   ''' list.
   ''' </summary>
   Private Const m_cNotInDb As String = "No comments have been submitted for this profile"
   Private Const m_cNotInDbFile As String = "NotInDb.lst"

   Private Sub mnuOpen_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpen.Click
      Try
         Dim OFD As New OpenFileDialog
         OFD.Filter = "Profiler exports (*.xml)|*.xml"
         OFD.FilterIndex = 0
         OFD.Title = "Select exported collection"
         If OFD.ShowDialog = True Then
            ' The whole menu stays disabled while loading; the completion handler enables it
            ' again.
            mnuMain.IsEnabled = False
            m_objData = New ProData
            ' A new loader is created for each open, so handlers are attached to that fresh
            ' instance.
            AddHandler m_objData.ProgressChanged, AddressOf objData_ProgressChanged
            AddHandler m_objData.RunWorkerCompleted, AddressOf objData_RunWorkerCompleted
            mnuShowProcessing.Header = "Loading the xml file"
            pbarLoad.Value = 0
            pbarLoad.Maximum = 100
            m_objData.Load(OFD.FileName, "")
         End If
         OFD = Nothing
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   Private Sub objData_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
      mnuShowProcessing.Header = $"Processing {e.ProgressPercentage}%"
      pbarLoad.Value = e.ProgressPercentage
   End Sub

   Private Sub objData_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
      ' The results are copied before the error check, and a cancelled load still goes on to check
      ' whatever profiles were loaded.
      m_Dict = m_objData.ProfilerDictionary
      m_List = m_objData.TitleList
      If e.Error IsNot Nothing Then
         ' An export that cannot be read starts no check.
         mnuShowProcessing.Header = "Loading failed!"
         mnuMain.IsEnabled = True
         clsError.ShowError(e.Error)
         Return
      ElseIf e.Cancelled = True Then
         mnuShowProcessing.Header = "Aborted!"
      Else
         mnuShowProcessing.Header = $"{m_Dict.Count} profiles loaded."
         pbarLoad.Value = 100
      End If
      mnuMain.IsEnabled = True
      Run()
   End Sub

   ''' <summary>
   ''' Projects the remaining time from the average time per profile so far. For example, at Current
   ''' 20 after 40 seconds with Total 120, the average is 2 seconds, so 100 profiles left gives
   ''' 00:03:20. Only indexes that are multiples of 10 are passed in, so the first estimate appears
   ''' at index 20. Before that, an empty string is returned.
   ''' </summary>
   Private Function GetEstimated(Current As Integer, Total As Integer) As String
      Dim Elapsed As TimeSpan
      Dim Estimate As String
      Estimate = String.Empty
      Try
         If Current > 10 Then
            Elapsed = Now - m_Started
            Dim TimeLeft As New TimeSpan(0, 0, 0, CInt((Elapsed.TotalSeconds / Current) * (Total - Current)))
            Dim DoneAt As DateTime = Now + TimeLeft
            Estimate = $"Estimated time remaining {TimeLeft} (Done by {DoneAt.ToLongTimeString()})."
         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
      Return Estimate
   End Function

   Private Sub lbNoContrib_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles lbNoContrib.MouseDoubleClick
      Try
         If lbNoContrib.SelectedIndex >= 0 Then
            ' The Tag of each list item holds the profile ID, which is handed to clsJolie only
            ' when the ping at startup succeeded.
            If clsSettings.UseHttpJolie = True Then
               clsJolie.SelectProfile(CType(CType(lbNoContrib.SelectedItem, ListBoxItem).Tag, String))
            End If
         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   Private Sub MainWindow_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
      Try
         If Me.lbNoContrib.Items.Count > 0 Then
            ' Answering Yes saves the settings and lets the window close. Answering No cancels the
            ' close.
            If Me.m_FlagsSaved = False Then
               Dim SMO As New ShowMessageOptions With {
               .ForeGround = System.Windows.Media.Brushes.Red
               }
               Dim Retval As MessageBoxResult = ShowMessage("Do you want to exit without saving flags?", "", MessageBoxButton.YesNo, MessageBoxImage.Question, SMO, "", True, "MainWindow_Closing")
               If Retval = MessageBoxResult.No Then
                  e.Cancel = True
               Else
                  clsSettings.Save()
               End If
            End If
         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
      Try
         clsSettings.Load()
         ' A returned version of 0.0 is treated as no response. The result is shown in txtTime
         ' until a check overwrites that text.
         If clsJolie.Ping() = New Version(0, 0) Then
            clsSettings.UseHttpJolie = False
            Me.txtTime.Text = "HTTPJolie is NOT available"
         Else
            clsSettings.UseHttpJolie = True
            Me.txtTime.Text = "HTTPJolie is available"
         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   Private Sub mnuAbort_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbort.Click
      m_AbortFlag = True
   End Sub

   Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
      Dim AboutWindow As New winAbout
      AboutWindow.ShowDialog()
   End Sub

   Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
      Me.Close()
   End Sub

   Private Sub mnuFlag_Click(sender As Object, e As RoutedEventArgs) Handles mnuFlag.Click
      Try
         Dim SB As New Text.StringBuilder
         ' Each listed profile's ID goes on its own line of the flag-set text.
         For Index As Integer = 0 To Me.lbNoContrib.Items.Count - 1
            Dim LBI As ListBoxItem = CType(Me.lbNoContrib.Items(Index), ListBoxItem)
            SB.AppendLine(CType(LBI.Tag, String))
         Next
         Dim Settings = Registry.CurrentUser.OpenSubKey("Software\Invelos Software\DVD Profiler")
         Dim FlagSetFolder = Settings?.GetValue("PathFlagSets")
         Settings?.Close()

         Dim SFD As New SaveFileDialog
         SFD.DefaultExt = ".lst"
         SFD.FileName = m_cNotInDbFile
         SFD.Filter = "Flag sets (*.lst)|*.lst"
         ' The dialog opens in the flag-set folder stored in DVD Profiler's registry settings, when
         ' DVD Profiler has stored one.
         SFD.InitialDirectory = CType(FlagSetFolder, String)
         SFD.Title = "Save flag set"
         If SFD.ShowDialog = True Then
            IO.File.WriteAllText(SFD.FileName, SB.ToString)
            ' Only a confirmed save clears the unsaved state; cancelling the dialog keeps the exit
            ' prompt active.
            m_FlagsSaved = True
         End If
         SFD = Nothing
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   Private Sub mnuHelp_Click(sender As Object, e As RoutedEventArgs) Handles mnuHelp.Click
      Try
         Dim HelpName As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "NotInDb.chm")
         If IO.File.Exists(HelpName) Then
            Process.Start(HelpName)
         End If
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   Private Sub mnuSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuSettings.Click
      Try
         Dim SettingsWindow As New winJolieSettings With {.Owner = Me}
         If SettingsWindow.ShowDialog() = True Then clsSettings.Save()
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   Private Sub mnuReset_Click(sender As Object, e As RoutedEventArgs) Handles mnuReset.Click
      RestoreFromNoShow()
   End Sub

   Private Sub mnuTopmost_Click(sender As Object, e As RoutedEventArgs) Handles mnuTopmost.Click
      Me.Topmost = Not Me.Topmost
      mnuTopmost.IsChecked = Me.Topmost
   End Sub

   Private Sub Run()
      Try
         Me.pbarLoad.Value = 0
         ' The maximum is the last index, so the bar fills when the loop reaches the final
         ' profile.
         Me.pbarLoad.Maximum = m_Dict.Count - 1
         ' Results from an earlier check are cleared before the new one starts.
         Me.lbNoContrib.Items.Clear()
         m_Started = Now
         Me.mnuFlag.IsEnabled = False
         ' Open stays disabled until the check ends, so only one check runs at a time.
         Me.mnuOpen.IsEnabled = False
         ' The flag is cleared so that an earlier abort does not stop this new check.
         m_AbortFlag = False
         Me.mnuAbort.IsEnabled = True
         ' CheckAllNotes returns at its first await, so Run finishes while the check continues on
         ' later callbacks.
         CheckAllNotes()
      Catch ex As Exception
         clsError.ShowError(ex)
      End Try
   End Sub

   ''' <summary>
   ''' The loop awaits each lookup in turn, so at most one request is in flight at a time. The UI
   ''' stays responsive between requests, which lets the Abort menu take effect.
   ''' </summary>
   Private Async Sub CheckAllNotes()
      Try
         For Index As Integer = 0 To m_Dict.Count - 1
            If m_AbortFlag = True Then
               Exit For
            End If
            ' Progress and the time estimate are refreshed every tenth profile: at index 0, 10, 20
            ' and so on.
            If Index Mod 10 = 0 Then
               Me.pbarLoad.Value = Index
               Me.txtStatus.Text = $"{Index} of {m_Dict.Count}"
               Me.txtTime.Text = GetEstimated(Index, m_Dict.Count)
            End If
            Dim Prof As clsProfile = m_Dict.Values(Index)
            ' Profiles with a manual ID are skipped and never looked up.
            If Prof.ID_Type = "ManualID" Then Continue For
            Dim pid As String = Prof.ID
            Dim Content As String = Await GetContribNotes(pid)
            If Content.Contains(m_cNotInDb) Then
               Dim LBI As New ListBoxItem With {
               .Content = $"{Prof.Title} [{pid}]",
               .Tag = pid
               }
               Me.lbNoContrib.Items.Add(LBI)
            End If
         Next
         If m_AbortFlag = True Then
            Me.pbarLoad.Value = 0
            Me.txtStatus.Text = "Aborted"
         Else
            Me.pbarLoad.Value = Me.pbarLoad.Maximum
            Me.txtStatus.Text = "Done"
         End If
         ' Elapsed time is rounded to whole seconds; for example, 125.6 seconds is shown as
         ' 00:02:06.
         Dim TotalTime As TimeSpan = TimeSpan.FromSeconds(Math.Round((Now - m_Started).TotalSeconds))
         Me.txtTime.Text = $"Total time {TotalTime}"
         Me.mnuFlag.IsEnabled = True
         Me.mnuAbort.IsEnabled = False
         ' An empty result counts as saved, so closing does not prompt.
         m_FlagsSaved = (Me.lbNoContrib.Items.Count = 0)
      Catch ex As Exception
         clsError.ShowError(ex)
      Finally
         ' Open is enabled again even when the check fails with an exception.
         Me.mnuOpen.IsEnabled = True
      End Try
   End Sub
   ''' <summary>
   ''' Appends the profile ID to the lookup address's query string and returns the page text. On any
   ''' error it returns an empty string, which never contains the marker text.
   ''' </summary>
   Public Async Function GetContribNotes(pid As String) As Task(Of String)
      Try
         Dim URL As String = $"{m_cLookupURL}{pid}"
         Return Await m_client.GetStringAsync(URL)
      Catch ex As Exception
         ' A failed lookup has been shown; the check goes on and the profile is not listed.
         clsError.ShowError(ex)
         Return String.Empty
      End Try
   End Function
End Class

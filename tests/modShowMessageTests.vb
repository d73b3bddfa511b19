Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Checks that RestoreFromNoShow empties the program's own registry key but leaves its Settings
''' subkey. The test saves port 4712 and stores one remembered answer, then resets. It then expects
''' the key to hold no values. Finally, after the port is set to zero, it expects Load to bring back
''' 4712.
''' </summary>
Public Class modShowMessageTests
    <Fact>
    Public Sub ResetNoShowForgetsRememberedAnswersAndKeepsSettings()
        Dim ProgramKey As String = "Software\Erik Lindqvist\NotInDb"
        clsSettings.PortNum = 4712
        clsSettings.Save()
        Using Key As RegistryKey = Registry.CurrentUser.CreateSubKey(ProgramKey)
            ' 6 is MessageBoxResult.Yes, remembered for ShowMessage's ID "" from MainWindow_Closing.
            Key.SetValue("_MainWindow_Closing", 6, RegistryValueKind.DWord)
        End Using
        RestoreFromNoShow()
        Using Key As RegistryKey = Registry.CurrentUser.OpenSubKey(ProgramKey)
            Assert.Empty(Key.GetValueNames())
        End Using
        clsSettings.PortNum = 0
        clsSettings.Load()
        Assert.Equal(4712, clsSettings.PortNum)
    End Sub
End Class

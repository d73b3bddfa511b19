' Shows a modal message dialog and lets the user suppress it, replaying their last answer on later
' calls. ShowMessage reads a stored result from the module's shared registry key and returns it
' without showing anything. When no result is stored, it shows winShowMessage and saves the chosen
' result if the user ticked do-not-show. RestoreFromNoShow clears every stored value so all
' messages appear again.
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports Microsoft.Win32

Module modShowMessage

    ''' <summary>
    ''' Opened, or created if absent, once under the current user's Software hive, in a subkey
    ''' ending with the product name.
    ''' </summary>
    Private RegKey As RegistryKey = Registry.CurrentUser.CreateSubKey($"Software\Erik Lindqvist\{My.Application.Info.ProductName}")


    Private Function GetDoNotShow(Identity As String, RegKey As RegistryKey) As MessageBoxResult
        ' A missing value falls back to None, which ShowMessage treats as not suppressed.
        Return CType(RegKey.GetValue(Identity, MessageBoxResult.None), MessageBoxResult)
    End Function

    Private Sub SetDoNotShow(Identity As String, RegKey As RegistryKey, MessResult As MessageBoxResult)
        RegKey.SetValue(Identity, MessResult, RegistryValueKind.DWord)
    End Sub

    Private Sub SetOptions(WinMess As winShowMessage, Options As ShowMessageOptions)
        If Options IsNot Nothing Then
            WinMess.Owner = Options.Owner
            WinMess.MyFontSize = Options.FontSize
            WinMess.MyFontWeight = Options.FontWeight
            WinMess.MyForeGround = Options.ForeGround
        End If
    End Sub

    Public Sub RestoreFromNoShow()
        For Each ValueName In RegKey.GetValueNames
            RegKey.DeleteValue(ValueName)
        Next
    End Sub

    Public Function ShowMessage(Message As String, Optional Header As String = "", Optional Buttons As MessageBoxButton = MessageBoxButton.OK,
                                Optional Image As MessageBoxImage = MessageBoxImage.None, Optional Options As ShowMessageOptions = Nothing,
                                Optional ID As String = "", Optional AllowNoShow As Boolean = False, <CallerMemberName> Optional Caller As String = Nothing) As MessageBoxResult

        Dim RetVal As MessageBoxResult = MessageBoxResult.None

        ' Example: ID "Save" called from method Close gives "Save_Close"; with no ID, calls from
        ' the same method share one value.
        Dim ValueName = $"{ID}_{Caller}"
        Dim DoNotShow As MessageBoxResult = GetDoNotShow(ValueName, RegKey)

        If DoNotShow = MessageBoxResult.None Then

            Dim dlg As New winShowMessage(Message, Header, Buttons, Image)

            ' SetOptions below replaces this owner when Options is supplied.
            dlg.Owner = Application.Current.MainWindow
            If Header = String.Empty Then
                dlg.Title = Reflection.Assembly.GetExecutingAssembly.GetName.Name
            Else
                dlg.Title = Header
            End If
            dlg.txtTitle.Text = dlg.Title
            dlg.AllowNoShow = AllowNoShow

            SetOptions(dlg, Options)

            ' ShowDialog returns a nullable Boolean; False or Nothing leaves RetVal as None and
            ' stores nothing.
            If dlg.ShowDialog Then
                RetVal = dlg.Result
                If dlg.DoNotShow Then
                    SetDoNotShow(ValueName, RegKey, dlg.Result)
                End If
            End If
        Else
            'Användaren har valt att inte visa denna meddelande igen
            'Alltså ska programmet agera som om användaren klickat på det han/hon klickat förra gången
            RetVal = DoNotShow
        End If

        Return RetVal

    End Function


End Module

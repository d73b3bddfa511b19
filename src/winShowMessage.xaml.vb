' Custom message dialog that mimics MessageBox, showing text, a system icon and a chosen set of
' buttons, with an optional "do not show again" checkbox. The constructor only stores the message,
' buttons and icon. The Loaded handler applies them together with the style properties, so those
' properties and AllowNoShow must be set before the window is shown. A button click records its
' result and the checkbox state in the public fields and closes the dialog.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class winShowMessage
    Private m_FontSize As Integer = 16
    Private m_FontWeight As FontWeight = FontWeights.Normal
    Private m_ForeGround As Brush = Brushes.Black
    Private m_Owner As Window = Application.Current.MainWindow
    Private m_AllowDoNotShow As Boolean
    Private m_Button As MessageBoxButton
    Private m_Image As MessageBoxImage
    Private m_Message As String
    ''' <summary>
    ''' Stays at MessageBoxResult.None if the window is closed without clicking a button.
    ''' </summary>
    Public Result As MessageBoxResult
    Public DoNotShow As Boolean = False
    Public Property AllowNoShow As Boolean
        Get
            Return m_AllowDoNotShow
        End Get
        Set(value As Boolean)
            m_AllowDoNotShow = value
        End Set
    End Property
    Public Property MyFontSize As Integer
        Get
            Return m_FontSize
        End Get
        Set(value As Integer)
            m_FontSize = value
        End Set
    End Property
    Public Property MyFontWeight As FontWeight
        Get
            Return m_FontWeight
        End Get
        Set(value As FontWeight)
            m_FontWeight = value
        End Set
    End Property
    Public Property MyForeGround As Brush
        Get
            Return m_ForeGround
        End Get
        Set(value As Brush)
            m_ForeGround = value
        End Set
    End Property
    Private Property MyOwner As Window
        Get
            Return m_Owner
        End Get
        Set(value As Window)
            m_Owner = value
        End Set
    End Property

    Private Function GetMessageBoxImage(icon As MessageBoxImage) As ImageSource
        ' MessageBoxImage aliases share values (Information equals Asterisk, Warning equals
        ' Exclamation, Error and Stop equal Hand), so these four cases cover every named icon;
        ' None gives Nothing and leaves the image empty.
        Select Case icon
            Case MessageBoxImage.Asterisk
                ' Also Information
                Return IconToImageSource(System.Drawing.SystemIcons.Information)
            Case MessageBoxImage.Exclamation
                ' Also Warning
                Return IconToImageSource(System.Drawing.SystemIcons.Warning)
            Case MessageBoxImage.Hand
                ' Also Error, Stop
                Return IconToImageSource(System.Drawing.SystemIcons.Error)
            Case MessageBoxImage.Question
                Return IconToImageSource(System.Drawing.SystemIcons.Question)
            Case Else
                ' None
                Return Nothing
        End Select
    End Function

    Private Function IconToImageSource(icon As System.Drawing.Icon) As ImageSource
        ' Int32Rect.Empty converts the whole icon rather than a cropped region.
        Return System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(icon.Handle, Int32Rect.Empty,
                                                        BitmapSizeOptions.FromEmptyOptions())
    End Function

    Public Sub New(Message As String, Header As String, Button As MessageBoxButton, Image As MessageBoxImage)
        InitializeComponent()
        m_Message = Message
        m_Button = Button
        m_Image = Image
        Me.Title = Header
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click, btnYes.Click, btnNo.Click, btnCancel.Click
        Dim btn As Button = DirectCast(sender, Button)
        ' EnableButtons sets each button's Tag to its MessageBoxResult, so a click on Yes yields
        ' MessageBoxResult.Yes.
        Result = CType(btn.Tag, MessageBoxResult)
        ' DoNotShow stays False unless AllowNoShow was set before loading.
        If Me.spNoShow.Visibility = Visibility.Visible Then
            If Me.chkNoShow.IsChecked Then DoNotShow = True
        End If
        ' Every button, including Cancel and No, closes with DialogResult True, so callers must
        ' read Result rather than the ShowDialog return value.
        DialogResult = True
    End Sub

    Private Sub EnableButtons(Button As MessageBoxButton)
        Me.btnOK.Tag = MessageBoxResult.OK
        Me.btnYes.Tag = MessageBoxResult.Yes
        Me.btnNo.Tag = MessageBoxResult.No
        Me.btnCancel.Tag = MessageBoxResult.Cancel
        If m_AllowDoNotShow Then Me.spNoShow.Visibility = Visibility.Visible
        ' Buttons are only made visible here, never hidden, so those outside the chosen set keep
        ' whatever visibility they already had.
        Select Case Button
            Case MessageBoxButton.OK
                Me.btnOK.Visibility = Visibility.Visible
            Case MessageBoxButton.OKCancel
                Me.btnOK.Visibility = Visibility.Visible
                Me.btnCancel.Visibility = Visibility.Visible
            Case MessageBoxButton.YesNo
                Me.btnYes.Visibility = Visibility.Visible
                Me.btnNo.Visibility = Visibility.Visible
            Case MessageBoxButton.YesNoCancel
                Me.btnYes.Visibility = Visibility.Visible
                Me.btnNo.Visibility = Visibility.Visible
                Me.btnCancel.Visibility = Visibility.Visible
        End Select

    End Sub

    Private Sub winShowMessage_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        With txtMessage
            .Text = m_Message
            .FontSize = m_FontSize
            .FontWeight = m_FontWeight
            .Foreground = m_ForeGround
        End With
        imgMessage.Source = GetMessageBoxImage(m_Image)
        EnableButtons(m_Button)
    End Sub
End Class

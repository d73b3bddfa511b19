' Holds the styling and owner settings for a message display, each starting from a default: size
' 16, normal weight, black text, owned by the application's main window. The properties read and
' write their backing fields directly, with no validation.
Imports System.Windows
Imports System.Windows.Media

Public Class ShowMessageOptions
    Private m_FontSize As Integer = 16
    Private m_FontWeight As FontWeight = FontWeights.Normal
    Private m_ForeGround As Brush = Brushes.Black
    ''' <summary>
    ''' Captured when the instance is constructed, so a main window assigned afterwards is not
    ''' picked up.
    ''' </summary>
    Private m_Owner As Window = Application.Current.MainWindow

    Public Property FontSize As Integer
        Get
            Return m_FontSize
        End Get
        Set(value As Integer)
            m_FontSize = value
        End Set
    End Property

    Public Property FontWeight As FontWeight
        Get
            Return m_FontWeight
        End Get
        Set(value As FontWeight)
            m_FontWeight = value
        End Set
    End Property

    Public Property ForeGround As Brush
        Get
            Return m_ForeGround
        End Get
        Set(value As Brush)
            m_ForeGround = value
        End Set
    End Property

    Public Property Owner As Window
        Get
            Return m_Owner
        End Get
        Set(value As Window)
            m_Owner = value
        End Set
    End Property

End Class

' Stand-in for the Windows Media Player ActiveX control (AxWMPLib and its WMPLib types), which
' needs COM and does not exist here. It plays nothing: it is a plain control that shows the URL it
' was handed and keeps the play state that the URL, settings.autoStart and Ctlcontrols give it.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace AxWMPLib

    Public Class AxWindowsMediaPlayer
        Inherits Label
        Implements ISupportInitialize

        Public Property OcxState As AxHost.State

        Public ReadOnly Property settings As New WMPLib.IWMPSettings

        Public ReadOnly Property Ctlcontrols As New WMPLib.IWMPControls

        Public ReadOnly Property playState As WMPLib.WMPPlayState
            Get
                Return Ctlcontrols.playState
            End Get
        End Property

        ' A new URL starts playing at once unless settings.autoStart is off; then it waits, ready.
        Public Property URL As String
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
                Ctlcontrols.playState = If(settings.autoStart, WMPLib.WMPPlayState.wmppsPlaying, WMPLib.WMPPlayState.wmppsReady)
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace

Namespace WMPLib

    Public Enum WMPPlayState
        wmppsStopped = 1
        wmppsPlaying = 3
        wmppsReady = 10
    End Enum

    Public Class IWMPSettings
        Public Property autoStart As Boolean = True
    End Class

    Public Class IWMPControls
        Friend playState As WMPPlayState

        Public Sub play()
            playState = WMPPlayState.wmppsPlaying
        End Sub

        Public Sub [stop]()
            playState = WMPPlayState.wmppsStopped
        End Sub
    End Class

End Namespace

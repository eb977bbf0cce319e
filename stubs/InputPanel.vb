' Stand-in for the device's soft input panel (Microsoft.WindowsCE.Forms.InputPanel). This host has
' no soft keyboard: Enabled stays False unless it is set, setting it to a new value raises
' EnabledChanged, and VisibleDesktop is the screen's working area.
Namespace Microsoft.WindowsCE.Forms

    Public Class InputPanel
        Inherits System.ComponentModel.Component

        Private m_bEnabled As Boolean

        Public Event EnabledChanged As EventHandler

        Public Property Enabled() As Boolean
            Get
                Return m_bEnabled
            End Get
            Set(ByVal Value As Boolean)
                If Value <> m_bEnabled Then
                    m_bEnabled = Value
                    RaiseEvent EnabledChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        Public ReadOnly Property VisibleDesktop() As Rectangle
            Get
                Return Screen.PrimaryScreen.WorkingArea
            End Get
        End Property
    End Class

End Namespace

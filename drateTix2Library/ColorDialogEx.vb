''' <summary>
''' Picks a colour with WinForms' ColorDialog, starting from SelColor. SelColor is Color.Empty
''' when the dialog is cancelled.
''' </summary>
Public Class ColorDialogEx
    Implements IDisposable
    Private m_Dialog As New ColorDialog
    Private m_SelColor As Color
    Private m_WindowState As FormWindowState

    Public Property SelColor() As Color
        Get
            Return m_SelColor
        End Get
        Set(ByVal Value As Color)
            m_SelColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Only kept: the WinForms dialog has no window state.
    ''' </summary>
    Public Property WindowState() As FormWindowState
        Get
            Return m_WindowState
        End Get
        Set(ByVal Value As FormWindowState)
            m_WindowState = Value
        End Set
    End Property

    Public Function ShowDialog() As DialogResult
        m_Dialog.Color = m_SelColor
        ShowDialog = m_Dialog.ShowDialog()
        If ShowDialog = DialogResult.OK Then m_SelColor = m_Dialog.Color Else m_SelColor = Color.Empty
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Dialog.Dispose()
    End Sub

End Class

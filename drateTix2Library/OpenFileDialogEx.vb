''' <summary>
''' Picks a file with WinForms' OpenFileDialog. FileName is "" when the dialog is cancelled.
''' </summary>
Public Class OpenFileDialogEx
    Implements IDisposable
    Private m_Dialog As New OpenFileDialog
    Private m_Filter As String
    Private m_currentPath As String
    Private m_FileName As String = String.Empty
    Private m_WindowState As FormWindowState

    ''' <summary>
    ''' A pattern such as "*.*".
    ''' </summary>
    Public Property Filter() As String
        Get
            Return m_Filter
        End Get
        Set(ByVal Value As String)
            m_Filter = Value
        End Set
    End Property
    ''' <summary>
    ''' The folder the dialog opens in; after a pick, the folder of the picked file.
    ''' </summary>
    Public Property currentPath() As String
        Get
            Return m_currentPath
        End Get
        Set(ByVal Value As String)
            m_currentPath = Value
        End Set
    End Property
    Public ReadOnly Property FileName() As String
        Get
            Return m_FileName
        End Get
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
        m_Dialog.Filter = m_Filter & "|" & m_Filter
        m_Dialog.InitialDirectory = m_currentPath
        m_Dialog.FileName = String.Empty
        m_FileName = String.Empty
        ShowDialog = m_Dialog.ShowDialog()
        If ShowDialog = DialogResult.OK Then
            m_FileName = m_Dialog.FileName
            m_currentPath = System.IO.Path.GetDirectoryName(m_FileName)
        End If
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Dialog.Dispose()
    End Sub

End Class

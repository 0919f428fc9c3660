' Describes one file entry by an integer type code, full path, name, lowercased extension, a
' Rectangle and an icon with a colour sampled from it. Both constructors derive Ext only when the
' type code is nonzero. With zero, the first constructor leaves Name and Ext as Nothing, and the
' second leaves Ext as Nothing. Setting Icon resets IconTrasp, so any other colour must be
' assigned afterwards.
Imports System.Drawing.Imaging
Imports System.IO

Public Class MyFile
    Private m_Type As Integer
    Private m_Name As String
    Private m_FullPath As String
    Private m_Ext As String
    Private m_Rect As Rectangle
    Private m_Icon As Bitmap
    Private m_IconTrasp As Color

    Public Property Type() As Integer
        Get
            Return m_Type
        End Get
        Set(ByVal Value As Integer)
            m_Type = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property
    Public Property FullPath() As String
        Get
            Return m_FullPath
        End Get
        Set(ByVal Value As String)
            m_FullPath = Value
        End Set
    End Property
    Public Property Ext() As String
        Get
            Return m_Ext
        End Get
        Set(ByVal Value As String)
            m_Ext = Value
        End Set
    End Property
    Public Property Rect() As Rectangle
        Get
            Return m_Rect
        End Get
        Set(ByVal Value As Rectangle)
            m_Rect = Value
        End Set
    End Property
    Public Property Icon() As Bitmap
        Get
            Return m_Icon
        End Get
        Set(ByVal Value As Bitmap)
            m_Icon = Value
            ' This reads pixel (0,0), so the assigned bitmap must be non-Nothing and at least one
            ' pixel in size. Any earlier IconTrasp value is overwritten.
            m_IconTrasp = m_Icon.GetPixel(0, 0)
        End Set
    End Property
    Public Property IconTrasp() As Color
        Get
            Return m_IconTrasp
        End Get
        Set(ByVal Value As Color)
            m_IconTrasp = Value
        End Set
    End Property

    Public Sub New(ByVal TypeFile As Integer, ByVal FullPathFile As String)
        m_Type = TypeFile
        m_FullPath = FullPathFile
        If Not (m_Type = 0) Then
            m_Name = System.IO.Path.GetFileName(m_FullPath)
            ' For example, a full path ending in Report.PDF gives Name Report.PDF and Ext .pdf. A
            ' name without a dot gives an empty Ext.
            m_Ext = System.IO.Path.GetExtension(m_Name).ToLower
        End If
    End Sub
    Public Sub New(ByVal TypeFile As Integer, ByVal FullPathFile As String, ByVal NameFile As String)
        m_Type = TypeFile
        m_FullPath = FullPathFile
        m_Name = NameFile
        If Not (m_Type = 0) Then
            ' Ext comes from the supplied name, not from FullPathFile, so the two can disagree.
            m_Ext = System.IO.Path.GetExtension(m_Name).ToLower()
        End If
    End Sub

End Class

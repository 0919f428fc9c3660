' Holds one contact as a name, a number-type label and a number, plus a Rectangle that callers
' assign separately. The constructor fills only the three strings.
Imports System.Drawing.Imaging

Public Class MyContact
    Private m_Name As String
    Private m_TypeN As String
    Private m_Number As String
    Private m_Rect As Rectangle

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
    Public Property TypeN() As String
        Get
            Return m_TypeN
        End Get
        Set(ByVal value As String)
            m_TypeN = value
        End Set
    End Property
    Public Property Number() As String
        Get
            Return m_Number
        End Get
        Set(ByVal value As String)
            m_Number = value
        End Set
    End Property
    Public Property Rect() As Rectangle
        Get
            Return m_Rect
        End Get
        Set(ByVal value As Rectangle)
            m_Rect = value
        End Set
    End Property

    ''' <summary>
    ''' Rect is not set here, so it keeps the default Rectangle, with zero location and size, until
    ''' a caller assigns it.
    ''' </summary>
    Public Sub New(ByVal Nam As String, ByVal TypeNumb As String, ByVal Numb As String)
        m_Name = Nam
        m_TypeN = TypeNumb
        m_Number = Numb
    End Sub
End Class

''' <summary>
''' One icon of the Icons page. Name to OpenAnimationColor are saved in the settings file; the
''' bitmaps and rectangles live only while the program runs.
''' </summary>
Public Class MyIcon
    ''' <summary>
    ''' Name through LinkArgs are read from the attributes of an Icon element by the Settings
    ''' constructor and written back as the same attributes by Settings.Save.
    ''' </summary>
    Private m_Name As String = String.Empty
    Private m_Type As String = String.Empty
    ''' <summary>
    ''' A file name under Config.DirGfx; InitializeIcons loads BitmapImage from it only when it is
    ''' not empty.
    ''' </summary>
    Private m_Image As String = String.Empty
    Private m_Link As String = String.Empty
    Private m_LinkArgs As String = String.Empty
    Private m_OpenAnimation As Boolean
    ''' <summary>
    ''' Kept in the file as the Integer of ToArgb and rebuilt with Color.FromArgb, so the alpha
    ''' value survives a save and load.
    ''' </summary>
    Private m_OpenAnimationColor As Color
    ''' <summary>
    ''' Replaced on each InitializeIcons: the old bitmap goes to Utility.DestroyBmp, then a new one
    ''' is loaded at IconSize if Image is set.
    ''' </summary>
    Private m_BitmapImage As Bitmap
    Private m_BitmapName As Bitmap
    ''' <summary>
    ''' Set from the top-left pixel of BitmapImage, and left as it was when there is no bitmap.
    ''' </summary>
    Private m_TraspColor As Color
    ''' <summary>
    ''' The icon's rectangle inside its page: icons at the same index modulo NumIconsXPage on
    ''' different pages get the same rectangle.
    ''' </summary>
    Private m_Position As Rectangle
    ''' <summary>
    ''' Reset to Position by every InitializeIcons.
    ''' </summary>
    Private m_MovePosition As Rectangle

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property
    Public Property Type() As String
        Get
            Return m_Type
        End Get
        Set(ByVal Value As String)
            m_Type = Value
        End Set
    End Property
    Public Property Image() As String
        Get
            Return m_Image
        End Get
        Set(ByVal Value As String)
            m_Image = Value
        End Set
    End Property
    Public Property Link() As String
        Get
            Return m_Link
        End Get
        Set(ByVal Value As String)
            m_Link = Value
        End Set
    End Property
    Public Property LinkArgs() As String
        Get
            Return m_LinkArgs
        End Get
        Set(ByVal Value As String)
            m_LinkArgs = Value
        End Set
    End Property
    Public Property OpenAnimation() As Boolean
        Get
            Return m_OpenAnimation
        End Get
        Set(ByVal Value As Boolean)
            m_OpenAnimation = Value
        End Set
    End Property
    Public Property OpenAnimationColor() As Color
        Get
            Return m_OpenAnimationColor
        End Get
        Set(ByVal Value As Color)
            m_OpenAnimationColor = Value
        End Set
    End Property
    Public Property BitmapImage() As Bitmap
        Get
            Return m_BitmapImage
        End Get
        Set(ByVal Value As Bitmap)
            m_BitmapImage = Value
        End Set
    End Property
    Public Property BitmapName() As Bitmap
        Get
            Return m_BitmapName
        End Get
        Set(ByVal Value As Bitmap)
            m_BitmapName = Value
        End Set
    End Property
    Public Property TraspColor() As Color
        Get
            Return m_TraspColor
        End Get
        Set(ByVal Value As Color)
            m_TraspColor = Value
        End Set
    End Property
    Public Property Position() As Rectangle
        Get
            Return m_Position
        End Get
        Set(ByVal Value As Rectangle)
            m_Position = Value
        End Set
    End Property
    Public Property MovePosition() As Rectangle
        Get
            Return m_MovePosition
        End Get
        Set(ByVal Value As Rectangle)
            m_MovePosition = Value
        End Set
    End Property

End Class

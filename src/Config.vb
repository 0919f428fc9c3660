''' <summary>
''' Holds shared settings and drawing resources as public module fields with no logic, so any code
''' in the project reads and writes them directly without an instance. Each field starts at its
''' type's default (Nothing, False or zero) until other code assigns it.
''' </summary>
Module Config

    ''' <summary>
    ''' A Date defaults to the minimum Date value, not Nothing, so a null check cannot detect that
    ''' it was never set.
    ''' </summary>
    Public DateScad As Date
    Public DirProgram As String
    Public DirGfx As String
    Public DirIconsCache As String
    Public DirContactsCache As String

    Public VersionProgram As String
    Public Minimize As Boolean

    'cfg
    Public OpenAnim As Boolean
    Public Link As String
    Public LinkArgs As String
    ''' <summary>
    ''' Brush fields stay Nothing until created, and drawing with one before then throws
    ''' NullReferenceException.
    ''' </summary>
    Public OpenAnimColor As System.Drawing.SolidBrush
    Public CloseAnim As Boolean

    'Web
    Public Const PayPalLink As String = "https://www.paypal.com/cgi-bin/webscr?cmd=_donations&business=donate%2eapp%40example%2ecom&item_name=drateTix&no_shipping=1&tax=0&currency_code=EUR&lc=IT&bn=PP%2dDonationsBF&charset=UTF%2d8"
    ''' <summary>
    ''' Both addresses are Const, so they are fixed at compile time and cannot be reassigned.
    ''' </summary>
    Public Const MyWebsite As String = "http://www.mobileapps.example"

    'Menu Cfg
    Public TaskBar As Boolean
    Public DimScale As Single
    Public ia As System.Drawing.Imaging.ImageAttributes

    'Operations
    Public SettingsOps As drateTix2Library.Settings
    Public FontName As String
    Public AnimationsSpeed As Integer
    ''' <summary>
    ''' The fields suffixed 1 and 2 form two parallel sets, each a rectangle, a text and a pushed
    ''' flag.
    ''' </summary>
    Public MenuRect1 As Rectangle
    Public MenuRect2 As Rectangle
    Public MenuTxt1 As String
    Public MenuTxt2 As String
    Public MenuPushed1 As Boolean
    Public MenuPushed2 As Boolean
    Public PushIcons As Boolean

    'Gestione eventi
    Public OutSess As Microsoft.WindowsMobile.PocketOutlook.OutlookSession

    'Startup
    Public InfoStartTextShow As Boolean
    Public InfoStartBackBmp As System.Drawing.Bitmap
    Public InfoStartPos As Integer
    Public InfoStartTimer As Integer
    Public InfoStartText As String

    'Custom Colors
    Public brsBlack As System.Drawing.SolidBrush
    Public brsWhite As System.Drawing.SolidBrush
    Public brsGray As System.Drawing.SolidBrush
    Public brsLavender As System.Drawing.SolidBrush
    Public brsGreenYellow As System.Drawing.SolidBrush
    Public brsSteelBlue As System.Drawing.SolidBrush

    'Realtime
    Public NotifyLittleBmp As Bitmap
    Public NotifyBigBmp As Bitmap
    Public FntNotify As Font

    'Calendar
    Public TextColorCalCenter As SolidBrush
    Public TextSizeCalCenter As Integer
    Public TextColorCalTop As SolidBrush
    Public TextSizeCalTop As Integer

End Module

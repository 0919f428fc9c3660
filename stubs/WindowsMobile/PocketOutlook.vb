' Stand-in for Microsoft.WindowsMobile.PocketOutlook (OutlookSession, its contacts and Contact).

Namespace Global.Microsoft.WindowsMobile.PocketOutlook

    ''' <summary>
    ''' Loads the contacts from the text file named by PHONE_CONTACTS, one contact a line:
    ''' FileAs and the eight numbers, ';' between them. No variable or no file: no contacts.
    ''' </summary>
    Public Class OutlookSession
        Private m_Contacts As New ContactFolder

        ''' <summary>
        ''' The real OutlookSession reads the device's Outlook Mobile contacts. This stub reads them
        ''' instead from the text file named by PHONE_CONTACTS.
        ''' </summary>
        Public Sub New()
            Dim FilePath As String = Environment.GetEnvironmentVariable("PHONE_CONTACTS")
            If FilePath <> String.Empty AndAlso IO.File.Exists(FilePath) Then
                For Each Line As String In IO.File.ReadAllLines(FilePath)
                    m_Contacts.Items.Add(New Contact(Line.Split(";"c)))
                Next
            End If
        End Sub

        Public ReadOnly Property Contacts() As ContactFolder
            Get
                Return m_Contacts
            End Get
        End Property
    End Class

    Public Class ContactFolder
        Private m_Items As New List(Of Contact)

        Public ReadOnly Property Items() As List(Of Contact)
            Get
                Return m_Items
            End Get
        End Property
    End Class

    ''' <summary>
    ''' FileAs and the eight numbers in the file's order; a missing field is "".
    ''' </summary>
    Public Class Contact
        Private m_Fields(8) As String

        Friend Sub New(ByVal Fields() As String)
            For i As Integer = 0 To 8
                If i < Fields.Length Then m_Fields(i) = Fields(i) Else m_Fields(i) = ""
            Next
        End Sub

        Public ReadOnly Property FileAs() As String
            Get
                Return m_Fields(0)
            End Get
        End Property
        ''' <summary>
        ''' These properties are read-only here, whereas the real Contact lets them be set.
        ''' </summary>
        Public ReadOnly Property MobileTelephoneNumber() As String
            Get
                Return m_Fields(1)
            End Get
        End Property
        Public ReadOnly Property BusinessTelephoneNumber() As String
            Get
                Return m_Fields(2)
            End Get
        End Property
        Public ReadOnly Property Business2TelephoneNumber() As String
            Get
                Return m_Fields(3)
            End Get
        End Property
        Public ReadOnly Property CarTelephoneNumber() As String
            Get
                Return m_Fields(4)
            End Get
        End Property
        Public ReadOnly Property CompanyTelephoneNumber() As String
            Get
                Return m_Fields(5)
            End Get
        End Property
        Public ReadOnly Property HomeTelephoneNumber() As String
            Get
                Return m_Fields(6)
            End Get
        End Property
        Public ReadOnly Property Home2TelephoneNumber() As String
            Get
                Return m_Fields(7)
            End Get
        End Property
        Public ReadOnly Property RadioTelephoneNumber() As String
            Get
                Return m_Fields(8)
            End Get
        End Property
    End Class

End Namespace

' Stand-in for Microsoft.WindowsMobile.Status.SystemState (the phone's state), read from the registry.

Namespace Global.Microsoft.WindowsMobile.Status

    ''' <summary>
    ''' Each property reads the value of its own name under HKEY_CURRENT_USER\System\State,
    ''' stored as a string or a DWORD; a missing value gives 0 or "".
    ''' </summary>
    Public Class SystemState

        Public Shared ReadOnly Property PhoneOperatorName() As String
            Get
                Return GetState("PhoneOperatorName")
            End Get
        End Property
        Public Shared ReadOnly Property PhoneMissedCalls() As Integer
            Get
                Return Val(GetState("PhoneMissedCalls"))
            End Get
        End Property
        Public Shared ReadOnly Property MessagingSmsUnread() As Integer
            Get
                Return Val(GetState("MessagingSmsUnread"))
            End Get
        End Property
        Public Shared ReadOnly Property MessagingMmsUnread() As Integer
            Get
                Return Val(GetState("MessagingMmsUnread"))
            End Get
        End Property
        Public Shared ReadOnly Property MessagingVoiceMailTotalUnread() As Integer
            Get
                Return Val(GetState("MessagingVoiceMailTotalUnread"))
            End Get
        End Property
        Public Shared ReadOnly Property MessagingTotalEmailUnread() As Integer
            Get
                Return Val(GetState("MessagingTotalEmailUnread"))
            End Get
        End Property
        Public Shared ReadOnly Property TasksActive() As Integer
            Get
                Return Val(GetState("TasksActive"))
            End Get
        End Property
        ''' <summary>Battery level in percent, 0..100.</summary>
        Public Shared ReadOnly Property PowerBatteryStrength() As Integer
            Get
                Return Val(GetState("PowerBatteryStrength"))
            End Get
        End Property
        ''' <summary>Signal strength in percent, 0..100.</summary>
        Public Shared ReadOnly Property PhoneSignalStrength() As Integer
            Get
                Return Val(GetState("PhoneSignalStrength"))
            End Get
        End Property

        Private Shared Function GetState(ByVal Name As String) As String
            Return "" & Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\System\State", Name, "")
        End Function

    End Class

End Namespace

' Stand-in for Microsoft.WindowsMobile.Telephony.Phone: prints the call instead of dialling.

Namespace Global.Microsoft.WindowsMobile.Telephony

    Public Class Phone

        ''' <summary>
        ''' Writes "Calling number" on standard output; showPrompt is ignored.
        ''' </summary>
        Public Sub Talk(ByVal number As String, ByVal showPrompt As Boolean)
            Console.WriteLine("Calling " & number)
        End Sub

    End Class

End Namespace

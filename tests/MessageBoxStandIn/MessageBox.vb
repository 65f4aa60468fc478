' Test stand-in for WPF's System.Windows.MessageBox (no part of any program, and no program references it): it shows
' nothing, records what would have been shown so that a test can read the message, and answers with Answer.
Namespace System.Windows
    Public Enum MessageBoxButton
        OK = 0
        OKCancel = 1
        YesNoCancel = 3
        YesNo = 4
    End Enum

    Public Enum MessageBoxImage
        None = 0
        Hand = 16
        [Stop] = 16
        [Error] = 16
        Question = 32
        Exclamation = 48
        Warning = 48
        Asterisk = 64
        Information = 64
    End Enum

    Public Enum MessageBoxResult
        None = 0
        OK = 1
        Cancel = 2
        Yes = 6
        No = 7
    End Enum

    Public NotInheritable Class MessageBox
        ''' <summary>The texts shown, oldest first.</summary>
        Public Shared ReadOnly Shown As New Collections.Generic.List(Of String)
        ''' <summary>What every Show returns.</summary>
        Public Shared Answer As MessageBoxResult = MessageBoxResult.OK

        Public Shared Function Show(messageBoxText As String) As MessageBoxResult
            Shown.Add(messageBoxText)
            Return Answer
        End Function

        Public Shared Function Show(messageBoxText As String, caption As String) As MessageBoxResult
            Return Show(messageBoxText)
        End Function

        Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton) As MessageBoxResult
            Return Show(messageBoxText)
        End Function

        Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage) As MessageBoxResult
            Return Show(messageBoxText)
        End Function

        Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage, defaultResult As MessageBoxResult) As MessageBoxResult
            Return Show(messageBoxText)
        End Function
    End Class
End Namespace

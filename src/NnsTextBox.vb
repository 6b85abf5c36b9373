Namespace NnsTextBox

    ''' <summary>
    ''' The dialog's input box.
    ''' </summary>
    Public Class NnsTextBox
        Inherits TextBox
    End Class

End Namespace

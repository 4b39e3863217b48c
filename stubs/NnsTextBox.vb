' Stand-in for the company's numeric text box (NnsTextBox.NnsTextBox): a plain TextBox here, as
' nothing beyond the TextBox members is called.
Namespace NnsTextBox

    Public Class NnsTextBox
        Inherits TextBox
    End Class

End Namespace

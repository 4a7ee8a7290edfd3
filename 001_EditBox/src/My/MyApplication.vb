' Partial My application class contributing an empty parameterless constructor.
Namespace My
    Partial Friend Class MyApplication

        Public Sub New()
        End Sub

    End Class
End Namespace

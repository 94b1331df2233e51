' Declares the My namespace application class with an empty constructor.
Namespace My

    Partial Friend Class MyApplication

        Public Sub New()
        End Sub

    End Class

End Namespace

' Empty placeholder class with no members or behaviour.
Namespace Templates
Public Class TemplateClass

End Class
End Namespace

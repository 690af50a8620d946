' Abstract pattern-item base whose constructor also assigns the given Pattern.
Namespace Project
Public MustInherit Class IntermediateItem
    Inherits PatternItem

#Region "Constructors"
    Sub New(ByVal Pattern As Pattern)
        MyBase.New(Pattern)
        Me.Pattern = Pattern
    End Sub
#End Region

End Class
End Namespace

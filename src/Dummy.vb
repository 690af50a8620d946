''' <summary>
''' An empty class whose blank DesignerCategory makes the designer open its file as code.
''' </summary>
<System.ComponentModel.DesignerCategory("")>
Friend Class Dummy

End Class

''' <summary>
''' An empty class body: this form declares no fields, handlers or methods.
''' </summary>
Public Class Form2

End Class

''' <summary>
''' Declares a public class whose body defines no fields, methods or event handlers.
''' </summary>
Public Class frmAgg

End Class

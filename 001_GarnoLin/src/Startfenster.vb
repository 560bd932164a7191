''' <summary>
''' Declares Startfenster as a public class whose body is empty.
''' </summary>
Public Class Startfenster

End Class

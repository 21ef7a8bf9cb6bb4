''' <summary>
''' Declares a public class whose body adds no members, fields or behavior.
''' </summary>
Public Class XtraForm1

End Class

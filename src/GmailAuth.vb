''' <summary>
''' A public class with no fields, properties or methods.
''' </summary>
Public Class GmailAuth

End Class

''' <summary>
''' Declares a public class named nc_command that has no members.
''' </summary>
Public Class nc_command
End Class

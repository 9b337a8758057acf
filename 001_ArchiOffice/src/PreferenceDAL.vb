''' <summary>
''' Declares no members, so only the implicit public default constructor exists.
''' </summary>
Public Class PreferenceDAL
End Class

''' <summary>
''' Shows a web page when the system cannot open the link itself (OpenURL).
''' </summary>
Public Class Browser
End Class

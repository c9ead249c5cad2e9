' Declares an empty public class that is hidden from COM.
Imports System.Runtime.InteropServices

<ComVisible(False)> _
Public Class tpdxApp
End Class

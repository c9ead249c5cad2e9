Imports System.Runtime.InteropServices

''' <summary>
''' Base of the wizard's stage panels. Each stage page holds one as its first control; frmHost
''' calls Initialise when the page is about to show and ValidatePage before leaving it with Next.
''' </summary>
<ComVisible(False)> _
Public Class pnlBase
    Inherits UserControl

    ''' <summary>
    ''' Fills the panel from the current project. A stage without anything to prepare succeeds.
    ''' </summary>
    Public Overridable Function Initialise() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' False keeps the wizard on this page. A stage without checks lets it move on.
    ''' </summary>
    Public Overridable Function ValidatePage() As Boolean
        Return True
    End Function

End Class

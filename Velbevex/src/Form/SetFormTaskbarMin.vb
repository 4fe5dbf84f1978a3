' Calling SetForm leaves the given form unchanged, since the method body has no statements.
Imports System.Windows.Forms
Namespace Form
Public Class SetFormTaskbarMin
    Public Shared Sub SetForm(ByVal ls_form As System.Windows.Forms.Form)
    End Sub
End Class
End Namespace

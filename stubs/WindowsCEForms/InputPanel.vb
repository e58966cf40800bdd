' Stand-in for Microsoft.WindowsCE.Forms.InputPanel, the Windows CE soft keyboard: a plain
' Component, as a desktop has a real keyboard.
Namespace Microsoft.WindowsCE.Forms
    Public Class InputPanel
        Inherits System.ComponentModel.Component
    End Class
End Namespace

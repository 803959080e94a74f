' Stand-in for the commercial C1 control library (C1.Win.C1Input, C1.Win.C1SuperTooltip) that the form
' designers use: plain WinForms controls with the members the designers set.

Namespace C1.Win.C1Input
    Public Enum VisualStyle
        Office2007Blue
    End Enum

    Public Class C1Button
        Inherits Button
        Implements ISupportInitialize

        Public Property VisualStyleBaseStyle As VisualStyle

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout()
        End Sub
    End Class
End Namespace

Namespace C1.Win.C1SuperTooltip
    Public Class C1SuperLabel
        Inherits Label
    End Class
End Namespace

' Stand-in for ComponentOne's C1.Win.C1Input, which cannot be had here: C1Button as a plain Windows
' Forms button that also takes part in ISupportInitialize, with a visual style setting.
Imports System.ComponentModel

Namespace C1.Win.C1Input

    Public Enum VisualStyle
        ThemeAware
        Office2007Blue
    End Enum

    Public Class C1Button
        Inherits Button
        Implements ISupportInitialize

        Public Property VisualStyleBaseStyle As VisualStyle

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

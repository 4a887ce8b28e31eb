' Stand-in for the theme controller C1.Win.Themes.C1ThemeController, written from DalroDex's
' designer code, not from the vendor's library. Themes are cosmetic: the stand-in applies none,
' so every control keeps the colours its form gives it.
Imports System.ComponentModel

Namespace C1.Win.Themes

    Public Class C1ThemeController
        Inherits Component
        Implements ISupportInitialize

        ''' <summary>Name of the default theme; kept, not applied.</summary>
        Public Property Theme As String

        ''' <summary>Names a theme for a control; no theme is applied, so the control is left as it is.</summary>
        Public Sub SetTheme(control As Control, theme As String)
        End Sub

        ' Nothing to defer while the designer code runs: no theme is ever applied.
        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Private Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

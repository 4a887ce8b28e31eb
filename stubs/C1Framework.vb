' Stand-in for C1BitmapIcon (namespace C1.Framework), written from the ribbon
' designer code of DalroDex, not from the vendor's library: an icon of a given size that the
' ribbon items keep in their IconSet and draw.
Namespace C1.Framework

    Public Class C1BitmapIcon
        Public ReadOnly Property Size As Size
        Public ReadOnly Property Image As Image

        ''' <summary>An icon from an image (name and transparent colour are not needed to draw it).</summary>
        Public Sub New(name As String, size As Size, color As Color, image As Image)
            _Size = size
            _Image = image
        End Sub

        ''' <summary>An icon from an image file; a file that is not there gives an icon with no image.</summary>
        Public Sub New(name As String, size As Size, color As Color, path As String, index As Integer)
            _Size = size
            If IO.File.Exists(path) Then _Image = Image.FromFile(path)
        End Sub
    End Class

End Namespace

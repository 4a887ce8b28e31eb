''' <summary>
''' Holds the settings for one mesh, set once in the constructor and read back through read-only
''' members: the point list, the regions, the mesh and element kinds, a grading factor, an
''' approximate element count and a reference image. The point and region lists are stored and
''' returned as the same references, so code that edits Punti or Regioni changes this mesh's data
''' too.
''' </summary>
Public Class MeshClass
    Private _Punti As List(Of System.Drawing.PointF)
    Private _Regioni As List(Of Regione)

    Private _MeshType As MeshTypes
    Public ReadOnly ElementType As ElementTypes

    Private _FattoreGradazione As Single

    Private _NElementiApprossimativo As Integer

    Private _ImmagineDiRiferimento As ImmagineRaster

    Sub New(punti As List(Of System.Drawing.PointF), regioni As List(Of Regione), meshType As MeshTypes, elementType As ElementTypes, fattoreGradazione As Single, nElementiApprossimativo As Integer, immagineDiRiferimento As ImmagineRaster)

        ' The lists are kept as given, with no copy and no null check.
        _Punti = punti
        _Regioni = regioni
        _MeshType = meshType
        ' Me. is needed because VB ignores case, so the parameter hides the field; a ReadOnly
        ' field can only be assigned in the constructor.
        Me.ElementType = elementType
        _FattoreGradazione = fattoreGradazione
        _NElementiApprossimativo = nElementiApprossimativo
        _ImmagineDiRiferimento = immagineDiRiferimento
    End Sub

    Public ReadOnly Property Punti As List(Of System.Drawing.PointF)
        Get
            Return _Punti
        End Get
    End Property
    Public ReadOnly Property Regioni As List(Of Regione)
        Get
            Return _Regioni
        End Get
    End Property
    Public ReadOnly Property MeshType As MeshTypes
        Get
            Return _MeshType
        End Get
    End Property
    Public ReadOnly Property FattoreGradazione As Single
        Get
            Return _FattoreGradazione
        End Get
    End Property
    Public ReadOnly Property NElementiApprossimativo As Integer
        Get
            Return _NElementiApprossimativo
        End Get
    End Property
    Public ReadOnly Property ImmagineDiRiferimento As ImmagineRaster
        Get
            Return _ImmagineDiRiferimento
        End Get
    End Property

    Public Enum ElementTypes
        TriangoloCon3Nodi
        TriangoloCon6Nodi
    End Enum

    Public Enum MeshTypes
        Graduato
        Uniforme
    End Enum
End Class

Imports DaltaBex
''' <summary>
''' Rappresenta un nodo fisso perpendicolare che inizia allo 0 e si estende fino alla profondità della falda reale per immagine sopra.
''' </summary>
Public Class NodoFalda
    Implements IConFaseDoppia

    ''' <summary>
    ''' Stored as coordinates rather than a node id, so the point is not tied to mesh numbering. X
    ''' and Y stay writable after construction.
    ''' </summary>
    Public Property X As Single
    Public Property Y As Single

    Private _FaseInizio As Integer
    Private _FaseFine As Integer
    ''' <summary>
    ''' Seleccione the first phase where the point load will work.
    ''' </summary>
    ''' <returns></returns>
    Public Property FaseInizio As Integer Implements IConFaseDoppia.FaseInizio
        Get
            Return _FaseInizio
        End Get
        Set
            _FaseInizio = Value
        End Set
    End Property
    ''' <summary>
    ''' Select last phase where the point load will work.
    ''' </summary>
    ''' <returns></returns>
    Public Property FaseFine As Integer Implements IConFaseDoppia.FaseFine
        Get
            Return _FaseFine
        End Get
        Set
            _FaseFine = Value
        End Set
    End Property

    Public Sub New(ByVal x As Single, ByVal y As Single, ByVal faseInizio As Integer, faseFine As Integer)
        Me.X = x
        Me.Y = y
        Me.FaseInizio = faseInizio
        Me.FaseFine = faseFine
    End Sub
End Class

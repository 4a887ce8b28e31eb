' Vincolo di spostamento
Public Class SpostamentoAssegnato
    Implements IConFaseDoppia

    Public ReadOnly Property NodeId As Integer
    ''' <summary>
    ''' Each axis has its own free flag alongside its value, and the value is stored even when the
    ''' flag is True.
    ''' </summary>
    Public ReadOnly Property XFree As Boolean
    Public ReadOnly Property X As Single
    Public ReadOnly Property YFree As Boolean
    Public ReadOnly Property Y As Single
    Public Property FaseInizio As Integer Implements IConFaseDoppia.FaseInizio
    Public Property FaseFine As Integer Implements IConFaseDoppia.FaseFine


    ''' <summary>
    ''' Node and per-axis values are set only here and stay fixed afterwards, while the phase bounds
    ''' remain writable.
    ''' </summary>
    Public Sub New(NodeId As Integer, xFree As Boolean, x As Single, yFree As Boolean, y As Single, faseInizio As Integer, faseFine As Integer)
        Me._NodeId = NodeId
        Me._XFree = xFree
        Me._X = x
        Me._YFree = yFree
        Me._Y = y
        Me.FaseInizio = faseInizio
        Me.FaseFine = faseFine
    End Sub

End Class

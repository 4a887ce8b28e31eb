Module ResultBuffers

    Public Elapsed As Double
    Public Total As Double
    Public Count As Short
    Public Index As Short
    Public Sequence As Short
    Public Mode As Short
    Public Level As Short
    Public Limit As Short
    Public Offset As Short
    Public Width As Short
    Public Height As Short
    Public Depth As Short
    Public Iteration As Short
    Public IsReady As Boolean
    Public Buckets() As Integer
    Public Indices() As Integer
    Public Steps As Short
    Public Threshold As Double
    Public Weight As Integer

    ''' <summary>
    ''' Count returns to 0, which turns off the traction-force branch in RunStep until it is set to
    ''' 2.
    ''' </summary>
    Public Sub Reset()
        Elapsed = 0
        Total = 0
        Count = 0
        Index = 0
        Sequence = 0
        Mode = 0
        Level = 0
        Limit = 0
        Offset = 0
        Width = 0
        Height = 0
        Depth = 0
        Iteration = 0
        IsReady = False
        Buckets = Nothing
        Indices = Nothing
        Steps = 0
        Threshold = 0
        Weight = 0
    End Sub

End Module

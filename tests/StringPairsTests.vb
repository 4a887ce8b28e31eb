Imports DaltaBex
Imports ExtraData

''' <summary>
''' The model codes that Module_Calcolo.vb writes with df.sf and DaltaBex tests with StringTable: the code written for a
''' case reads as that case in the solver, and the code written for the other case does not.
''' </summary>
Public Class StringPairsTests
    ' Id written for the case, id written otherwise (0: nothing else is written), ids the solver tests for the case.
    Private Shared ReadOnly Codici As Integer()() = {
        New Integer() {61378, 61401, 22975},                               ' fixed node DX/DY
        New Integer() {61429, 0, 22737, 23637, 24232},                     ' prescribed displacement free
        New Integer() {61378, 61401, 22603, 23592, 24121, 24330, 24526},   ' stage seismic action
        New Integer() {61378, 61401, 23722},                               ' gravity on a region
        New Integer() {61218, 61195, 22667, 23005, 24237, 24283},          ' failure criterion
        New Integer() {38135, 37983, 22637, 22847, 22963, 22978, 23408, 24036, 24055, 24097, 24256, 24409}, ' nail model
        New Integer() {38346, 38181, 22855, 22986, 23416, 24264},          ' nail behaviour
        New Integer() {32940, 32951, 22855, 22986, 23416, 24264},          ' geosynthetic behaviour
        New Integer() {34136, 33102, 22905},                               ' liner type
        New Integer() {33102, 34136, 24218},
        New Integer() {61267, 61075, 22652},                               ' damping method
        New Integer() {61075, 61267, 22618},
        New Integer() {34100, 34092, 23993, 24066, 24094, 24125},          ' region state
        New Integer() {61331, 61429, 22759},                               ' absorbing boundary flags and normal
        New Integer() {61429, 61331, 22748},
        New Integer() {57402, 60503, 22771},
        New Integer() {60503, 57402, 22764}}

    <Fact>
    Public Sub CodiciDelModelloRiconosciutiDalSolutore()
        For Each c In Codici
            For Each id In c.Skip(2)
                Assert.Equal(ClassDefaultValues.sf(c(0)), StringTable.a(id))
                If c(1) <> 0 Then Assert.NotEqual(ClassDefaultValues.sf(c(1)), StringTable.GetString(id))
            Next
        Next
    End Sub
End Class

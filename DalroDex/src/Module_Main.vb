''' <summary>
''' Programme-wide settings read from start-up on: the software mode (DalroDex or RSL2D) and the
''' project file's extension, dialog filter and examples folder.
''' </summary>
Public Module Module_Main

    Public Enum SoftwareModes
        DALRODEX
        RSL2D
    End Enum

    ''' <summary>
    ''' Mode 0 (DALRODEX) is the full product; RSL2D shows the site-response jobs instead. The
    ''' program starts as RSL2D when its command line holds /RSL2D (after the project file, if any).
    ''' </summary>
    Public SoftwareMode As SoftwareModes = If(Environment.GetCommandLineArgs().Skip(1).Contains("/RSL2D", StringComparer.OrdinalIgnoreCase), SoftwareModes.RSL2D, SoftwareModes.DALRODEX)

    ''' <summary>Lower-case project file extension with its dot.</summary>
    Public Const estensioneFiles As String = ".dalrodex"
    Public Const filtroApriSalva As String = "DalroDex (*" & estensioneFiles & ")|*" & estensioneFiles

    ''' <summary>Examples of each mode sit in their own subfolder.</summary>
    Public ReadOnly Property ExamplesFolder As String
        Get
            Return SoftwareMode.ToString
        End Get
    End Property

    ''' <summary>Joins the lines of a tutorial hint.</summary>
    Public ReadOnly StringaDiSeparazione As String = Environment.NewLine

End Module

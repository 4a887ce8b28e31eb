' Stands in for System.Runtime.Versioning.SupportedOSPlatformAttribute of .NET 5 and later, which net48 lacks,
' written from DalroDex's uses of it: a marker on the forms and classes that run on Windows only.
Namespace System.Runtime.Versioning

    <AttributeUsage(AttributeTargets.All, AllowMultiple:=True, Inherited:=False)>
    Public NotInheritable Class SupportedOSPlatformAttribute
        Inherits Attribute

        Public ReadOnly Property PlatformName As String

        Public Sub New(platformName As String)
            Me.PlatformName = platformName
        End Sub
    End Class

End Namespace

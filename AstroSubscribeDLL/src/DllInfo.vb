''' <summary>
''' Reports the version number of the assembly that contains this module.
''' </summary>
Public Module DllInfo
    Public ReadOnly Property Version() As System.Version
        Get
            Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version()
        End Get
    End Property
End Module

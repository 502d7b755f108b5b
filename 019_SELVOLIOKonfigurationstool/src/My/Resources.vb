' Icon of the tool's windows. The original art is not in the repository: Resources/selvolio.ico is a blank placeholder.
Namespace My.Resources
    Friend Module Resources
        Friend ReadOnly Property selvolio As System.Drawing.Icon
            Get
                Using stream As System.IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream("selvolio.ico")
                    Return New System.Drawing.Icon(stream)
                End Using
            End Get
        End Property
    End Module
End Namespace

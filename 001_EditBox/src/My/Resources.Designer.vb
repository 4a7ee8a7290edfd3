Namespace My.Resources

    ''' <summary>
    ''' The project's resources, from My/Resources.resx.
    ''' </summary>
    <HideModuleName()> _
    Friend Module Resources

        ''' <summary>The ribbon's customUI XML, from Resources/Ribbon.xml.</summary>
        Friend ReadOnly Property Ribbon() As String
            Get
                Return New Global.System.Resources.ResourceManager("EditBox.Resources", GetType(Resources).Assembly).GetString("Ribbon")
            End Get
        End Property

    End Module
End Namespace

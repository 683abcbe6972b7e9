Namespace My.Resources

    ''' <summary>
    ''' The project's resources (My Project\Resources.resx).
    ''' </summary>
    Friend Module Resources

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Ixritra.XML.Erweiterung.Resources", GetType(Resources).Assembly)

        ''' <summary>
        ''' The certificate that V1 licences are read with. The maker's certificate can't be had: a blank placeholder.
        ''' </summary>
        Friend ReadOnly Property Georg_AAA() As Byte()
            Get
                Return CType(ResourceManager.GetObject("Georg_AAA"), Byte())
            End Get
        End Property

    End Module

End Namespace

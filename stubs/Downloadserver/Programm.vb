' Stand-in for the maker's download server (https://downloads.example), which can't be had: Kestrel
' serves the files of a folder over HTTPS under their paths, and answers 404 for what isn't there.
' Usage: dotnet Downloadserver.dll <port> <certificate.pfx> <folder>
Imports System.Net
Imports Microsoft.AspNetCore.Builder
Imports Microsoft.AspNetCore.Hosting
Imports Microsoft.Extensions.FileProviders

Module Programm

    Sub Main(args As String())
        Dim Builder As WebApplicationBuilder = WebApplication.CreateBuilder()
        Builder.WebHost.ConfigureKestrel(Sub(k) k.Listen(IPAddress.Loopback, CInt(args(0)), Sub(l) l.UseHttps(args(1), "")))
        Dim App As WebApplication = Builder.Build()
        App.UseStaticFiles(New StaticFileOptions With {.FileProvider = New PhysicalFileProvider(args(2)), .ServeUnknownFileTypes = True})
        App.Run()
    End Sub

End Module

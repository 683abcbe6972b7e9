''' <summary>
''' The product NAS-Viewer Standalone (XMLErweiterung.Produkt_NASViewerStandalone).
''' </summary>
<Serializable()>
Public Class XMLErweiterung5
End Class

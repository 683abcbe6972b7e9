Imports Ixritra.XML.Erweiterung.XMLErweiterung

''' <summary>
''' The licence modules of the product GEO (XMLErweiterung.Produkt_GEO); each module carries its name.
''' </summary>
<Serializable()>
Public Class XMLErweiterung4
    ''' <summary>
    ''' ReadOnly auto-properties are initialised at each construction, so every instance gets its
    ''' own LizenzModul objects. Serializing an instance also serializes these backing fields, so
    ''' LizenzModul has to be serializable. Each string passed to Modul equals its property's name;
    ''' keep it that way when adding a module.
    ''' </summary>
    Public ReadOnly Property Grundmodul As LizenzModul = Modul("Grundmodul")
    Public ReadOnly Property GeoINT As LizenzModul = Modul("GeoINT")
    Public ReadOnly Property PLOT As LizenzModul = Modul("PLOT")
    Public ReadOnly Property EDBS As LizenzModul = Modul("EDBS")
    Public ReadOnly Property Leica As LizenzModul = Modul("Leica")
    Public ReadOnly Property Zeiss As LizenzModul = Modul("Zeiss")
    Public ReadOnly Property Geodimeter As LizenzModul = Modul("Geodimeter")
    Public ReadOnly Property Topcon As LizenzModul = Modul("Topcon")
    Public ReadOnly Property Sokkia As LizenzModul = Modul("Sokkia")
    Public ReadOnly Property GeoGraf As LizenzModul = Modul("GeoGraf")
    Public ReadOnly Property DXF As LizenzModul = Modul("DXF")
    Public ReadOnly Property Autograf As LizenzModul = Modul("Autograf")
    Public ReadOnly Property Kafka As LizenzModul = Modul("Kafka")
    Public ReadOnly Property Systra As LizenzModul = Modul("Systra")
    Public ReadOnly Property GIAP As LizenzModul = Modul("GIAP")
    Public ReadOnly Property David As LizenzModul = Modul("David")
    Public ReadOnly Property REB As LizenzModul = Modul("REB")
    Public ReadOnly Property HBV As LizenzModul = Modul("HBV")
    Public ReadOnly Property Nikon As LizenzModul = Modul("Nikon")
    Public ReadOnly Property AutoRiss As LizenzModul = Modul("AutoRiss")
    Public ReadOnly Property Outdoor As LizenzModul = Modul("Outdoor")
    Public ReadOnly Property Leica_LQP As LizenzModul = Modul("Leica_LQP")
    Public ReadOnly Property Kanal As LizenzModul = Modul("Kanal")
    Public ReadOnly Property Meridian_Trafo As LizenzModul = Modul("Meridian_Trafo")
    ''' <summary>
    ''' Properties keep their declaration order, so new modules can be appended at the end without
    ''' disturbing the ones above.
    ''' </summary>
    Public ReadOnly Property GEO_CE As LizenzModul = Modul("GEO_CE")
    Public ReadOnly Property Griffel As LizenzModul = Modul("Griffel")
    Public ReadOnly Property Nivellement As LizenzModul = Modul("Nivellement")
    Public ReadOnly Property Alkis_Punkte As LizenzModul = Modul("Alkis_Punkte")
    Public ReadOnly Property AlkisObjekte As LizenzModul = Modul("AlkisObjekte")
    Public ReadOnly Property GPS_Protokoll As LizenzModul = Modul("GPS_Protokoll")
    Public ReadOnly Property Xdesy As LizenzModul = Modul("Xdesy")
    Public ReadOnly Property GeoIntMobile As LizenzModul = Modul("GeoIntMobile")
    Public ReadOnly Property Grafikpro As LizenzModul = Modul("Grafikpro")
    Public ReadOnly Property Outdoor_GPS As LizenzModul = Modul("Outdoor_GPS")
    Public ReadOnly Property GeoMapper As LizenzModul = Modul("GeoMapper")
    Public ReadOnly Property AusgleichungPlus As LizenzModul = Modul("AusgleichungPlus")
    Public ReadOnly Property SystraBasis As LizenzModul = Modul("SystraBasis")
    Public ReadOnly Property SystraSingle As LizenzModul = Modul("SystraSingle")
    Public ReadOnly Property XPAD As LizenzModul = Modul("XPAD")
    Public ReadOnly Property TAROT As LizenzModul = Modul("TAROT")
    Public ReadOnly Property GEOID As LizenzModul = Modul("GEOID")
    Public ReadOnly Property JXL As LizenzModul = Modul("JXL")
    Public ReadOnly Property Homogenisierung As LizenzModul = Modul("Homogenisierung")
    Public ReadOnly Property FROX As LizenzModul = Modul("FROX")
    Public ReadOnly Property DigiView As LizenzModul = Modul("DigiView")
    Public ReadOnly Property HomogenisierungPlus As LizenzModul = Modul("HomogenisierungPlus")

    ''' <summary>
    ''' Shared, so the property initialisers can call it before any constructor body runs. Each call
    ''' returns a new object, so no two properties or instances share a module.
    ''' </summary>
    Private Shared Function Modul(Name As String) As LizenzModul
        Dim Neu As New LizenzModul
        Neu.SetName(Name)
        Return Neu
    End Function
End Class

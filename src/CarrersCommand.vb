Option Explicit On
Imports Intergraph.GeoMedia.PClient

Partial Public Class Carrers

    'L'amfitrió crida Activate per començar la comanda: mostra el formulari fins que l'usuari el tanca
    Public Sub Activate()
        Dim objFrm As New frmCarrers
        objFrm.ShowDialog()
    End Sub

    'Registra CARRILS a la taula de classes d'entitats de la base de dades de sortida
    Sub CreateMeta(ByVal nom As String)
        Dim rcdFeatRS As GRecordset
        objDB = CreateObject("Access.GDatabase")
        objDB.OpenDatabase("C:\warehouses\" & nom)
        rcdFeatRS = objDB.OpenRecordset("GFeatures", 2)
        rcdFeatRS.AddNew()
        rcdFeatRS.GFields("FeatureName").Value = "CARRILS"
        'Geometria d'àrea, el SubType 2 del camp Geometry
        rcdFeatRS.GFields("GeometryType").Value = 2
        rcdFeatRS.GFields("PrimaryGeometryFieldName").Value = "Geometry"
        rcdFeatRS.Update()
        rcdFeatRS.Close()
        objDB.Close()
        objDB = Nothing
    End Sub
End Class

' Stand-in for the GIS host's geometry library (PBasic), which can't be had here. A stored
' geometry is its text form: LINESTRING Z (x y z, ...) or POLYGON Z ((x y z, ...)).
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Intergraph.GeoMedia.PClient

Namespace Intergraph.GeoMedia.PBasic

    Public Class point
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
    End Class

    Public Class Points
        Friend ReadOnly objList As New List(Of point)

        Public ReadOnly Property Count As Integer
            Get
                Return objList.Count
            End Get
        End Property

        Public ReadOnly Property Item(ByVal intIndex As Integer) As point
            Get
                Return objList(intIndex - 1)
            End Get
        End Property

        ''' <summary>
        ''' Copies the point, which the caller may reuse.
        ''' </summary>
        Public Sub Add(ByVal objPnt As point)
            objList.Add(New point With {.X = objPnt.X, .Y = objPnt.Y, .Z = objPnt.Z})
        End Sub
    End Class

    Public Class PolylineGeometry
        Public ReadOnly Property Points As New Points
    End Class

    <ProgId("GeoMedia.PolygonGeometry")> Public Class PolygonGeometry
        Public ReadOnly Property Points As New Points
    End Class

    Public Class GeometryStorageService
        Public Sub GetGeometry(ByVal objFld As GField, ByVal objGeom As PolylineGeometry)
            Dim strText As String = CStr(objFld.Value)
            Dim intStart As Integer = strText.LastIndexOf("("c) + 1
            objGeom.Points.objList.Clear()
            For Each strPnt As String In strText.Substring(intStart, strText.IndexOf(")"c) - intStart).Split(","c)
                Dim dblXYZ As Double() = strPnt.Trim().Split(" "c).Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToArray()
                objGeom.Points.Add(New point With {.X = dblXYZ(0), .Y = dblXYZ(1), .Z = dblXYZ(2)})
            Next
        End Sub

        ''' <summary>
        ''' Unlike the host's geometry library, whose storage service converts geometries to and
        ''' from a binary blob, this stub reads and writes only their text form.
        ''' </summary>
        Public Sub GeometryToStorage(ByVal objGeom As PolygonGeometry, ByRef objBlob As Object)
            objBlob = "POLYGON Z ((" & String.Join(", ", objGeom.Points.objList.Select(Function(p) String.Format(CultureInfo.InvariantCulture, "{0} {1} {2}", p.X, p.Y, p.Z))) & "))"
        End Sub
    End Class

End Namespace

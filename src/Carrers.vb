Option Explicit On
Imports System.Runtime.InteropServices
Imports Intergraph.GeoMedia.GDO
Imports Intergraph.GeoMedia.PClient
Imports Intergraph.GeoMedia.PBasic


<ProgId("GeoMediaCommand.Carrers")> Partial Public Class Carrers
    'Declarem els nostres objectes 
    Private objConnI As New Connection
    Private objConnO As New Connection
    Private objOPipe1 As OriginatingPipe
    Private objOPipe2 As OriginatingPipe
    Private objOPipe3 As OriginatingPipe
    Private objRS1 As Intergraph.GeoMedia.PClient.GRecordset
    Private objRS2 As Intergraph.GeoMedia.PClient.GRecordset
    Private objRSOut As Intergraph.GeoMedia.PClient.GRecordset
    Private objGSS As New GeometryStorageService
    Private gPoLine As New PolylineGeometry
    Private objPnt As New point
    Private objPoly As New PolygonGeometry
    Private objFldId As Intergraph.GeoMedia.PClient.GField
    Private objFldG As Intergraph.GeoMedia.PClient.GField
    Private ID1 As Integer
    Private ID2 As Integer
    Private NumC As Integer
    Private j, i As Integer
    Private GeomBlob As Object
    Private objDB As Intergraph.GeoMedia.GDO.GDatabase
    Private objTbl As Intergraph.GeoMedia.GDO.GTableDef
    Private objFld As Intergraph.GeoMedia.GDO.GField
    Private intrCarrer As Boolean = False
    Private strGUID As String
    Private objError As Intergraph.GeoMedia.GDO.GError

    Public Sub Deactivate()
        ' Both connections are disconnected together, including one that never connected.
        objConnI.Disconnect()
        objConnO.Disconnect()
    End Sub
    Public Function ConnexioBDI(ByVal text As String)
        Dim strDB As String
        ' The input name is placed under C:\Warehouses\. In ConnexioBDO, by contrast, text is used
        ' as the full location.
        strDB = "C:\Warehouses\" & text

        Try
            'La connexió també es podria fer del tipus Dim con Nom_conn As New Dgm. Connection
            '(sense els punts) Amb Set podem assignar una BBD a la variable objConn, no cal redefinirla de nou
            With objConnI
                .Location = strDB
                .Mode = GeoMediaMode.gmAccessRead
                .Type = "Access.GDatabase"
                .ConnectionName = "Connect1"
                ' Each connection has its own name, Connect1 for input and Connect2 for output.
                .Connect()
            End With
            MsgBox("S'ha realitzat correctament la connexió a la base(input)de dades demanada : " & text)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

    End Function
    Public Function ConnexioBDO(ByVal text As String)
        MsgBox("La localització predeterminada de la base de dades output és troba a: " & text)
        Try
            'En aquest puts escollirem la única BDD existent
            'No cal passar-li cap paràmetre al tipus perquè només n’hi ha una localitzd
            'Al que podem accedir o bé en mode de consulta o per editar
            With objConnO

                .Location = text
                .Mode = GeoMediaMode.gmAccessReadWrite
                .Type = "Access.GDatabase"
                .ConnectionName = "Connect2"
                .Connect()
            End With
            MsgBox("S'ha realitzat correctament la connexió a la base de dades(output):" & text)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

    End Function
    Public Sub OriginarPipes()
        'Primera pipe
        objConnI.CreateOriginatingPipe(objOPipe1)
        With objOPipe1            'Amb el with dibuixa els necessaris sinó ens demanarà els punts que vulguem dibuixar on el clickem amb el botó
            .GeometryFieldName = "Geometry"
            .Table = "TRAMS"
        End With
        'Segona pipe
        objConnI.CreateOriginatingPipe(objOPipe2)
        With objOPipe2
            .GeometryFieldName = "Geometry"
            .Table = "CARRILS"
        End With
        'Tercera pipe

        objConnO.CreateOriginatingPipe(objOPipe3)
        With objOPipe3
            .GeometryFieldName = "Geometry"
            .Table = "CARRILS"
        End With

        ' Each recordset is read after its pipe's table is set. LinAPoly runs at once, so both
        ' connections must already be connected.
        objRS1 = objOPipe1.OutputRecordset
        objRS2 = objOPipe2.OutputRecordset
        objRSOut = objOPipe3.OutputRecordset
        LinAPoly()
    End Sub
    Sub LinAPoly()
        objRS1.MoveFirst()
        Do While Not (objRS1.EOF)
            ' This is reset for each segment so that the fallback record depends only on this
            ' segment's lanes.
            intrCarrer = False
            ' CInt raises an error on a null or non-numeric Idtram or Carrils, and nothing here
            ' catches it, so the whole run stops at that segment.
            ID1 = CInt(objRS1.GFields("Idtram").Value)
            NumC = CInt(objRS1.GFields("Carrils").Value)
            objFldG = objRS1.GFields("Geometry")
            objGSS.GetGeometry(objFldG, gPoLine)
            'Creem el poligon que contindrà el punts de la geometria del tram
            objPoly = CreateObject("GeoMedia.PolygonGeometry")

            'Afegim punts al Polígon
            For i = 1 To gPoLine.Points.Count
                'gPoLine.Points.Item(i) = de tots els punts de la linia
                objPnt.X = gPoLine.Points.Item(i).X
                objPnt.Y = gPoLine.Points.Item(i).Y
                objPnt.Z = gPoLine.Points.Item(i).Z


                objPoly.Points.Add(objPnt)

            Next
            Dim j
            j = 0

            ' CARRILS is rewound for every segment and scanned from the start, so matching lanes
            ' are found in whatever order CARRILS returns them.
            objRS2.MoveFirst()
            ' Only the first NumC lane rows whose Idtram matches this segment are written; further
            ' matches are skipped. With NumC of 0 or less, nothing is written here and the
            ' fallback below runs.
            Do While (j < NumC And Not (objRS2.EOF))
                ID2 = CInt(objRS2.GFields("Idtram").Value)

                If ID2 = ID1 Then
                    'Cada fila del rs1 és un carril del tram
                    'Si tenim ja aquí el tram mirem quants carrils ha de tenir perquè ens serviria per determinar el seu ample i orientació

                    objGSS.GeometryToStorage(objPoly, GeomBlob)
                    'GeometryFieldName da propietats de generació de geometria automàtica. NO va així
                    objRSOut.AddNew()


                    objRSOut.GFields("Idtram").Value = objRS1.GFields("IdTram").Value
                    objRSOut.GFields("Geometry").Value = GeomBlob
                    objRSOut.GFields("Velocitat").Value = objRS1.GFields("Velocitat").Value
                    objRSOut.GFields("Peatonal").Value = objRS1.GFields("Peatonal").Value
                    objRSOut.GFields("Cbici").Value = objRS1.GFields("Cbici").Value
                    objRSOut.GFields("Categvial").Value = objRS1.GFields("Categvial").Value
                    objRSOut.GFields("Nom").Value = objRS1.GFields("Nom").Value
                    objRSOut.GFields("Sentit").Value = objRS1.GFields("Sentit").Value



                    ' Width and lane number come from the matched CARRILS row; every other
                    ' attribute comes from the TRAMS segment.
                    objRSOut.GFields("Ample").Value = objRS2.GFields("Ample").Value
                    objRSOut.GFields("Num").Value = objRS2.GFields("Num").Value
                    objRSOut.Update()
                    'Afegim carril RS3
                    intrCarrer = True
                    j = j + 1
                End If
                objRS2.MoveNext()


            Loop

            ' This writes exactly one record for a segment that has no written lane. Ample and Num
            ' are left unset, so they take whatever defaults the output table gives them.
            If Not intrCarrer Then ' Si intrCarrer és flase vol dir que el carril no tenia l'atribut numeric corresponent, per defecte ficarem el carril
                'Cada fila del rs1 és un carril del tram

                objGSS.GeometryToStorage(objPoly, GeomBlob)
                'GeometryFieldName da propietats de generació de geometria automàtica. NO va així
                objRSOut.AddNew()

                objRSOut.GFields("Idtram").Value = objRS1.GFields("IdTram").Value
                objRSOut.GFields("Geometry").Value = GeomBlob
                objRSOut.GFields("Velocitat").Value = objRS1.GFields("Velocitat").Value
                objRSOut.GFields("Peatonal").Value = objRS1.GFields("Peatonal").Value
                objRSOut.GFields("Cbici").Value = objRS1.GFields("Cbici").Value
                objRSOut.GFields("Categvial").Value = objRS1.GFields("Categvial").Value
                objRSOut.GFields("Nom").Value = objRS1.GFields("Nom").Value
                objRSOut.GFields("Sentit").Value = objRS1.GFields("Sentit").Value

                objRSOut.Update()
            End If
            ' Releasing the polygon here keeps vertices from one segment out of the next one.
            objPoly = Nothing
            objRS1.MoveNext()

        Loop

        MsgBox("S'ha realitzat correctament la sortida de les dades, pot realitzar una nova connexió o sortir de l'aplicació")


    End Sub

    Public Function CrearTaula(ByVal nom As String)
        Dim objidx As Intergraph.GeoMedia.PClient.GIndex
        Dim objIDFLD As Intergraph.GeoMedia.PClient.GField
        'Intentarà crear una base de dades segons el que hem escrit al text box
        Try
            objDB = CreateObject("Access.GDatabase")
            'Creem directori a C:\warehouses, on crearem la nostra DBD
            objDB.CreateDatabase("C:\warehouses\" & nom, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        Catch ex As Exception
            'En cas de voler crear una base amb un nom ja existent
            MsgBox(ex.Message & "Introduzca, por favor, el nombre de una base de datos no existente", MsgBoxStyle.Exclamation, "Avís")
            Return False
        End Try
        'Creem les nostres taules
        objTbl = objDB.CreateTableDef("CARRILS")
        objTbl.Name = "CARRILS"


        'Aquí possar tots els nostres objectes
        'Creem ID
        objFld = objTbl.CreateField("ID", DGMFieldType.gmLong)
        objFld.Attributes = 16 'objFld.Attributes = Achieves_FieldAutoIncrement
        objTbl.GFields.Append(objFld)
        objFld = Nothing

        'Creem IDTRAM
        objFld = objTbl.CreateField("IDTRAM", DGMFieldType.gmDouble)
        With objFld
            .Attributes = 2  'Achievesfieldrequired
            .DefaultValue = 0
            .Required = False
        End With
        objTbl.GFields.Append(objFld)
        objFld = Nothing

        'Creem NUM que és el carril en que es situa
        objFld = objTbl.CreateField("NUM", DGMFieldType.gmDouble)
        With objFld
            .Attributes = 2  'Achievesfieldrequired
            .DefaultValue = 0
            .Required = False
        End With
        objTbl.GFields.Append(objFld)
        objFld = Nothing

        'Creem la velocitat que té el carril, heredat del carril
        Dim vel As Double
        Dim val As String
        'Demanem pel teclat un valor per la velocitat:
        val = InputBox("Introdueixi la velocitat, si us plau", "Valor de la velocitat per defecte")

        ' Cancelling the prompt gives an empty string, which sets the default speed to 0.
        ' Non-numeric text makes CDbl raise an error that this function does not catch.
        If Not val = "" Then
            vel = CDbl(val)
        Else
            vel = 0
            MsgBox("No ha introduït cap valor, la velocitat per defecte serà 0 ")


        End If


        objFld = objTbl.CreateField("VELOCITAT", DGMFieldType.gmDouble)
        With objFld
            .Attributes = 2  'Achievesfieldrequired
            ' The speed typed by the user only becomes the field default. Rows written by LinAPoly
            ' set VELOCITAT from the segment.
            .DefaultValue = vel
            .Required = False
        End With
        objTbl.GFields.Append(objFld)
        objFld = Nothing

        'Creem CBICI, que vol dir si el carril està dedicat a les bicicletes, 1 significarà que sí 0 que no
        objFld = objTbl.CreateField("CBICI", DGMFieldType.gmDouble)
        With objFld
            .Attributes = 2  'Achievesfieldrequired
            .DefaultValue = 0
            .Required = False
        End With
        objTbl.GFields.Append(objFld)
        objFld = Nothing

        'Creem CATEGVIAL, la categoria vial, que és categoria del tram vehicular
        objFld = objTbl.CreateField("CATEGVIAL", DGMFieldType.gmDouble)
        With objFld
            .Attributes = 2  'Achievesfieldrequired
            .DefaultValue = 0
            .Required = False
        End With
        objTbl.GFields.Append(objFld)
        objFld = Nothing

        'Creem Peatonal, que serveix per indicar si els vianants poden passar o no
        objFld = objTbl.CreateField("PEATONAL", DGMFieldType.gmDouble)
        With objFld
            .Attributes = 2  'Achievesfieldrequired
            .DefaultValue = 0
            .Required = False
        End With
        objTbl.GFields.Append(objFld)
        objFld = Nothing

        'Creem Sentit, que indica el sentit que té el carril, si fleixa cap a l'origen o cap al final
        objFld = objTbl.CreateField("SENTIT", DGMFieldType.gmDouble)
        With objFld
            .Attributes = 2  'Achievesfieldrequired
            .DefaultValue = 0
            .Required = False
        End With
        objTbl.GFields.Append(objFld)
        objFld = Nothing

        'Creem AMPLE, que és l'ample del carril
        objFld = objTbl.CreateField("AMPLE", DGMFieldType.gmDouble)
        With objFld
            .Attributes = 2  'Achievesfieldrequired
            .DefaultValue = 0
            .Required = False
        End With
        objTbl.GFields.Append(objFld)
        objFld = Nothing

        'Creem Nom, el nom del carril
        objFld = objTbl.CreateField("NOM", DGMFieldType.gmText)
        With objFld
            .AllowZeroLength = True
            .Attributes = 32
            ' Names are stored in a text field of size 80.
            .Size = 80
            .Required = False
        End With
        objTbl.GFields.Append(objFld)
        objFld = Nothing

        'Camp de la geometria
        AddCSSRow()
        objFld = objTbl.CreateField("Geometry", DGMFieldType.gmGeometry)
        With objFld
            .Type = DGMFieldType.gmGeometry
            .SubType = 2
            .Required = True
            .CoordSystemGUID = strGUID
        End With
        objTbl.GFields.Append(objFld)
        objFld = Nothing

        'Aquesta és la taula de la Geometria Skeleton 
        objFld = objTbl.CreateField("Geometry_sk", DGMFieldType.gmText)
        With objFld
            .AllowZeroLength = True
            .Attributes = 32
            .Size = 80
            .Required = False
        End With
        objTbl.GFields.Append(objFld)
        objFld = Nothing


        'Generem i mostren si no hi ha errors cap missatge indicant que s'ha realitzat correctament
        MsgBox("S'han creat correctament la base de dades (output) " & nom & " i la taula CARRILS ")
        ' The table is appended before its index is created, so the index is added to a table that
        ' is already stored in the database.
        objDB.GTableDefs.Append(objTbl)
        'He d’afegir aquí l’index
        'CAL CREAR UN INDEX SINÓ NO ES PODRÀ ACTUALITZAR CAP PIPE
        objidx = objTbl.CreateIndex("IDidx")
        objIDFLD = objidx.CreateField("ID")
        objidx.GFields.Append(objIDFLD)
        objIDFLD = Nothing
        With objidx
            .Name = "IDidx"
            .IgnoreNulls = False
            .Primary = True
            .Unique = True
        End With
        objTbl.GIndexes.Append(objidx)
        objidx = Nothing

        objTbl = Nothing
        ' The database is closed before CreateMeta receives the name, so CreateMeta has no access
        ' to objDB.
        objDB.Close()
        objDB = Nothing
        CreateMeta(nom)
        Return True
    End Function

    Sub AddCSSRow()
        'Defineix la variable que li assignemss l'objecte CoordSystem
        Dim objCSS As Object
        Dim strCSTable As String
        'Definix els objectes GRecordset 1 i 2
        Dim rcdCSSAliasRS As Intergraph.GeoMedia.PClient.GRecordset
        Dim rcdCSSTableRS As Intergraph.GeoMedia.PClient.GRecordset
        Dim strCSSTableName As String
        'Definix les variables de la sentència SQL
        Dim strSQL As String
        'Defineix els creadors de coordenades de GCoordSystemTable
        Dim intColIndex As Integer
        Dim intNumCols As Integer
        Dim cssValues As Object
        'creew un nou objecteCoordSystem= CSS
        objCSS = CreateObject("CoordSystem")
        'A continuació recupera la informació que s'ha d'incloure  a la taula GcoordTable des de GAliasTable a l'RS
        'Does anticipar el nom de la taula coordtable's strCSTable ve de l'alias
        strCSTable = objDB.GAliasTable
        ' Only the first row of the alias table with type GCoordSystemTable is used. If there is
        ' no such row, reading GFields(0) fails.
        strSQL = "SELECT TableName From " & strCSTable
        strSQL = strSQL & " WHERE TableType = "
        strSQL = strSQL & "'GCoordSystemTable'"
        rcdCSSAliasRS = objDB.OpenRecordset(strSQL, 4)
        'Obre els valors del StrCSSTableName
        strCSSTableName = rcdCSSAliasRS.GFields(0).Value
        rcdCSSAliasRS.Close()
        rcdCSSAliasRS = Nothing
        'Ara li diem el propíe rcdCSSTableRs (Row S
        rcdCSSTableRS = objDB.OpenRecordset(strCSSTableName, 2)
        intNumCols = rcdCSSTableRS.GFields.Count
        ' The array is given one slot per column because the values are copied by column index.
        ' For a table with 5 columns, this gives slots 0 to 4.
        ReDim cssValues(intNumCols - 1)
        rcdCSSTableRS.AddNew()
        objCSS.FormatGCoordSystemTableRow(cssValues)
        For intColIndex = 0 To (intNumCols - 1)
            rcdCSSTableRS.GFields(intColIndex).Value = cssValues(intColIndex)
        Next
        'Ja importem aquestes dades de coordenades de la taula
        rcdCSSTableRS.Update()

        'Assignem GUID String
        rcdCSSTableRS.MoveFirst()
        strGUID = rcdCSSTableRS.GFields("CSGUID").Value
        rcdCSSTableRS.Close()
        rcdCSSTableRS = Nothing
        objCSS = Nothing
    End Sub
End Class

' Stand-in for the GIS host's data-access library (GDO), which can't be had here. Each warehouse
' is a file under the working folder: a DataSet written with its schema, so that field types,
' defaults, autoincrement and keys are kept.
Imports System.Data
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Intergraph.GeoMedia.PClient

Namespace Intergraph.GeoMedia.GDO

    Public Enum DGMFieldType
        gmLong
        gmDouble
        gmText
        gmGeometry
    End Enum

    ''' <summary>
    ''' The error that the stand-in raises.
    ''' </summary>
    Public Class GError
        Inherits Exception

        Public Sub New(ByVal strMsg As String)
            MyBase.New(strMsg)
        End Sub
    End Class

    <ProgId("Access.GDatabase")> Public Class GDatabase
        Friend objDS As DataSet
        Private strFile As String

        Public ReadOnly Property GAliasTable As String = "GAliasTable"
        Public ReadOnly Property GTableDefs As New GCollection(Of GTableDef)(AddressOf AfegirTaula)

        ''' <summary>
        ''' As on Windows, C:\Warehouses\x and C:\warehouses\x are one file: case folded, drive
        ''' dropped, under the working folder.
        ''' </summary>
        Private Shared Function Fitxer(ByVal strLocation As String) As String
            Dim strPath As String = strLocation.ToLowerInvariant().Replace("\", "/")
            If strPath.Length > 1 AndAlso strPath(1) = ":"c Then strPath = strPath.Substring(2)
            Return Path.Combine(Environment.CurrentDirectory, strPath.TrimStart("/"c))
        End Function

        ''' <summary>
        ''' A new warehouse holds its metadata: the alias table, the coordinate systems and the
        ''' feature classes.
        ''' </summary>
        Public Sub CreateDatabase(ByVal strName As String, ByVal strLocale As String)
            strFile = Fitxer(strName)
            If File.Exists(strFile) Then Throw New GError("Ja existeix la base de dades " & strName & ". ")
            objDS = New DataSet("Warehouse")
            With objDS.Tables.Add(GAliasTable).Columns
                .Add("TableType")
                .Add("TableName")
            End With
            objDS.Tables(GAliasTable).Rows.Add("GCoordSystemTable", "GCoordSystem")
            With objDS.Tables.Add("GCoordSystem").Columns
                .Add("CSGUID")
                .Add("Name")
            End With
            With objDS.Tables.Add("GFeatures").Columns
                .Add("FeatureName")
                .Add("GeometryType", GetType(Integer))
                .Add("PrimaryGeometryFieldName")
            End With
            Directory.CreateDirectory(Path.GetDirectoryName(strFile))
            Desar()
        End Sub

        Public Sub OpenDatabase(ByVal strName As String)
            strFile = Fitxer(strName)
            If Not File.Exists(strFile) Then Throw New GError("No existeix la base de dades " & strName)
            objDS = New DataSet()
            objDS.ReadXml(strFile, XmlReadMode.ReadSchema)
        End Sub

        Friend Sub Desar()
            objDS.WriteXml(strFile, XmlWriteMode.WriteSchema)
        End Sub

        ''' <summary>
        ''' Takes a table's name, or a SELECT whose fields come in the order it names them.
        ''' </summary>
        Public Function OpenRecordset(ByVal strSource As String, ByVal intType As Integer) As GRecordset
            Dim objSQL As Match = Regex.Match(strSource, "^SELECT\s+(.+?)\s+FROM\s+(\w+)(?:\s+WHERE\s+(.+))?$", RegexOptions.IgnoreCase)
            ' This stub ignores the type argument: a table name always gives an editable recordset
            ' and a SELECT always gives a read-only copy with no warehouse behind it, unlike GDO,
            ' where that argument chooses the kind of recordset to open.
            If Not objSQL.Success Then Return New GRecordset(objDS.Tables(strSource), Me, False)
            Dim strCols As String() = objSQL.Groups(1).Value.Split(","c).Select(Function(s) s.Trim()).ToArray()
            Dim objView As New DataView(objDS.Tables(objSQL.Groups(2).Value), objSQL.Groups(3).Value, "", DataViewRowState.CurrentRows)
            Return New GRecordset(objView.ToTable(False, strCols), Nothing, True)
        End Function

        Public Function CreateTableDef(ByVal strName As String) As GTableDef
            Return New GTableDef(strName)
        End Function

        Private Sub AfegirTaula(ByVal objTbl As GTableDef)
            objDS.Tables.Add(objTbl.objTable)
            objTbl.objDB = Me
            Desar()
        End Sub

        Public Sub Close()
            objDS = Nothing
        End Sub
    End Class

    Public Class GTableDef
        Friend ReadOnly objTable As DataTable
        Friend objDB As GDatabase

        Friend Sub New(ByVal strName As String)
            objTable = New DataTable(strName)
        End Sub

        Public Property Name As String
            Get
                Return objTable.TableName
            End Get
            Set(ByVal value As String)
                objTable.TableName = value
            End Set
        End Property

        Public ReadOnly Property GFields As New GCollection(Of GField)(AddressOf AfegirCamp)
        Public ReadOnly Property GIndexes As New GCollection(Of GIndex)(AddressOf AfegirIndex)

        Public Function CreateField(ByVal strName As String, ByVal intType As DGMFieldType) As GField
            Return New GField With {.strName = strName, .Type = intType}
        End Function

        Public Function CreateIndex(ByVal strName As String) As GIndex
            Return New GIndex With {.Name = strName}
        End Function

        ''' <summary>
        ''' Attributes 16 is autoincrement; geometry is kept as text.
        ''' </summary>
        Private Sub AfegirCamp(ByVal objFld As GField)
            Dim objCol As DataColumn = objTable.Columns.Add(objFld.strName, {GetType(Integer), GetType(Double), GetType(String), GetType(String)}(objFld.Type))
            If (objFld.Attributes And 16) <> 0 Then
                objCol.AutoIncrement = True
                objCol.AutoIncrementSeed = 1
            End If
            If objFld.DefaultValue IsNot Nothing Then objCol.DefaultValue = objFld.DefaultValue
            objCol.AllowDBNull = Not objFld.Required
            If objFld.Size > 0 Then objCol.MaxLength = objFld.Size
            If objFld.SubType <> 0 Then objCol.ExtendedProperties("SubType") = CStr(objFld.SubType)
            If objFld.CoordSystemGUID IsNot Nothing Then objCol.ExtendedProperties("CoordSystemGUID") = objFld.CoordSystemGUID
        End Sub

        ''' <summary>
        ''' A primary index is the table's key.
        ''' </summary>
        Private Sub AfegirIndex(ByVal objIdx As GIndex)
            If objIdx.Primary Then objTable.PrimaryKey = objIdx.objFields.Select(Function(f) objTable.Columns(f.strName)).ToArray()
            If objDB IsNot Nothing Then objDB.Desar()
        End Sub
    End Class

    Public Class GField
        Friend strName As String
        Public Property Type As DGMFieldType
        Public Property Attributes As Integer
        Public Property DefaultValue As Object
        Public Property Required As Boolean
        Public Property AllowZeroLength As Boolean
        Public Property Size As Integer
        Public Property SubType As Integer
        Public Property CoordSystemGUID As String
    End Class

    <ProgId("CoordSystem")> Public Class CoordSystem
        ''' <summary>
        ''' One value per column of GCoordSystem, in its order: CSGUID, Name.
        ''' </summary>
        Public Sub FormatGCoordSystemTableRow(ByVal objValues As Object())
            objValues(0) = Guid.NewGuid().ToString("B")
            objValues(1) = "Sistema de coordenades per defecte"
        End Sub
    End Class

End Namespace

' Stand-in for the GIS host's client library (PClient), which can't be had here: connections to
' the warehouses of GDO.vb, their pipes and recordsets.
Imports System.Data
Imports Intergraph.GeoMedia.GDO

Namespace Intergraph.GeoMedia.PClient

    Public Enum GeoMediaMode
        gmAccessRead
        gmAccessReadWrite
    End Enum

    ''' <summary>
    ''' A collection whose Append hands each item to its owner.
    ''' </summary>
    Public Class GCollection(Of T)
        Private ReadOnly objAppend As Action(Of T)

        Friend Sub New(ByVal objAppend As Action(Of T))
            Me.objAppend = objAppend
        End Sub

        Public Sub Append(ByVal objItem As T)
            objAppend(objItem)
        End Sub
    End Class

    Public Class Connection
        Public Property Location As String
        Public Property Mode As GeoMediaMode
        Public Property Type As String
        Public Property ConnectionName As String
        Friend objDB As GDatabase

        Public Sub Connect()
            ' This stub ignores Type and always opens a file warehouse of GDO.vb, unlike GeoMedia,
            ' where a connection's Type names the data server that opens Location.
            Dim objNewDB As New GDatabase
            objNewDB.OpenDatabase(Location)
            objDB = objNewDB
        End Sub

        Public Sub Disconnect()
            objDB = Nothing
        End Sub

        Public Sub CreateOriginatingPipe(ByRef objPipe As OriginatingPipe)
            objPipe = New OriginatingPipe(Me)
        End Sub
    End Class

    Public Class OriginatingPipe
        Private ReadOnly objConn As Connection
        Public Property Table As String
        Public Property GeometryFieldName As String

        Friend Sub New(ByVal objConn As Connection)
            Me.objConn = objConn
        End Sub

        Public ReadOnly Property OutputRecordset As GRecordset
            Get
                If objConn.objDB Is Nothing Then Throw New GError("La connexió " & objConn.ConnectionName & " no està oberta")
                Return New GRecordset(objConn.objDB.objDS.Tables(Table), objConn.objDB, objConn.Mode = GeoMediaMode.gmAccessRead)
            End Get
        End Property
    End Class

    Public Class GRecordset
        Friend ReadOnly objTable As DataTable
        Private ReadOnly objDB As GDatabase
        Private ReadOnly blnReadOnly As Boolean
        Private intPos As Integer
        Private objNewRow As DataRow

        Friend Sub New(ByVal objTable As DataTable, ByVal objDB As GDatabase, ByVal blnReadOnly As Boolean)
            Me.objTable = objTable
            Me.objDB = objDB
            Me.blnReadOnly = blnReadOnly
            GFields = New GFields(Me)
        End Sub

        Public ReadOnly Property GFields As GFields

        Public ReadOnly Property EOF As Boolean
            Get
                Return intPos >= objTable.Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' The record being added, else the current one.
        ''' </summary>
        Friend Function Fila() As DataRow
            Return If(objNewRow, objTable.Rows(intPos))
        End Function

        Public Sub MoveFirst()
            intPos = 0
            objNewRow = Nothing
        End Sub

        Public Sub MoveNext()
            intPos += 1
        End Sub

        ''' <summary>
        ''' The new record starts with each field's default.
        ''' </summary>
        Public Sub AddNew()
            Editable()
            objNewRow = objTable.NewRow()
        End Sub

        ''' <summary>
        ''' Stores the record in the warehouse's file.
        ''' </summary>
        Public Sub Update()
            Editable()
            If objNewRow IsNot Nothing Then
                objTable.Rows.Add(objNewRow)
                intPos = objTable.Rows.IndexOf(objNewRow)
                objNewRow = Nothing
            End If
            objDB.Desar()
        End Sub

        Private Sub Editable()
            If blnReadOnly Then Throw New GError("El recordset és només de lectura")
        End Sub

        Public Sub Close()
            objNewRow = Nothing
        End Sub
    End Class

    Public Class GFields
        Private ReadOnly objRS As GRecordset

        Friend Sub New(ByVal objRS As GRecordset)
            Me.objRS = objRS
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return objRS.objTable.Columns.Count
            End Get
        End Property

        ''' <summary>
        ''' By name, in any case, or by index.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal objIndex As Object) As GField
            Get
                If TypeOf objIndex Is String Then Return New GField(objRS, objRS.objTable.Columns(CStr(objIndex)).ColumnName)
                Return New GField(objRS, objRS.objTable.Columns(CInt(objIndex)).ColumnName)
            End Get
        End Property
    End Class

    Public Class GField
        Private ReadOnly objRS As GRecordset
        Friend ReadOnly strName As String

        Friend Sub New(ByVal objRS As GRecordset, ByVal strName As String)
            Me.objRS = objRS
            Me.strName = strName
        End Sub

        Public Property Value As Object
            Get
                Return objRS.Fila()(strName)
            End Get
            Set(ByVal value As Object)
                objRS.Fila()(strName) = value
            End Set
        End Property
    End Class

    Public Class GIndex
        Friend ReadOnly objFields As New List(Of GField)
        Public Property Name As String
        Public Property IgnoreNulls As Boolean
        Public Property Primary As Boolean
        Public Property Unique As Boolean
        Public ReadOnly Property GFields As GCollection(Of GField)

        Friend Sub New()
            GFields = New GCollection(Of GField)(AddressOf objFields.Add)
        End Sub

        Public Function CreateField(ByVal strName As String) As GField
            Return New GField(Nothing, strName)
        End Function
    End Class

End Namespace

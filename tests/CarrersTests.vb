Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Intergraph.GeoMedia.GDO
Imports Intergraph.GeoMedia.PClient
Imports Xunit

''' <summary>
''' Drives frmCarrers as a user does, in a new working folder that holds the sample warehouse.
''' </summary>
Public Class CarrersTests
    Implements IDisposable

    ''' <summary>
    ''' Reaches the non-public instance fields read by reflection below: the message box's text, the
    ''' form's command and that command's connections.
    ''' </summary>
    Private Const NoPrivat As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own folder and its own copy
    ''' of the warehouses.
    ''' </summary>
    Private ReadOnly strDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    Private ReadOnly frmC As New frmCarrers
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread, and it keeps ticking while a modal MsgBox or
    ''' InputBox runs its message loop, so it can answer prompts that would otherwise block the
    ''' click.
    ''' </summary>
    Private ReadOnly tmrUsuari As New Windows.Forms.Timer With {.Interval = 50}
    ''' <summary>
    ''' Replaced by each Premer call; it holds that click's InputBox answers in the order the
    ''' prompts come.
    ''' </summary>
    Private objRespostes As New Queue(Of String)
    ' What each MsgBox said, and the title of each InputBox, in order.
    Private ReadOnly lstMissatges As New List(Of String)

    Public Sub New()
        ' Numbers in the asserted rows, such as 3.5 and 1.5, are turned into text with the current
        ' culture, so a culture with a decimal comma would break the comparisons.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Directory.CreateDirectory(Path.Combine(strDir, "warehouses"))
        ' The test's changes reach only this copy, never the sample in the build folder.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "warehouses", "mostra"), Path.Combine(strDir, "warehouses", "mostra"))
        ' The GDO stub maps C:\warehouses\name to warehouses/name under the working folder, so
        ' from here on every warehouse the form opens or creates is inside strDir.
        Environment.CurrentDirectory = strDir
        ' Shown without blocking, so the tests can press its buttons directly instead of going
        ' through Activate.
        frmC.Show()
        AddHandler tmrUsuari.Tick, AddressOf Respondre
        tmrUsuari.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tmrUsuari.Stop()
        For Each objFrm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            objFrm.Close()
        Next
        ' The working folder is moved out of strDir first, because Windows will not delete a
        ' folder that is still the process's current directory.
        Environment.CurrentDirectory = Path.GetTempPath()
        Directory.Delete(strDir, True)
    End Sub

    Private ReadOnly Property txtInput As Control
        Get
            ' The form's text box that holds the input warehouse's name.
            Return frmC.Controls("TextBox1")
        End Get
    End Property

    ''' <summary>
    ''' Answers each prompt as it opens: a MsgBox with OK, an InputBox with the next answer.
    ''' </summary>
    Private Sub Respondre(ByVal sender As Object, ByVal e As EventArgs)
        ' Every open form other than frmCarrers is taken as a prompt; the list is copied because
        ' clicking OK closes forms and changes OpenForms.
        For Each objFrm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If TypeOf objFrm Is frmCarrers Then Continue For
            Dim txtResposta As TextBox = objFrm.Controls.OfType(Of TextBox)().FirstOrDefault()
            ' A prompt with no text box is taken as a message box, and its text is read from its
            ' non-public field msgbox_text.
            If txtResposta Is Nothing Then
                lstMissatges.Add(CStr(objFrm.GetType().GetField("msgbox_text", NoPrivat).GetValue(objFrm)))
            Else
                lstMissatges.Add(objFrm.Text)
                ' If the test gave too few answers, Dequeue throws on the empty queue.
                txtResposta.Text = objRespostes.Dequeue()
            End If
            ' Pressing OK ends the modal call, so the form's code goes on from where it asked.
            objFrm.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
        Next
    End Sub

    Private Sub Premer(ByVal strBoto As String, ByVal ParamArray strRespostes As String())
        ' PerformClick runs synchronously, including every prompt it opens and the timer answers,
        ' so when it returns any answer left over means the form asked fewer questions than the
        ' test expected.
        objRespostes = New Queue(Of String)(strRespostes)
        CType(frmC.Controls(strBoto), Button).PerformClick()
        Assert.Empty(objRespostes)
    End Sub

    Private Shared Function Magatzem(ByVal strNom As String) As DataSet
        Dim dsMagatzem As New DataSet
        ' The path is relative, so it resolves under the working folder; the warehouse is read
        ' straight from its file, apart from any open connection.
        dsMagatzem.ReadXml(Path.Combine("warehouses", strNom))
        Return dsMagatzem
    End Function

    ''' <summary>
    ''' Whether the form's command still holds the connection open: a closed one gives no recordset.
    ''' </summary>
    Private Function Oberta(ByVal strConn As String) As Boolean
        ' The form keeps its Carrers command in the field carrer, and strConn names one of that
        ' command's Connection fields.
        Dim objCarrer As Object = GetType(frmCarrers).GetField("carrer", NoPrivat).GetValue(frmC)
        Dim objConn As Connection = GetType(Carrers).GetField(strConn, NoPrivat).GetValue(objCarrer)
        Dim objPipe As OriginatingPipe = Nothing
        objConn.CreateOriginatingPipe(objPipe)
        ' Any table name serves here: the stub only checks that the connection is open, so any
        ' open connection gives a recordset.
        objPipe.Table = "CARRILS"
        Try
            Return objPipe.OutputRecordset IsNot Nothing
        Catch ex As GError
            ' OutputRecordset throws GError once Disconnect has cleared the connection's database.
            Return False
        End Try
    End Function

    <Fact>
    Public Sub ActivateObreElFormulariFinsQueEsTanca()
        Dim strTitol As String = Nothing
        ' Activate blocks in ShowDialog, so a second timer closes the dialog it opens, leaving the
        ' test's own form frmC alone, and keeps its title.
        Dim tmrTancar As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler tmrTancar.Tick,
            Sub()
                For Each objFrm As frmCarrers In Application.OpenForms.OfType(Of frmCarrers)().Where(Function(f) f IsNot frmC).ToList()
                    strTitol = objFrm.Text
                    objFrm.Close()
                Next
            End Sub
        tmrTancar.Start()
        ' The command is created by its ProgId, as the host does.
        Dim objCmd As Object = CreateObject("GeoMediaCommand.Carrers")
        objCmd.Activate()
        tmrTancar.Stop()
        Assert.Equal("Comanda per a la visió dels carrers", strTitol)
    End Sub

    <Fact>
    Public Sub OkEscriuUnCarrilPerCarrilDeCadaTram()
        txtInput.Text = "mostra"
        ' The answers go to the two InputBoxes in order: the output warehouse's name, then the
        ' speed.
        Premer("Command1", "sortida", "60")

        Dim dsSortida As DataSet = Magatzem("sortida")
        Dim strFiles = dsSortida.Tables("CARRILS").Rows.Cast(Of DataRow)().Select(
            Function(r) String.Join("|", r("IDTRAM"), r("NUM"), r("AMPLE"), r("VELOCITAT"), r("PEATONAL"), r("CBICI"), r("CATEGVIAL"), r("NOM"), r("SENTIT"), r("Geometry")))
        ' Tram 1 gives two rows, NUM 1 and 2, and tram 3 gives one row with NUM 0 and AMPLE 0;
        ' each row keeps its section's vertices, written as POLYGON Z text by the PBasic stub.
        Assert.Equal({"1|1|3.5|50|0|1|2|Carrer Major|1|POLYGON Z ((0 0 0, 120 0 0))",
                      "1|2|3|50|0|1|2|Carrer Major|1|POLYGON Z ((0 0 0, 120 0 0))",
                      "2|1|3.25|30|1|0|3|Carrer de la Font|2|POLYGON Z ((120 0 0, 180 40 1.5, 200 90 2))",
                      "3|0|0|20|1|1|4|Plaça Nova|0|POLYGON Z ((0 0 0, 0 75 0))"}, strFiles)
        ' The speed answer, 60, becomes the default of the VELOCITAT column as the double 60.0.
        Assert.Equal(60.0, dsSortida.Tables("CARRILS").Columns("VELOCITAT").DefaultValue)
        ' The single GFeatures row is the one CreateMeta adds: CARRILS, area geometry type 2,
        ' field Geometry.
        Assert.Equal({"CARRILS", "2", "Geometry"}, dsSortida.Tables("GFeatures").Rows.Cast(Of DataRow)().Single().ItemArray.Select(Function(v) CStr(v)))
        Assert.Equal("S'ha realitzat correctament la sortida de les dades, pot realitzar una nova connexió o sortir de l'aplicació", lstMissatges.Last())
    End Sub

    <Fact>
    Public Sub OkAmbUnMagatzemQueNoExisteixMostraLErrorIBuidaElText()
        txtInput.Text = "cap"
        ' No answers are given, so the test fails if any InputBox opens before the error.
        Premer("Command1")

        ' The second message is the GDO stub's error for the missing file; the name in it comes
        ' from the form.
        Assert.Equal("No existeix la base de dades C:\Warehouses\cap", lstMissatges(1))
        Assert.Equal(2, lstMissatges.Count)
        Assert.Equal("", txtInput.Text)
    End Sub

    <Fact>
    Public Sub OkTornaAPreguntarUnNomQueExisteixIUnaVelocitatBuidaEs0()
        ' The first output name already exists and is asked again; the empty last answer is the
        ' speed.
        txtInput.Text = "mostra"
        Premer("Command1", "mostra", "sortida", "")

        Assert.Equal(2, lstMissatges.Where(Function(m) m = "Base de dades Output").Count())
        ' The stub's CreateDatabase error, ending in ". ", is followed by the form's own request,
        ' and the path is in the lower case the form passes.
        Assert.Contains("Ja existeix la base de dades C:\warehouses\mostra. Introduzca, por favor, el nombre de una base de datos no existente", lstMissatges)
        Assert.Contains("No ha introduït cap valor, la velocitat per defecte serà 0 ", lstMissatges)
        ' An empty speed answer is stored as a VELOCITAT default of 0.
        Assert.Equal(0.0, Magatzem("sortida").Tables("CARRILS").Columns("VELOCITAT").DefaultValue)
        ' The first attempt left the existing warehouse unchanged, still holding its 3 TRAMS rows.
        Assert.Equal(3, Magatzem("mostra").Tables("TRAMS").Rows.Count)
    End Sub

    <Fact>
    Public Sub OkAcabaSiEsCancelaElNomDeSortida()
        txtInput.Text = "mostra"
        ' An empty answer to the output name ends the command.
        Premer("Command1", "")

        Assert.Single(lstMissatges.Where(Function(m) m = "Base de dades Output"))
        ' The only file left is the input warehouse, so nothing was created.
        Assert.Equal({"mostra"}, Directory.GetFiles("warehouses").Select(Function(f) Path.GetFileName(f)))
    End Sub

    <Fact>
    Public Sub SenseConnexioNovaISortirHoDiuen()
        txtInput.Text = "mostra"
        ' Neither button is pressed after Command1, so both only report that there is nothing to
        ' disconnect.
        Premer("Command3")
        Premer("Command2")

        Assert.Equal({"No hi ha cap connexió(input), introdueixi si us plau el nom de la base de dades",
                      "Per sortir de l'aplicació desactiveu la finestra si us plau"}, lstMissatges)
        ' Neither button cleared the input name.
        Assert.Equal("mostra", txtInput.Text)
    End Sub

    <Theory>
    <InlineData("Command3", "Desconnexió de les bases de dades, introdueixi si us plau el nom la nova base de dades (input)", "")>
    <InlineData("Command2", "Desconnexió de les bases de dades, per sortir de l'aplicació desactiveu la finestra si us plau", "mostra")>
    Public Sub AmbConnexioNovaISortirDesconnecten(ByVal strBoto As String, ByVal strMissatge As String, ByVal strText As String)
        txtInput.Text = "mostra"
        ' A full run leaves both the input and the output connection open.
        Premer("Command1", "sortida", "60")
        Assert.True(Oberta("objConnI") And Oberta("objConnO"))
        ' Cleared so that only the message from the button below is compared.
        lstMissatges.Clear()
        Premer(strBoto)

        Assert.Equal({strMissatge}, lstMissatges)
        ' Or evaluates both calls, so each connection is checked even when the first is still
        ' open.
        Assert.False(Oberta("objConnI") Or Oberta("objConnO"))
        ' Command3 empties the text box for a new input name, and Command2 leaves it as it was.
        Assert.Equal(strText, txtInput.Text)
    End Sub
End Class

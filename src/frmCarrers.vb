' Form that drives one Carrers object through an input connection, creation of an output database
' and the OriginarPipes call. Command1 connects to the input database named in TextBox1, then
' prompts for an output name, asks CrearTaula to create it, connects to it under C:\Warehouses and
' calls OriginarPipes. The coninput flag records the input connection. Command3 and Command2 call
' Deactivate only while that flag is set, then clear it.
Option Explicit On 
Public Class frmCarrers
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Single Carrers instance shared by every handler for the life of the form.
    ''' </summary>
    Dim carrer As New Carrers
    ''' <summary>
    ''' True after ConnexioBDI succeeds; Command2 and Command3 check it before calling Deactivate.
    ''' </summary>
    Dim coninput As Boolean
    Dim conoutput As Boolean
    ''' <summary>
    ''' Loop flag for Command1 that holds the last result of CrearTaula.
    ''' </summary>
    Dim crearbase As Boolean

    Private Sub frmCarrers_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub

    Private Sub Command1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command1.Click

        ' Reset so that each click enters the prompt loop again, even after an earlier output was
        ' created.
        crearbase = False
        MsgBox("La base de dades (input) introduïda per la connexió és:" & TextBox1.Text)
        coninput = carrer.ConnexioBDI(TextBox1.Text)

        If coninput = False Then
            ' Clears the name on failure so the user retypes it, and no output prompt follows.
            TextBox1.Text = ""
        Else

            ' Repeats until CrearTaula succeeds; an empty or cancelled name ends it.
            While crearbase = False

                'nom entrada
                Dim nomBDD As String
                nomBDD = InputBox("Escrigui, si us plau, el nom que desitja per la base de dades de sortida ", _
                                "Base de dades Output", "")

                If nomBDD <> "" Then

                    crearbase = carrer.CrearTaula(nomBDD)


                    ' Only a created table leads to the output connection; crearbase is then True,
                    ' so the loop ends whether or not ConnexioBDO succeeds.
                    If crearbase = True Then

                        ' The output path is the fixed folder plus the typed name; entering
                        ' Sortida gives C:\Warehouses\Sortida.
                        conoutput = carrer.ConnexioBDO("C:\Warehouses\" & nomBDD)
                        If conoutput = False Then


                            MsgBox("Hi ha hagut un problema amb la connexió de la base de dades de sortida", _
                                   vbOKOnly, "Base de dades Output")
                        Else
                            ' Reached only after the input connection, the table creation and the
                            ' output connection have all returned True.
                            carrer.OriginarPipes()
                        End If

                    End If

                Else
                    Exit While
                End If
            End While
        End If
    End Sub

    ''' <summary>
    ''' Handles Command3, the new input button.
    ''' </summary>
    Private Sub Command3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command3.Click

        ' Clearing coninput after Deactivate means a second click only shows the message and does
        ' not call Deactivate again.
        If coninput = True Then
            carrer.Deactivate()
            coninput = False
            MsgBox("Desconnexió de les bases de dades, introdueixi si us plau el nom la nova base de dades (input)")
            TextBox1.Text = ""
        Else
            MsgBox("No hi ha cap connexió(input), introdueixi si us plau el nom de la base de dades")

        End If
    End Sub

    Private Sub Command2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command2.Click

        ' Same disconnect as Command3, but the form stays open and the message asks the user to
        ' close the window.
        If coninput = True Then
            carrer.Deactivate()
            coninput = False
            MsgBox("Desconnexió de les bases de dades, per sortir de l'aplicació desactiveu la finestra si us plau")
        Else
            MsgBox("Per sortir de l'aplicació desactiveu la finestra si us plau")
        End If
    End Sub

End Class

' Runs a startup splash screen that paints a title over a background image, records the machine's
' connection details, and then picks a start path from the stored first-run setting: a setup
' dialog that registers this machine's MAC, a trial path that checks the licence and compares
' server and local dates, or a path that checks the network directly. Those paths open the shared
' MySQL connection and set the flags that Timer1_Tick reads. The tick then advances the progress
' bar, fades the form out and shows Form1 once the database is connected. Closing this form ends
' the whole process.
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient
Imports System.Drawing.Imaging

Public Class InicioMNR

    Private Declare Function IsNetworkAlive Lib "SENSAPI.DLL" (ByRef lpdwFlags As Integer) As Integer
    Private Const NETWORK_ALIVE_AOL = &H4
    Private Const NETWORK_ALIVE_LAN = &H1
    Private Const NETWORK_ALIVE_WAN = &H2
    ''' <summary>
    ''' Built from the named connection string in the application config. It is reopened by
    ''' ejecutar_prueba and the network-check path, and closed again by the timer when connection
    ''' fails.
    ''' </summary>
    Dim oConexion As New MySqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("bbddServerMySQLLocalHost2").ToString)
    ''' <summary>
    ''' Main form, made an owned form once the database opens and shown by Timer1_Tick after the
    ''' fade finishes.
    ''' </summary>
    Dim ofr As New Form1
    Dim sqlquery1 As String
    Dim ods As New DataSet
    Dim oda1 As SqlDataAdapter
    Dim odc1 As SqlCommandBuilder
    ''' <summary>
    ''' Set only after a successful Open. Timer1_Tick shows Form1 only when this is True.
    ''' </summary>
    Dim bbddConectado As Boolean = False
    ''' <summary>
    ''' True means no failure has been recorded yet. The start paths set it False when their checks
    ''' throw, which makes the next timer tick close the form.
    ''' </summary>
    Dim no_conexion As Boolean = True
    ''' <summary>
    ''' Progress value at which the "starting" label reappears. Timer1_Tick raises it by 20 each
    ''' cycle so the label blinks.
    ''' </summary>
    Dim contador As Byte = 4
    ''' <summary>
    ''' Off-screen buffer the size of the background image. All drawing goes here and
    ''' PictureBox1_Paint copies it to the screen.
    ''' </summary>
    Private rtBufferImagen As Bitmap
    Private rtBufferGrafico As Graphics

    Dim gFondo As Bitmap
    Dim rtAtributosImagen As New ImageAttributes

    Public Sub cerrar()

        Me.Dispose()
        Me.Close()

    End Sub

    Private Sub PictureBox1_Click(sender As System.Object, e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' Clears the whole buffer to black before the background is redrawn, so nothing from earlier
    ''' draws shows through.
    ''' </summary>
    Private Sub WipeGraphicsBuffer()

        ' Borra el buffer gráfico    
        rtBufferGrafico.FillRectangle(New SolidBrush(Color.Black), 0, _
                            0, PictureBox1.Width, PictureBox1.Height)

    End Sub

    ''' <summary>
    ''' Copies the background at its own pixel size into the buffer. Scaling to the control happens
    ''' later, in the Paint handler.
    ''' </summary>
    Private Sub MuestraImagen()

        rtBufferGrafico.DrawImage(gFondo, New Rectangle(0, 0, gFondo.Width, gFondo.Height), 0, 0, _
                            gFondo.Width, gFondo.Height, _
                            GraphicsUnit.Pixel, rtAtributosImagen)

    End Sub

    ''' <summary>
    ''' Exits the process straight after the message box closes, so the Close call that follows is
    ''' never reached.
    ''' </summary>
    Public Sub Cerrar_programa_si_existe(st As String)
        MessageBox.Show(st, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Environment.Exit(0)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows the language-specific status text, pauses one second with the UI still responsive,
    ''' then opens the database connection. The connection is closed first if it is already open,
    ''' because Open on an open connection throws.
    ''' </summary>
    Public Sub ejecutar_prueba()

        If My.Settings.Idioma = 3 Then
            TextBox1.Text = "Überprufen Netzwerk ...."
        ElseIf My.Settings.Idioma = 2 Then
            TextBox1.Text = "Checking net ...."
        Else
            TextBox1.Text = "Comprobando conexión a red ...."
        End If


        Call WaitSeconds(1)

        Try


            With oConexion

                If .State = ConnectionState.Open Then .Close()

                .Open()
                bbddConectado = True

            End With

            If My.Settings.Idioma = 3 Then
                TextBox1.Text = "Verbindung zum Datenbank-Server ...."
            ElseIf My.Settings.Idioma = 2 Then
                TextBox1.Text = "Connect to database server ...."
            Else
                TextBox1.Text = "Conexión a servidor de base de datos ...."
            End If


            ' Makes Form1 owned by this form and has it relabel its controls for the stored
            ' language before the timer shows it.
            Me.AddOwnedForm(ofr)
            ofr.renombreObjetosIdioma(My.Settings.Idioma)


        Catch ex As Exception
            ' Any failure to connect shows the error and closes this form, which exits the program
            ' through FormClosing.
            If MessageBox.Show("Not alowed to connect to database, check your network - check your firewall. " + ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information) <> DialogResult.None Then
                MessageBox.Show(ex.Message)
                Me.Close()
            Else
                Me.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' The rendering block and the connection log each swallow their own exceptions, so a failure
    ''' in either still lets the start logic below run.
    ''' </summary>
    Private Sub InicioMNR_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Try

            LoadingCircle1.Active = True
            Me.LoadingCircle1.OuterCircleRadius = 40
            Me.LoadingCircle1.InnerCircleRadius = 30
            Me.LoadingCircle1.SpokeThickness = 10

            gFondo = My.Resources.PresentacionPelbeTor
            ' The Graphics from the PictureBox is used only to make the bitmap match the screen's
            ' pixel format, and is released at once.
            Using gPictureBox As Graphics = PictureBox1.CreateGraphics()
                rtBufferImagen = New Bitmap(gFondo.Width, gFondo.Height, gPictureBox) ' Crea el BUFFER de gráficos
            End Using

            rtBufferGrafico = Graphics.FromImage(rtBufferImagen)  ' Obtiene 
            ' un objeto para dibujar con él en el buffer

            Me.Show()
            LoadingCircle1.Active = True

            Call WipeGraphicsBuffer()
            Call MuestraImagen()

            ' The Double arguments are converted to the Integer parameters of DibujarTexto. The
            ' title starts at the horizontal centre and at about 27% of the control's height.
            DibujarTexto(rtBufferGrafico, "PELBETOR", PictureBox1.Width / 2, 0.55 * PictureBox1.Height / 2, 32, FontStyle.Regular, Brushes.White)

            ' Vuelca el buffer a la venana de presentación

            PictureBox1.Invalidate()
            TextBox1.Visible = False
            Label1.Visible = False
        Catch ex As Exception

        End Try

        Try
            Dim ma As String = LicenciaXML.Leer_mi_MAC
            Dim ipLocal As String = LicenciaXML.GetLocalIP()
            Dim ipGlobal As String = LicenciaXML.GetGlobalIP()
            ' Logs this start with the local IP, the public IP and the MAC. Any error, including a
            ' failed public-IP lookup, is ignored.
            Insert_Conexion_Usuario(-1, Now, ipLocal, ipGlobal, ma)

        Catch ex As Exception

        End Try

        My.Settings.MiPrimeraVez = "Completo"
        My.Settings.Save()


        ' The branch is chosen by the value of MiPrimeraVez at this point: "Si" runs setup,
        ' "PRUEBA" runs the trial check, and anything else goes to the network check.
        If My.Settings.MiPrimeraVez = "Si" Then

            My.Settings.PathBBDDLocal = Application.StartupPath
            Dim fr As New frPrueba()
            Me.AddOwnedForm(fr)

            fr.ShowDialog()

            ' On success, the first row's first column of the user row is registered with this
            ' MAC. If the insert fails or throws, or the dialog is cancelled, the setting is put
            ' back to "Si" so setup runs again on the next start.
            If fr.DialogResult = Windows.Forms.DialogResult.OK Then

                Dim dtUsuario As New DataTable
                dtUsuario = Cargar_Usuario_where_nombredeusuario("SymeVio")
                Dim macOb As String = LicenciaXML.Leer_mi_MAC
                Dim bolar As Boolean

                Try
                    bolar = Insert_MAC(CType(dtUsuario.Rows(0).Item(0), String), macOb)
                Catch ex As Exception
                    bolar = False
                End Try
                If bolar = False Then
                    My.Settings.MiPrimeraVez = "Si"
                    My.Settings.Save()
                End If
                Me.Close()
            Else
                My.Settings.MiPrimeraVez = "Si"
                My.Settings.Save()
                Me.Close()
            End If
        ElseIf My.Settings.MiPrimeraVez = "PRUEBA" Then
            ' Comprobar_fecha returns one of the strings "True", "False", "Socket" or "License".
            ' Any other value matches no branch, so the form stays open with the timer still off.
            Dim valorcomprobacion As String = "True"
            valorcomprobacion = LicenciaXML.Comprobar_fecha

            If valorcomprobacion = "True" Then
                TextBox1.Visible = True
                Label1.Visible = True
                Timer1.Enabled = True


                ' The date check accepts a local date equal to the server date or one day either
                ' side of it. For example, if the server says day 10, a local day 9, 10 or 11
                ' passes and any other day closes the program.
                Dim liau As New internetDate()
                Dim dateserver As Date = Obtener_date()
                Dim dateserver2 As Date = dateserver.AddDays(-1)
                Dim dateserver3 As Date = dateserver.AddDays(1)
                If dateserver.ToShortDateString() <> Now.ToShortDateString Then
                    If dateserver2.ToShortDateString() <> Now.ToShortDateString Then
                        If dateserver3.ToShortDateString() <> Now.ToShortDateString Then
                            MessageBox.Show("Date is different between server and local pc, programm will be closed", "Information", MessageBoxButtons.OK)
                            Me.Close()
                        Else
                            Try

                                ejecutar_prueba()
                            Catch ex As Exception
                                ' Recording the failure here lets the next Timer1_Tick show the
                                ' message and close, instead of failing inside this handler.
                                no_conexion = False

                            End Try

                        End If
                    Else
                        Try

                            Call ejecutar_prueba()
                        Catch ex As Exception
                            no_conexion = False


                        End Try

                    End If
                Else
                    Try
                        Call ejecutar_prueba()

                    Catch ex As Exception
                        no_conexion = False

                    End Try
                End If

            ElseIf valorcomprobacion = "False" Then
                MessageBox.Show("Evaluation software finished, contact to www.vendor.example", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.Close()

            ElseIf valorcomprobacion = "Socket" Then
                MessageBox.Show("Check the socket 3306 for database - maybe firewall exception", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.Close()
            ElseIf valorcomprobacion = "License" Then
                MessageBox.Show("There is a no license available", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.Close()
            End If

        Else


            My.Settings.Idioma = 2
            My.Settings.Save()

            TextBox1.Visible = True
            Label1.Visible = True
            Timer1.Enabled = True
            Try
                If My.Settings.Idioma = 3 Then
                    TextBox1.Text = "Überprufen Netzwerk ...."
                ElseIf My.Settings.Idioma = 2 Then
                    TextBox1.Text = "Checking net ...."
                Else
                    TextBox1.Text = "Comprobando conexión a red ...."
                End If


                Call WaitSeconds(1)
                Dim flags As Integer
                Dim ret As Long
                ' IsNetworkAlive returns zero when no network connection is found, and the flags
                ' it fills in are not read. On zero the form is closed, which exits the process.
                ret = IsNetworkAlive(flags)


                If ret = 0 Then
                    MsgBox("Not connect to the Internet!, will be closed", MsgBoxStyle.Information, Nothing)
                    Me.Close()
                End If

                Try
                    With oConexion

                        If .State = ConnectionState.Open Then .Close()

                        .Open()
                        bbddConectado = True

                    End With

                    If My.Settings.Idioma = 3 Then
                        TextBox1.Text = "Verbindung zum Datenbank-Server ...."
                    ElseIf My.Settings.Idioma = 2 Then
                        TextBox1.Text = "Connect to database server ...."
                    Else
                        TextBox1.Text = "Conexión a servidor de base de datos ...."
                    End If

                    Me.AddOwnedForm(ofr)
                    ofr.renombreObjetosIdioma(My.Settings.Idioma)

                Catch ex As Exception
                    If MessageBox.Show("Not connect to socket 3306 " + ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information) <> DialogResult.None Then
                        MessageBox.Show(ex.Message)
                        Me.Close()

                    Else
                        Me.Close()
                    End If

                End Try
            Catch ex As Exception
                no_conexion = False
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Busy-waits while pumping messages so the loading circle keeps animating. The seconds are put
    ''' into a TimeSpan string with any decimal comma changed to a period, so 1 becomes "0.00:00:1",
    ''' which is one second.
    ''' </summary>
    Private Sub WaitSeconds(ByVal nSecs As Double)
        Dim dt As TimeSpan = TimeSpan.Parse("0.00:00:" + nSecs.ToString.Replace(",", "."))
        Dim t As DateTime = DateTime.Now.Add(dt)
        Dim t1 As DateTime = DateTime.Now

        Do While t1 < t

            Application.DoEvents()

            t1 = DateTime.Now
        Loop
    End Sub

    ''' <summary>
    ''' Stretches the image-sized buffer to fill the control. For example, an 800-pixel-wide image
    ''' in a 400-pixel-wide box gives an X scale of 0.5.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint

        ' El buffer gráfico controla la escala, ahora sólo hay que
        ' volcar el buffer de imagen en la ventana de presentación
        e.Graphics.ScaleTransform(PictureBox1.Width / gFondo.Width, _
                                  PictureBox1.Height / gFondo.Height)

        e.Graphics.DrawImage(rtBufferImagen, New Rectangle(0, 0, gFondo.Width, gFondo.Height), 0, 0, _
                                gFondo.Width, gFondo.Height, _
                                GraphicsUnit.Pixel, rtAtributosImagen)


    End Sub

    Public Sub DibujarTexto(ByVal Destination As Graphics, ByVal Text As String, ByVal x As Integer, ByVal _
                    y As Integer, ByVal FontSize As Integer, ByVal Style As FontStyle, ByVal Col As _
                    Brush)

        Dim f As New Font("MS Sans Serif", FontSize, Style)
        Dim format As New StringFormat()
        ' NoFontFallback keeps glyphs missing from the chosen font from being drawn with a
        ' substitute font.
        format.FormatFlags = StringFormatFlags.NoFontFallback
        Destination.DrawString(Text, f, Col, x, y, format)
    End Sub

    ''' <summary>
    ''' Each tick moves the progress bar up by 4. From 0 it reaches 100 in 25 ticks, and after that
    ''' each tick lowers the opacity by 0.1.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            If no_conexion = True Then
                ' 52 is reached after 13 ticks, and the status text switches to reading users.
                If (ProgressBar1.Value = 52) Then
                    Try
                        If My.Settings.Idioma = 3 Then
                            TextBox1.Text = "Lesen von Benutzern erlaubt ...."
                        ElseIf My.Settings.Idioma = 2 Then
                            TextBox1.Text = "Reading user allowed ...."
                        Else
                            TextBox1.Text = "Lectura de usuarios permitidos ...."
                        End If
                    Catch ex As Exception
                        Timer1.Enabled = False
                        Me.Close()
                    End Try

                End If

                If (ProgressBar1.Value = 100) Then

                    Me.Opacity -= 0.1

                    ' The fade runs whether or not the database connected, but only a connected
                    ' run hides this form and shows Form1. The timer stops once the opacity
                    ' reaches zero.
                    If bbddConectado = True Then

                        If (Me.Opacity = 0) Then
                            Timer1.Enabled = False
                            Me.Hide()

                            ofr.Show()
                        End If

                    End If
                Else
                    ProgressBar1.Value += 4

                    ' The label shows at contador and clears 16 points later, and then contador
                    ' moves up 20. The cycle goes 4/20, 24/40, 44/60, 64/80 and 84/100, so the
                    ' label is blank when the fade starts.
                    If (ProgressBar1.Value = contador) Then
                        If My.Settings.Idioma = 3 Then
                            Label1.Text = "Anfangen gerade ......"
                        ElseIf My.Settings.Idioma = 2 Then
                            Label1.Text = "Strarting ......"
                        Else
                            Label1.Text = "INICIANDO ......"
                        End If
                    Else
                        If (ProgressBar1.Value = contador + 16) Then

                            Label1.Text = ""
                            contador += 20
                        End If
                        If (ProgressBar1.Value = 28) Then

                        End If
                    End If
                End If
            Else
                ' A recorded connection failure stops the timer, shows the message in the stored
                ' language and closes the form. Because of FormClosing, the process ends there.
                Timer1.Enabled = False

                If My.Settings.Idioma = 3 Then
                    MessageBox.Show("Keine Verbindung zur Datenbank", "information", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ElseIf My.Settings.Idioma = 2 Then
                    MessageBox.Show("No connection to database, programm close", "information", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    MessageBox.Show("No hay conexión con la base de datos, el programga se cerrará", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

                Me.Close()
                With oConexion
                    If .State = ConnectionState.Open Then .Close()

                End With

            End If

        Catch ex As Exception
            ' Any exception during a tick reports the error and closes the form the same way.
            If MessageBox.Show(ex.Message + ", socket closed. No can read data.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Error) <> DialogResult.None Then
                Me.Close()
            Else
                Me.Close()
            End If
        End Try

    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick

    End Sub

    ''' <summary>
    ''' Exit ends the application from every path that closes this form. After a normal start the
    ''' form is only hidden, so Form1 keeps running.
    ''' </summary>
    Private Sub InicioMNR_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Environment.Exit(0)

    End Sub

End Class

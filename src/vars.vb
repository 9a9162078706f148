' Holds shared public state and the database helpers for the licence check. conn and conn2 each
' have their own open and close pair, and the open helpers swallow failures. controle reads a key
' from licence_probase.txt in the user's documents folder and looks it up in the ProBase table. It
' compares the stored processor ID with this machine's ID, sets licence, cpudiff, verifkey, nofile
' and the Form1 title, then records the version and OS for the key. verver fills versite from a
' stored message. Callers read the results from these fields, not from return values.
Imports MySql.Data
Imports MySql.Data.MySqlClient.MySqlConnection
Imports MySql.Data.MySqlClient
Imports System.Data

Module vars
    Public conn As New MySqlConnection
    Public conn2 As New MySqlConnection
    Public Requete As String = ""
    Public RequeteNb As String = ""
    Public labase As String = ""
    Public lignesTableau As Integer
    ''' <summary>
    ''' The sizes are upper bounds, so effs has 17 slots (0 to 16) and naf has 734.
    ''' </summary>
    Public effs(16) As String, natets(8) As String, catca(12) As String, reg(30) As String, catnaf(89) As String, naf(733) As String, jurid(245) As String
    Public dept As String, mesdocs As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    Public fichier As String = "", max As Integer = 5, ligne1 As Integer
    Public fiches As Integer = 0, champOrdre As String = "", datedern As String = ""
    Public ipadr As String = "", versite As String = "", type_lic As String = ""
    ''' <summary>
    ''' GetEnvironmentVariable returns Nothing when PROBASE_SERVER is unset, and the fallback host
    ''' is used in that case.
    ''' </summary>
    Public serveur As String = If(Environment.GetEnvironmentVariable("PROBASE_SERVER"), "mysql.example")
    Public auth As String, limitation As String, licence As String, cpudiff As Boolean, query As String, lacle As String
    ''' <summary>
    ''' delay is 6 * 60 = 360.
    ''' </summary>
    Public verifkey As Boolean, nofile As Boolean, delay As Integer = 6 * 60

    ''' <summary>
    ''' Opens conn only when it is Closed and leaves any other state alone. A failed open is closed
    ''' again without raising, so callers find out only through conn.State or through the next
    ''' command throwing.
    ''' </summary>
    Sub ConnectDatabase()

        Try

            If conn.State = ConnectionState.Closed Then

                ' The string is rebuilt on each open, so a change to serveur takes effect on the
                ' next connection.
                conn.ConnectionString = "DATABASE=app_database;" & "SERVER=" & serveur & ";" & "uid=app_user;password=YOUR_PASSWORD"
                conn.Open()

            End If

        Catch ex As Exception
            DisconnectDatabase()
        End Try

    End Sub

    ''' <summary>
    ''' Only MySqlException is suppressed; any other exception from Close propagates.
    ''' </summary>
    Sub DisconnectDatabase()

        Try
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
        Catch ex As MySqlException
        End Try

    End Sub

    ''' <summary>
    ''' Works the same way as ConnectDatabase but on conn2, which is independent of conn.
    ''' </summary>
    Sub ConnectDatabase2()

        Try

            If conn2.State = ConnectionState.Closed Then

                conn2.ConnectionString = "DATABASE=app_database;" & "SERVER=" & serveur & ";" & "uid=app_user;password=YOUR_PASSWORD"
                conn2.Open()

            End If

        Catch ex As Exception
            DisconnectDatabase2()
        End Try

    End Sub

    Sub DisconnectDatabase2()

        Try
            If conn2.State = ConnectionState.Open Then
                conn2.Close()
            End If
        Catch ex As MySqlException
        End Try

    End Sub


    ''' <summary>
    ''' Every exception inside is caught, which closes conn and leaves licence False.
    ''' </summary>
    Sub controle()
        Try
            ' This ID is compared with column 12 of each matching row.
            Dim strr As String = ProBase.nsProcessorID.CPUId.GetProcessorId.ToString

            If IO.File.Exists(mesdocs & "\licence_probase.txt") Then
                Dim chm = IO.File.ReadAllLines(mesdocs & "\licence_probase.txt")
                ' An empty file makes chm(0) throw, and the outer Catch turns that into licence
                ' False.
                auth = chm(0)
                type_lic = Left(auth, 1)

                If auth.Length = 0 Then
                    licence = False
                    Exit Sub
                Else

                    ConnectDatabase()
                    query = "SELECT * FROM ProBase where item LIKE 'ProBase%' AND auth = @auth"
                    Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(query, conn)
                    cmd.Parameters.AddWithValue("@auth", auth)
                    Dim dr As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader

                    ' No row matches the key, so the key is unknown.
                    If Not dr.HasRows() Then
                        verifkey = False

                        If conn.State = ConnectionState.Open Then
                            dr.Close()
                            DisconnectDatabase()
                            licence = False
                            Exit Sub
                        End If

                    Else
                        verifkey = True

                        While dr.Read()

                            ' When column 1 is "0" and column 12 differs from this machine (for
                            ' example "ABC" against "XYZ"), the key is in use elsewhere. A column
                            ' 1 of "1" means the key is deactivated. Any other value, such as "0"
                            ' with the same ID or "2", falls to the active branch.
                            If (dr(12).ToString <> strr) And (dr(1).ToString = "0") Then
                                MsgBox("cette clé est déjà installée sur un autre poste. Désactivez-la sur l'autre poste")
                                licence = False
                                Form1.Text = "ProBase " & My.Application.Info.Version.ToString & " Licence désactivée"
                                cpudiff = True
                            ElseIf (dr(1).ToString = "1") Then
                                Form1.Text = "ProBase " & My.Application.Info.Version.ToString & " Licence désactivée"
                                licence = False
                                cpudiff = False
                            Else

                                licence = True
                                ' lacle is set only here and stays set across calls, and the
                                ' UPDATE below targets it.
                                lacle = auth
                                Form1.Text = "ProBase " & My.Application.Info.Version.ToString & " Licence activée"
                                cpudiff = False

                                ' Day count from column 2 to now. A value of 367 exceeds 365, so
                                ' the user is told to renew, the purchase page opens, and End
                                ' stops the whole application.
                                Dim y As Integer = CInt(DateDiff(DateInterval.Day, dr(2), Now))
                                If y > 365 Then 'maintenance à renouveler
                                    MsgBox("Renouvellez votre maintenance annuelle")
                                    Process.Start("http://www.softvendor.example/buy_maintenance.php")
                                    End
                                End If

                            End If
                        End While

                    End If

                    dr.Close()
                    dr = Nothing

                    Dim qq As String = ""
                    ' Stores '64' or '32' in the bit column according to the OS bitness.
                    If Environment.Is64BitOperatingSystem Then
                        qq = "UPDATE ProBase SET version = @version, acces = acces + 1, dateder = NOW(), syst = @syst, bit = '64' WHERE auth = @auth"
                    Else
                        qq = "UPDATE ProBase SET version = @version, acces = acces + 1, dateder = NOW(), syst = @syst, bit = '32' WHERE auth = @auth"
                    End If
                    Dim mysqlCommand5 = New MySqlCommand
                    With mysqlCommand5
                        .Connection = conn
                        .CommandType = CommandType.Text
                        .CommandText = qq
                        .Parameters.AddWithValue("@version", My.Application.Info.Version.ToString)
                        .Parameters.AddWithValue("@syst", My.Computer.Info.OSFullName.ToString & " / " & My.Computer.Info.OSVersion.ToString)
                        ' If no active row has ever set lacle, the update is sent with an empty
                        ' key.
                        .Parameters.AddWithValue("@auth", If(lacle, ""))
                        .ExecuteNonQuery()
                    End With

                    If conn.State = ConnectionState.Open Then
                        DisconnectDatabase()
                    End If

                End If

            Else
                ' With no licence file there is no database access at all; nofile records this
                ' case.
                licence = False
                Form1.Text = "ProBase " & My.Application.Info.Version.ToString & " Licence non activée..."
                nofile = True
            End If


        Catch ex As Exception
            DisconnectDatabase()
            licence = False
        End Try
    End Sub

    ''' <summary>
    ''' A failed connection or query raises to the caller, once the connection is closed.
    ''' </summary>
    Public Sub verver()
        Dim str As String = ""
        Dim commande As New MySqlCommand

        ConnectDatabase()

        ''VERIF SI UNE VERSION EST DISPO
        With commande
            .Connection = conn
            ' 10 seconds; the second With keeps this timeout and only repeats the connection and
            ' type.
            .CommandTimeout = 10
            .CommandType = CommandType.Text
        End With

        Try
            With commande
                .Connection = conn
                .CommandType = CommandType.Text
                .CommandText = "SELECT message FROM messages WHERE logiciel LIKE 'PROBASE'"
                ' ExecuteScalar returns Nothing when no row matches, and Regex.Match then throws
                ' ArgumentNullException after Finally has closed the connection.
                str = .ExecuteScalar
            End With

            ' From "version 3.12.5 disponible" this yields "3.12.5"; with no match, versite
            ' becomes an empty string.
            versite = System.Text.RegularExpressions.Regex.Match(str, "[0-9]{1,2}[.]([0-9]{1,2})[.]([0-9]{1,2})").ToString() 'extrait version à partir d'un string!
        Finally
            DisconnectDatabase()
        End Try
    End Sub


End Module

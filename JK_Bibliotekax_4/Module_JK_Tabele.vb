Public Module Module_JK_Tabele
    Friend Const PAR_SERWER As String = "Serwer SQL"
    Friend Const PAR_UZYTKOWNIK As String = "Użytkownik SQL (pusty: logowanie Windows)"
    Friend Const PAR_HASLO As String = "Hasło SQL"
    Friend Const PAR_OPERATOR As String = "Operator Optima"
    Friend Const PAR_HASLO_OPERATORA As String = "Hasło operatora Optima"
    Friend Const PAR_FIRMY As String = "Firmy Optima (Nazwa;Baza|Nazwa;Baza)"

    Public _Serwer As String = ""
    Public _Serwer_User As String = ""
    Public _Serwer_Haslo As String = ""
    Public _Serwer_Integrated_Security As Boolean = True
    Public Connection_Baza As SqlClient.SqlConnection
    Public Tabela_WykonajPolecenie_Baza_Command As SqlClient.SqlCommand
    Private Form_Glowny As Form_Pusta

    ''' <summary>
    ''' Registers the connection parameters, reads the SQL ones and builds, without opening it, the
    ''' connection to the first company's database; shows it and sets the form's Tag to True.
    ''' The other arguments are not used by this program.
    ''' </summary>
    Public Sub Ustal_Connection(ByVal Form As Form_Pusta, ByVal ParamArray Pozostale() As Object)
        Const TEKST = JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.TextBox
        With JK_Module1.MyApp_Par_Dodatkowe
            .AddNew(PAR_SERWER, "(local)", "", TEKST, Nothing)
            .AddNew(PAR_UZYTKOWNIK, "", "", TEKST, Nothing)
            .AddNew(PAR_HASLO, "", "", TEKST, Nothing)
            If JK_Module1._Wspolpraca_Z_Optima Then
                .AddNew(PAR_OPERATOR, "ADMIN", "", TEKST, Nothing)
                .AddNew(PAR_HASLO_OPERATORA, "", "", TEKST, Nothing)
                .AddNew(PAR_FIRMY, "DEMO;CDN_DEMO", "", TEKST, Nothing)
            End If
        End With
        _Serwer = Rejestr_Odczytaj(PAR_SERWER, False)
        _Serwer_User = Rejestr_Odczytaj(PAR_UZYTKOWNIK, False)
        _Serwer_Haslo = Rejestr_Odczytaj(PAR_HASLO, False)
        _Serwer_Integrated_Security = _Serwer_User = ""
        Dim polaczenie As New SqlClient.SqlConnectionStringBuilder With {.DataSource = _Serwer,
            .InitialCatalog = Rejestr_Odczytaj(PAR_FIRMY, False).Split("|"c)(0).Split(";"c).Last,
            .IntegratedSecurity = _Serwer_Integrated_Security}
        If Not _Serwer_Integrated_Security Then polaczenie.UserID = _Serwer_User : polaczenie.Password = _Serwer_Haslo
        Connection_Baza = New SqlClient.SqlConnection(polaczenie.ConnectionString)
        Form_Glowny = Form
        Tabeal_STAT()
        Form.Tag = True
    End Sub

    ''' <summary>Shows the server and database of Connection_Baza in the form's top strip.</summary>
    Public Sub Tabeal_STAT()
        Form_Glowny.SS_Gorny.Items(0).Text = "Serwer: " & Connection_Baza.DataSource & "   Baza: " & Connection_Baza.Database
    End Sub
End Module

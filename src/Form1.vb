' Imports a sales VAT register from a CSV file into the accounting database through the CDN COM
' objects. Wczytaj_CSV writes a temporary schema.ini next to the chosen file, reads the file with
' the ACE text driver into _DataTable and sorts it by document number. Importuj then logs in and
' runs Dodaj_Vat, which walks the rows, opens one VAT record for each run of equal values in
' column 1 and adds one element per row. Contractors are looked up by code or NIP, created by
' Dodaj_KNT when the lookup throws, or replaced by the !NIEOKREŚLONY! record when a registry
' parameter says so. A record is saved through Zapisz_Dokument only when its duplicate check
' returns an empty string.
Imports System
Imports System.IO
Imports System.Data.OleDb


Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.Module_JK_Licencja
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.module_jk_progres
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.Module_Komunikat
Imports JK_Bibliotekax_4.Module_Form_Status
Imports JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy

Imports VB = Microsoft.VisualBasic
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.JK_Wielofirmowosc_Module
Imports System.Xml.Serialization

Imports SystemPlik = System.IO
Imports CDNBase
Imports CDNHeal
Imports CDNRVAT
Imports OP_KASBOLib

Public Class Form1
    Inherits Form_Pusta
    Public GenerujDokumenty_BLAD As Boolean = False

    Public Form_Status As JK_Form_Status = Nothing

    Public JK_Progres As New JK_Progress
    ''' <summary>
    ''' Rows of the last loaded CSV, with columns named F1 upward by the text driver because HDR=No;
    ''' filled by Wczytaj_CSV and read by Dodaj_Vat.
    ''' </summary>
    Public _DataTable As New DataTable

    ''' <summary>
    ''' Declared without a type, so the addNew call on the contractor collection in Dodaj_KNT is
    ''' bound at run time.
    ''' </summary>
    Dim Podmioty
    Public demo As Boolean = True
    Public _load As Boolean = True
    ''' <summary>
    ''' Session for contractor work; Dodaj_KNT and Uzyj_KNT_Nieokreslony each replace it with a
    ''' fresh session.
    ''' </summary>
    Private sesja_KNT As CDNBase.AdoSession


    ''' <summary>
    ''' Registers a Tak/Nie parameter defaulting to Nie; Dodaj_KNT later reads it back from the
    ''' registry under the same text.
    ''' </summary>
    Sub New()

        ' To wywołanie jest wymagane przez projektanta.
        InitializeComponent()

        ' Dodaj wszelkie dodatkowe informacje inicjujące po wywołaniu funkcji InitializeComponent().

        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Używaj tylko kontrahenta !NIEOKREŚLONY! <Tak/Nie>", "Nie", "", MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox_Lista,
                                                                     {"Tak", "Nie"})

        JK_Funkcje_Graficzne.JK_Dodaj_Handler_MouseEnter_Leave(Me)
        _Wspolpraca_Z_Optima = True
        _Sprawdzac_Wersje = False
        Module_JK_Tabele.Ustal_Connection(Me, True, "KB;KP", True)
        ' Ustal_Connection is given the form itself; when the form's Tag then compares equal to
        ' False, the program ends before the form is shown.
        If Tag = False Then
            End
        End If

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        SS_Dolny.Visible = True
        SS_Gorny.Visible = True

        TSL_Status.TextAlign = ContentAlignment.MiddleLeft

        ' In demo mode the CSV query returns at most five rows, and Dodaj_Vat adds a note to its
        ' first message.
        demo = Module_JK_Licencja._Czy_Wersja_Demo
        Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)


        Text = "Import VAT z CSV [" & _Licencja_Wersja & " ver." & My.Application.Info.Version.ToString & "]"
        JK_Wielofirmowosc_Module.JK_OPT_Wielofirmowosc(Me, False)

        My.Application.DoEvents()

        ' _load turns False only after the multi-company setup has run, marking the end of
        ' loading.
        _load = False
        TSL_Status.Visible = True
        TSL_Status.Text = ""
    End Sub
    ''' <summary>
    ''' Returns a contractor for a CSV row: the !NIEOKREŚLONY! record when the parameter reads TAK
    ''' (compared after trimming and uppercasing), otherwise a newly created one.
    ''' </summary>
    Function Dodaj_KNT(ByVal pom_tab_TraNag_row As DataRow) As CDNHeal.Kontrahent
        Dim rKontrahent_KNT As Kontrahent = Nothing
        If JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Używaj tylko kontrahenta !NIEOKREŚLONY! <Tak/Nie>", False).Trim.ToUpper = "TAK" Then
            Form_Status_Dodaj_Opis("#PUżyję kontrahenta: !NIEOKREŚLONY!", False, "", False, False)
            rKontrahent_KNT = Uzyj_KNT_Nieokreslony(rKontrahent_KNT, pom_tab_TraNag_row)
        Else

            sesja_KNT = JK_OPT_Login.CreateSession
            Try
                Podmioty = sesja_KNT.CreateObject("CDN.Kontrahenci")
                rKontrahent_KNT = Podmioty.addNew
                ' Same formula as the code lookup in Dodaj_Vat, so a contractor created here is
                ' found by code for later rows; a 25-character column 0 keeps its first 20
                ' characters, giving a 23-character code.
                rKontrahent_KNT.Akronim = "Dz." & Mid(pom_tab_TraNag_row.Item(0) & "", 1, 20)
                rKontrahent_KNT.Finalny = 1
                rKontrahent_KNT.NipE = pom_tab_TraNag_row.Item(7).ToString.Replace(" ", "").Replace("-", "").Trim


                ' The name in column 6 is cut into 50-character parts: a 120-character name fills
                ' Nazwa1 with 50, Nazwa2 with 50 and Nazwa3 with 20; anything past 150 is dropped.
                rKontrahent_KNT.Nazwa1 = Mid(pom_tab_TraNag_row.Item(6) & "", 1, 50)
                rKontrahent_KNT.Nazwa2 = Mid(pom_tab_TraNag_row.Item(6) & "", 51, 50)
                rKontrahent_KNT.Nazwa3 = Mid(pom_tab_TraNag_row.Item(6) & "", 101, 50)

                rKontrahent_KNT.Adres.Ulica = pom_tab_TraNag_row.Item(10) & ""
                rKontrahent_KNT.Adres.KodPocztowyZKreska = pom_tab_TraNag_row.Item(8) & ""

                rKontrahent_KNT.Adres.Miasto = pom_tab_TraNag_row.Item(9) & ""
                ' Column 9 fills both the city and the post office.
                rKontrahent_KNT.Adres.Poczta = pom_tab_TraNag_row.Item(9) & ""

                sesja_KNT.Save()
                Form_Status_Dodaj_Opis("#PDodano kontrahenta: " & pom_tab_TraNag_row.Item(6) & "", False, "", False, False)
                ' After saving, the contractor is read again by its code, with quotes doubled, and
                ' that object is returned.
                rKontrahent_KNT = sesja_KNT.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & Tekst_Filtra(rKontrahent_KNT.Akronim) & "'")
            Catch ex As Exception
                ' Any failure while creating or reading back the contractor falls back to the
                ' !NIEOKREŚLONY! record.
                Form_Status_Dodaj_Opis("#PBłąd dodawania kontrahenta: " & pom_tab_TraNag_row.Item(6) & "|Użyję kontrahenta: !NIEOKREŚLONY!", False, "", False, False)
                rKontrahent_KNT = Uzyj_KNT_Nieokreslony(rKontrahent_KNT, pom_tab_TraNag_row)
            End Try
        End If
        Return rKontrahent_KNT
    End Function
    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted filter literal, e.g. O'Neil becomes
    ''' O''Neil; Nothing gives an empty string.
    ''' </summary>
    Private Function Tekst_Filtra(ByVal wartosc As String) As String
        If wartosc Is Nothing Then Return ""
        Return wartosc.Replace("'", "''")
    End Function

    ''' <summary>
    ''' The incoming contractor argument is overwritten at once; the row's NIP, name and address are
    ''' set on the fetched record, and this method does not save sesja_KNT.
    ''' </summary>
    Private Function Uzyj_KNT_Nieokreslony(ByVal rKontrahent_KNT As CDNHeal.Kontrahent, ByVal pom_tab_TraNag_row As DataRow) As CDNHeal.Kontrahent
        sesja_KNT = JK_OPT_Login.CreateSession
        rKontrahent_KNT = sesja_KNT.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='!NIEOKREŚLONY!'")

        rKontrahent_KNT.NipE = pom_tab_TraNag_row.Item(7).ToString.Replace(" ", "").Replace("-", "").Trim
        rKontrahent_KNT.Nazwa1 = Mid(pom_tab_TraNag_row.Item(6) & "", 1, 50)
        rKontrahent_KNT.Nazwa2 = Mid(pom_tab_TraNag_row.Item(6) & "", 51, 50)
        rKontrahent_KNT.Nazwa3 = Mid(pom_tab_TraNag_row.Item(6) & "", 101, 50)

        rKontrahent_KNT.Adres.Ulica = pom_tab_TraNag_row.Item(10) & ""
        rKontrahent_KNT.Adres.KodPocztowyZKreska = pom_tab_TraNag_row.Item(8) & ""
        rKontrahent_KNT.Adres.Miasto = pom_tab_TraNag_row.Item(9) & ""
        rKontrahent_KNT.Adres.Poczta = pom_tab_TraNag_row.Item(9) & ""

        Return rKontrahent_KNT
    End Function


    Private Sub Button_Wczytaj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Wczytaj.Click
        Wczytaj_CSV()
    End Sub

    Private Sub Button_Zapisz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Zapisz.Click
        Importuj()
    End Sub
    Private Sub Importuj()
        ' The VAT import runs only after a successful login; the button is then disabled, so the
        ' same table cannot be imported again without reloading. The progress window is hidden
        ' either way.
        If JK_CDN_LogowanieAutomatyczne("KB;KP", Nothing) = True Then
            Dodaj_Vat()
            Button_Zapisz.Enabled = False
        End If
        JK_Progres_Ukryj(JK_Progres)
    End Sub

    Private Sub ComboBox_Bazy_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox_Bazy_Wielofirmowosc.SelectedIndexChanged
        If _Licencja_WersjaNr > 1 Then
            Dim wybor() As String
            wybor = Me.ComboBox_Bazy_Wielofirmowosc.Text.Split(";")
            ' The selected text must hold at least two parts split by ";"; the second part is the
            ' database name, e.g. "Firma;BAZA_A" gives Initial Catalog=BAZA_A.
            Dim polaczenie As String = "Data Source=" & _Serwer & ";Initial Catalog=" & wybor(1) &
                                           ";" & IIf(_Serwer_Integrated_Security = True,
                                                     "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & (_Serwer_Haslo)).ToString

            ' Errors while closing the previous connection are ignored so the new one can still be
            ' opened.
            Try
                Connection_Baza.Close()
            Catch ex As Exception

            End Try
            Connection_Baza = New SqlClient.SqlConnection(polaczenie)
            Connection_Baza.Open()
            Tabela_WykonajPolecenie_Baza_Command = New SqlClient.SqlCommand()
            Tabela_WykonajPolecenie_Baza_Command.Connection = Connection_Baza
            Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 15
            Tabela_WykonajPolecenie_Baza_Command.CommandType = CommandType.Text
            Tabeal_STAT()
        End If

    End Sub

    Private Sub Wczytaj_CSV()
        _DataTable = New DataTable
        Button_Zapisz.Enabled = False
        OpenFileDialog1.Filter = "Plik CSV|*.csv"
        OpenFileDialog1.FileName = "*.csv"
        OpenFileDialog1.ShowDialog()
        Refresh()
        ' On cancel the dialog keeps the preset "*.csv", so nothing is loaded.
        If Not OpenFileDialog1.FileName = "*.csv" Then
            JK_Progres_Pokaz_Center_Form(Me, JK_Progres)
            Try
                ' Replacing the file name with an empty string leaves the folder path, e.g.
                ' D:\import\vat.csv gives D:\import\, where the text driver looks for schema.ini.
                Using fs As FileStream =
                               New FileStream(OpenFileDialog1.FileName.Replace(OpenFileDialog1.SafeFileName, "") & "schema.ini",
                                                             FileMode.Create,
                                                             FileAccess.Write)
                    Using sw As StreamWriter = New StreamWriter(fs)
                        sw.WriteLine("[" & OpenFileDialog1.SafeFileName & "]")
                        sw.WriteLine("Format=CSVDelimited")
                        sw.WriteLine("DecimalSymbol=.")
                        sw.WriteLine("DateTimeFormat=yyyy-MMM-dd")
                        ' Writes 24 column entries, all typed as text, so dates and amounts reach
                        ' Dodaj_Vat as strings.
                        For i1 = 0 To 23
                            sw.WriteLine("Col" & CStr(i1) & "=" & "F" & CStr(i1) & " Text Width 100")
                        Next
                        sw.Close()
                        sw.Dispose()
                    End Using
                    fs.Close()
                    fs.Dispose()
                End Using
                ' Data Source is the folder and the file name acts as the table;
                ' CharacterSet=65001 reads the file as UTF-8.
                Dim sConnection As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & _
                                            OpenFileDialog1.FileName.Replace(OpenFileDialog1.SafeFileName, "") & _
                                            ";Extended Properties=""Text;HDR=No;IMEX=1;CharacterSet=65001"""
                Dim sCommand As String = "SELECT " & IIf(_Czy_Wersja_Demo, " TOP  5 ", "") & " * FROM [" & OpenFileDialog1.SafeFileName & "]"
                Dim oConnection As New OleDb.OleDbConnection(sConnection)
                Try
                    oConnection.Open()
                    Dim oCommand As New OleDb.OleDbCommand(sCommand, oConnection)
                    Dim oDataAdapter As New OleDb.OleDbDataAdapter(oCommand)
                    oDataAdapter.Fill(_DataTable)
                    oDataAdapter.Dispose()
                    oCommand.Dispose()
                    oConnection.Close()
                Finally
                    ' Also when the file cannot be read, the connection is released and schema.ini removed.
                    oConnection.Dispose()
                    Try
                        ' A failed delete is caught so that it does not abort a load that has
                        ' already succeeded.
                        SystemPlik.File.Delete(OpenFileDialog1.FileName.Replace(OpenFileDialog1.SafeFileName, "") & "schema.ini")
                    Catch ex As Exception
                        oo()
                    End Try
                End Try
                ' Dodaj_Vat starts a new document only when column 1 changes from one row to the
                ' next, so all rows of one invoice must stay adjacent after this sort by the second
                ' column (F2, the document number).
                _DataTable = _DataTable.Select("1=1", "F2 ASC").CopyToDataTable

                ' Import is enabled only once reading and sorting have both succeeded.
                Button_Zapisz.Enabled = True
            Catch ex As Exception
                JK_Progres_Ukryj(JK_Progres)
                JK_Komunikat(_Tlo.Czerwone, _Ikona.Stop_, "Błąd", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
            End Try
            JK_Progres_Ukryj(JK_Progres)
        End If
    End Sub

    Sub Dodaj_Vat()

        ' An empty table creates nothing; only the status label is reset.
        If _DataTable.Rows.Count > 0 Then
            dodajopis("Liczba dokumentów do przeniesienia: " & CStr(_DataTable.Rows.Count) & _
          IIf(demo, " - wersja DEMO przenosi max 5 dokumentów.", ""))

            Dim ost_dok = ""
            Dim vat As CDNRVAT.VATClass = Nothing
            For Each row As DataRow In _DataTable.Rows
                ' Rows with an empty column 6 are skipped entirely and add no element to any
                ' document.
                If Not IsDBNull(row.Item(6)) Then
                    dodajopis("Generuję zapisy vat dla kontrahenta: " & row.Item(6))
                    TSL_Status.Text = "Generuję zapisy vat dla kontrahenta: " & row.Item(6)
                    My.Application.DoEvents()
                    Try
                        ' vat still holds the previous row's document here.

                        If ost_dok.Trim <> (row.Item(1) & "").trim() Then


                            ' The previous document is saved before the session is replaced,
                            ' because Zapisz_Dokument saves whatever session JK_OPT_Sesja holds.
                            If ost_dok.Trim <> "" Then Zapisz_Dokument(vat)

                            Module_OPT_LogowanieAutomatyczne.JK_OPT_Sesja = Module_OPT_LogowanieAutomatyczne.JK_OPT_Login.CreateSession

                            vat = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").AddNew()

                            Dim rKontrahent As CDNHeal.Kontrahent
                            Try
                                ' RadioButton1 looks the contractor up by code built from column
                                ' 0; otherwise it uses the NIP from column 7 with spaces and
                                ' dashes removed.
                                If RadioButton1.Checked Then
                                    rKontrahent = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & Tekst_Filtra("Dz." & Mid(row.Item(0) & "", 1, 20)) & "'")
                                Else
                                    rKontrahent = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Nip='" & Tekst_Filtra(row.Item(7).ToString.Replace(" ", "").Replace("-", "").Trim) & "'")
                                End If
                            Catch ex As Exception
                                ' Item throws when no contractor matches, and that is what
                                ' triggers creation.
                                rKontrahent = Dodaj_KNT(row)
                            End Try
                            vat.Podmiot = rKontrahent
                            vat.Dokument = row.Item(1) & "".Trim
                            ' ost_dok changes only once the new document's number is set, and
                            ' later rows are compared against it.
                            ost_dok = vat.Dokument.Trim

                            ' Type and register are the same for every document.
                            vat.Typ = 2
                            vat.Rejestr = "SPRZEDAŻ"
                            Form_Status_Dodaj_Opis("#S    Ustawiono rejestr: " & vat.Rejestr, False, "", False, False)

                            ' Column 4 supplies both the entry date and the issue date; column 5
                            ' supplies the operation date.
                            vat.DataZap = row.Item(4)
                            vat.DataOpe = row.Item(5)
                            vat.DataWys = row.Item(4)

                            ' Every document gets the payment form named 'przelew'.
                            Dim rFormaPlatnosci As OP_KASBOLib.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='przelew'")

                            vat.FormaPlatnosci = rFormaPlatnosci
                            vat.Korekta = IIf(row.Item(2).ToString.ToUpper = "FK", 1, 0)
                            ' For a correction (column 2 is FK) the corrected number is column 1
                            ' from the fourth character on, e.g. "FK/15/A" gives "15/A".
                            If vat.Korekta = 1 Then vat.KorektaDo = Mid((row.Item(1) & "").Trim, 4)

                        End If


                        ' Every row, including the one that opened the document, adds one element
                        ' to the current record.
                        Dim element As VATElement = vat.Elementy.AddNew()

                        Try
                            ' A category with a matching description is linked; if the lookup
                            ' throws, only the text goes into KatOpis.
                            Dim Kategoria As Kategoria = JK_OPT_Sesja.CreateObject("CDN.Kategorie").Item("Kat_Opis = '" & Tekst_Filtra((row.Item(17) & "").Trim) & "'")
                            element.Kategoria = Kategoria
                        Catch ex As Exception
                            dodajopis("#PNie znalazłem kategorii: " & (row.Item(17) & "") & " - dodam tylko opis!")
                            element.KatOpis = (row.Item(17) & "").Trim
                        End Try
                        ' Column 13 is the gross amount and column 15 the VAT; dots become commas
                        ' so the strings convert under a comma-decimal culture, e.g. "123.00" and
                        ' "23.00" give a net of 100.
                        element.Netto = row.Item(13).ToString.Replace(".", ",") - row.Item(15).ToString.Replace(".", ",")
                        element.VAT = row.Item(15).ToString.Replace(".", ",")

                    Catch ex As Exception
                        ' A failure is logged and the loop moves on to the next row.
                        If Not IsNothing(ex.InnerException) Then
                            dodajopis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message & vbNewLine & ex.InnerException.Message)
                        Else
                            dodajopis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message)
                        End If
                    End Try

                End If
            Next
            ' The last document has no next one to close it, so it is checked and saved here.
            Try
                If ost_dok.Trim <> "" Then Zapisz_Dokument(vat)
            Catch ex As Exception
                dodajopis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message)
            End Try

            ' The session is logged out only after the last document has been handled.
            Module_OPT_LogowanieAutomatyczne.Wylogowanie()
            My.Application.DoEvents()
        End If
        TSL_Status.Visible = True
        TSL_Status.Text = ""
    End Sub


    ''' <summary>
    ''' Closes a document: an empty duplicate check saves its session; otherwise the document is
    ''' only logged and its session is never saved.
    ''' </summary>
    Private Sub Zapisz_Dokument(ByVal vat As CDNRVAT.VATClass)
        ' The argument 0 is passed to the duplicate check unchanged; any returned text lists the
        ' clashing documents.
        Dim sDuplikat As String = vat.SprawdzDuplikatVATEx(0)
        If sDuplikat = "" Then
            Module_OPT_LogowanieAutomatyczne.JK_OPT_Sesja.Save()
        Else
            dodajopis("#CBłąd generowania zapisu VAT! - duplikacja z dokumentem(ami): " & sDuplikat)
        End If
    End Sub

    Public Sub dodajopis(ByVal opis As String)
        Form_Status_Dodaj_Opis(opis, False, "", False, False)
        ' The status form gets the full text; only the "#C" and "#P" prefixes are stripped for the
        ' status strip, so "#S" text shows as it is.
        If Mid(opis, 1, 2) = "#C" Or Mid(opis, 1, 2) = "#P" Then opis = Mid(opis, 3)
        TSL_Status.Text = opis
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Disables import until Wczytaj_CSV enables it again after a successful load.
        Button_Zapisz.Enabled = False
    End Sub
End Class

Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports Xunit
Imports JK_Bibliotekax_4

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives Form1 as a user does: its buttons, the Opcje link and the modal dialogs, which a timer
''' fills and closes. The company is a copy of stubs/DEMO.xml in a folder of the test's own.
''' </summary>
Public Class Form1Testy
    Implements IDisposable

    ' Under the test runner there is no program, so the settings live under the library's name.
    Private Const KLUCZ As String = "Software\JK\JK_Bibliotekax_4"
    ''' <summary>
    ''' A random folder per test instance, so each test gets its own company copy and CSV; Dispose
    ''' deletes it.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private Okno As JK_ImportVAT_CSV2.Form1

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test starts from a fresh copy of
    ''' DEMO.xml, taken from the working directory; OPTIMA_DANE points the Optima stub's Login at
    ''' this copy.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Folder)
        File.Copy("DEMO.xml", Path.Combine(Folder, "DEMO.xml"))
        Environment.SetEnvironmentVariable("OPTIMA_DANE", Folder)
    End Sub

    ''' <summary>
    ''' Registry, the environment variable and Application.OpenForms are process-wide, which is why
    ''' the assembly runs tests one at a time. Dispose clears all three so the next test's lookups,
    ''' such as Single on the status window, see only its own forms and no stored options.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToList takes a copy, because closing a form changes OpenForms during the loop.
        For Each otwarte In Application.OpenForms.OfType(Of Form).ToList
            otwarte.Close()
        Next
        ' False makes a missing key no error, for tests that never saved an option.
        Registry.CurrentUser.DeleteSubKeyTree(KLUCZ, False)
        Directory.Delete(Folder, True)
    End Sub

    Private Sub Uruchom()
        ' Show raises Form1's Load event; DoEvents lets its queued messages run before the
        ' assertions.
        Okno = New JK_ImportVAT_CSV2.Form1
        Okno.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>Runs dzialanie; each action in turn gets the next modal dialog that it opens.</summary>
    Private Sub Przy_Dialogach(ByVal dzialanie As Action, ByVal ParamArray akcje() As Action(Of Form))
        ' Dialogs already passed to an action, so a dialog still open on a later tick is not
        ' handled twice.
        Dim obsluzone As New List(Of Form)
        ' A Windows Forms timer ticks through the message loop, and ShowDialog runs its own loop,
        ' so ticks still arrive while dzialanie is blocked inside a modal dialog.
        Using zegar As New Timer With {.Interval = 100}
            AddHandler zegar.Tick, Sub()
                                       ' OpenForms lists forms in the order they opened, so
                                       ' LastOrDefault takes the newest unhandled modal one, such
                                       ' as an error box opened over another dialog.
                                       Dim dialog = Application.OpenForms.OfType(Of Form).LastOrDefault(Function(f) f.Modal AndAlso Not obsluzone.Contains(f))
                                       ' Once every action has been used, later dialogs are left
                                       ' alone.
                                       If dialog Is Nothing OrElse obsluzone.Count = akcje.Length Then Return
                                       ' The dialog is marked before its action runs, so an action
                                       ' that does not close it at once is not given it again.
                                       obsluzone.Add(dialog)
                                       ' The count picks the action: the first dialog goes to
                                       ' akcje(0), the second to akcje(1).
                                       akcje(obsluzone.Count - 1)(dialog)
                                   End Sub
            zegar.Start()
            ' Runs on the test thread; the Using disposes the timer once dzialanie returns, so no
            ' tick outlives the call.
            dzialanie()
        End Using
    End Sub

    Private Shared Sub Kliknij(ByVal dialog As Form, ByVal przycisk As String)
        ' First throws when the dialog has no button with that text.
        dialog.Controls.OfType(Of Button).First(Function(b) b.Text = przycisk).PerformClick()
    End Sub

    ''' <summary>
    ''' Writes the CSV and opens it with "Otwórz plik XLS" (Nothing cancels the file dialog); the
    ''' further actions get the dialogs that follow.
    ''' </summary>
    Private Sub Wczytaj(ByVal wiersze As String(), ByVal ParamArray dalej() As Action(Of Form))
        Dim plik = Path.Combine(Folder, "faktury.csv")
        ' With Nothing no file is written, and the file dialog is cancelled below.
        If wiersze IsNot Nothing Then File.WriteAllLines(plik, wiersze)
        Dim wybierz As Action(Of Form) = Sub(dialog)
                                             If wiersze Is Nothing Then Kliknij(dialog, "Cancel") : Return
                                             ' The file name box is found by its initial text, the
                                             ' filter *.csv, and is given the full path.
                                             dialog.Controls.OfType(Of ComboBox).First(Function(c) c.Text = "*.csv").Text = plik
                                             Kliknij(dialog, "Open")
                                         End Sub
        ' The file dialog is always the first action; dalej handles any dialogs opened after it.
        Przy_Dialogach(AddressOf Okno.Button_Wczytaj.PerformClick, {wybierz}.Concat(dalej).ToArray)
    End Sub

    ''' <summary>Clicks "Rozpocznij import" and returns the title of a message it showed, if any.</summary>
    Private Function Importuj() As String
        ' Stays Nothing when the click opens no modal dialog, so a clean import returns Nothing.
        Dim komunikat As String = Nothing
        Przy_Dialogach(AddressOf Okno.Button_Zapisz.PerformClick, Sub(dialog)
                                                                     komunikat = dialog.Text
                                                                     dialog.Close()
                                                                 End Sub)
        Return komunikat
    End Function

    Private Shared Function Wiersz(ByVal kod As String, ByVal dokument As String, ByVal typ As String, ByVal nazwa As String,
                                   ByVal brutto As String, ByVal vat As String, ByVal kategoria As String) As String
        ' Eighteen columns: kod, dokument, typ, nazwa, brutto, vat and kategoria go to positions
        ' 0, 1, 2, 6, 13, 15 and 17; both dates, the NIP and the address are fixed.
        Return String.Join(",", kod, dokument, typ, "", "2026-01-15", "2026-01-14", nazwa, "521-301-72-28", "00-950",
                           "Warszawa", "Prosta 1", "", "", brutto, "", vat, "", kategoria)
    End Function

    Private Function Firma() As XElement
        ' Read from disk again on each call, so the assertions see what the session's Save wrote.
        Return XDocument.Load(Path.Combine(Folder, "DEMO.xml")).Root
    End Function

    <Fact>
    Public Sub Start_pokazuje_okno_z_firma_i_paskami()
        Uruchom()
        Assert.Equal("Import VAT z CSV [DEMO ver.1.0.0.0]", Okno.Text)
        ' The registry is empty, so the combo shows the default registered in Ustal_Connection.
        Assert.Equal({"DEMO;CDN_DEMO"}, Okno.ComboBox_Bazy_Wielofirmowosc.Items.Cast(Of String))
        Assert.True(Okno.SS_Dolny.Visible)
    End Sub

    <Fact>
    Public Sub Wczytanie_csv_w_demo_daje_piec_wierszy_posortowanych_a_bledy_nic()
        Uruchom()
        ' Seven rows in the order K5, K3, K1, K4, K2, K0, K6: the demo keeps the first five lines
        ' of the file, and sorting them gives FV/1 to FV/5, so FV/0 and FV/6 are dropped.
        Wczytaj({Wiersz("K5", "FV/5", "FV", "A", "1", "0", ""), Wiersz("K3", "FV/3", "FV", "A", "1", "0", ""),
                 Wiersz("K1", "FV/1", "FV", "A", "1", "0", ""), Wiersz("K4", "FV/4", "FV", "A", "1", "0", ""),
                 Wiersz("K2", "FV/2", "FV", "A", "1", "0", ""), Wiersz("K0", "FV/0", "FV", "A", "1", "0", ""),
                 Wiersz("K6", "FV/6", "FV", "A", "1", "0", "")})
        Assert.Equal({"FV/1", "FV/2", "FV/3", "FV/4", "FV/5"}, Okno._DataTable.Rows.Cast(Of DataRow).Select(Function(w) w(1).ToString))
        Assert.True(Okno.Button_Zapisz.Enabled)
        Assert.False(File.Exists(Path.Combine(Folder, "schema.ini")))

        ' Cancelling the file dialog empties the table.
        Wczytaj(Nothing)
        Assert.Equal(0, Okno._DataTable.Rows.Count)
        Assert.False(File.Exists(Path.Combine(Folder, "schema.ini")))

        Dim komunikat As String = Nothing
        ' The unclosed quote makes the line unreadable, which raises the error box titled Błąd and
        ' disables import.
        Wczytaj({"K1,""FV/1"}, Sub(blad)
                                  komunikat = blad.Text
                                  blad.Close()
                              End Sub)
        Assert.Equal("Błąd", komunikat)
        Assert.False(Okno.Button_Zapisz.Enabled)
    End Sub

    <Fact>
    Public Sub Import_zapisuje_kazdy_dokument_a_duplikatu_ani_nieistniejacej_firmy_nie()
        Uruchom()
        Dim faktury = {Wiersz("K1", "FV/2", "FV", "Alfa", "123.45", "23.45", "Sprzedaż towarów"),
                       Wiersz("K2", "FK/FV/1", "FK", "Beta", "-24.60", "-4.60", "Sprzedaż usług"),
                       Wiersz("K1", "FV/1", "FV", "Alfa", "246.00", "46.00", "Sprzedaż towarów"),
                       Wiersz("K1", "FV/1", "FV", "Alfa", "12.30", "2.30", "Sprzedaż usług"),
                       Wiersz("K3", "FV/3", "FV", "Gamma", "100.00", "0.00", "Inne")}
        ' Both FV/1 lines for K1 become a single document with two elements: nettos 246.00 - 46.00
        ' = 200 and 12.30 - 2.30 = 10. The FK line gets netto -24.60 - -4.60 = -20 and KorektaDo
        ' FV/1. Documents are numbered in sorted order, with FK before FV.
        Wczytaj(faktury)
        Assert.Null(Importuj())
        Dim dane = Firma()
        Assert.Equal({"FK/FV/1 Dz.K2 FV/1", "FV/1 Dz.K1 ", "FV/2 Dz.K1 ", "FV/3 Dz.K3 "},
                     dane.<RejestryVat>.Select(Function(r) r.<VaN_Dokument>.Value & " " & r.<VaN_KntKod>.Value & " " & r.<VaN_KorektaDo>.Value))
        Assert.Equal({"1 -20 Sprzedaż usług ", "2 200 Sprzedaż towarów ", "2 10 Sprzedaż usług ", "3 100 Sprzedaż towarów ", "4 100  Inne"},
                     dane.<ElementyVat>.Select(Function(e) e.<VaE_VaNID>.Value & " " & e.<VaE_Netto>.Value & " " & e.<VaE_Kategoria>.Value & " " & e.<VaE_KatOpis>.Value))
        ' Each new contractor's code gets the Dz. prefix, and its NIP is stored without dashes.
        Assert.Equal({"!NIEOKREŚLONY! ", "Dz.K2 5213017228", "Dz.K1 5213017228", "Dz.K3 5213017228"},
                     dane.<Kontrahenci>.Select(Function(k) k.<Knt_Kod>.Value & " " & k.<Knt_Nip>.Value))

        Wczytaj(faktury)
        ' Importing the same file again adds nothing; duplicates are reported in the status
        ' window, not in a message box.
        Assert.Null(Importuj())
        Assert.Equal(4, Firma().<RejestryVat>.Count)
        Dim status = Application.OpenForms.OfType(Of JK_Form_Status).Single.Controls(0).Text
        ' The RichTextBox separates lines with a line feed alone; FV/3, the last document, is the
        ' one checked.
        Assert.Contains(vbLf & "Błąd generowania zapisu VAT! - duplikacja z dokumentem(ami): FV/3", status)

        File.Delete(Path.Combine(Folder, "DEMO.xml"))
        Wczytaj(faktury)
        ' Without the company file the stub's Login throws, so the error box appears and nothing
        ' is saved.
        Assert.Equal("Błąd logowania do Optimy", Importuj())
        Assert.False(File.Exists(Path.Combine(Folder, "DEMO.xml")))
    End Sub

    <Fact>
    Public Sub Opcja_NIEOKRESLONY_z_okna_opcji_zastepuje_nowego_kontrahenta()
        Uruchom()
        ' LinkLabel has no public way to click it, so the protected OnLinkClicked is invoked to
        ' raise LinkClicked and open the options dialog.
        Przy_Dialogach(Sub() GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(
                           Okno._Form_Opcje, {New LinkLabelLinkClickedEventArgs(Okno._Form_Opcje.Links(0))}),
                       Sub(opcje)
                           ' The dialog's only list option is set to Tak, and OK stores it in the
                           ' registry.
                           opcje.Controls(0).Controls.OfType(Of ComboBox).Single.SelectedItem = "Tak"
                           opcje.AcceptButton.PerformClick()
                       End Sub)
        Wczytaj({Wiersz("K9", "FV/9", "FV", "Delta SA", "246.00", "46.00", "Sprzedaż towarów")})
        Importuj()
        Dim dane = Firma()
        ' The new contractor's code becomes !NIEOKREŚLONY!, while its name and NIP still come from
        ' the CSV row.
        Assert.Equal("!NIEOKREŚLONY! Delta SA 5213017228", dane.<RejestryVat>.<VaN_KntKod>.Value & " " &
                     dane.<RejestryVat>.<VaN_KntNazwa>.Value & " " & dane.<RejestryVat>.<VaN_KntNip>.Value)
        Assert.Single(dane.<Kontrahenci>)
    End Sub

    <Fact>
    Public Sub Demo_oferuje_tylko_pierwsza_firme_i_nie_przelacza_polaczenia()
        ' Written before start-up, so the registry holds two companies for Ustal_Connection and
        ' the combo to read.
        JK_Rejestry.Rejestr_Zapisz("Firmy Optima (Nazwa;Baza|Nazwa;Baza)", "FIRMA1;CDN_F1|FIRMA2;CDN_F2", False)
        Uruchom()
        Assert.Equal({"FIRMA1;CDN_F1"}, Okno.ComboBox_Bazy_Wielofirmowosc.Items.Cast(Of String))
        ' The database is the part after the semicolon of the first entry: FIRMA1;CDN_F1 gives
        ' CDN_F1.
        Assert.Equal("Serwer: (local)   Baza: CDN_F1", Okno.SS_Gorny.Items(0).Text)
        Dim polaczenie = Module_JK_Tabele.Connection_Baza
        Okno.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = -1
        Okno.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = 0
        ' Selecting the company again does not rebuild the connection; the object is the same one.
        Assert.Same(polaczenie, Module_JK_Tabele.Connection_Baza)
    End Sub
End Class

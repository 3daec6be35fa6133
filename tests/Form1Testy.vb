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
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private Okno As JK_ImportVAT_CSV2.Form1

    Public Sub New()
        Directory.CreateDirectory(Folder)
        File.Copy("DEMO.xml", Path.Combine(Folder, "DEMO.xml"))
        Environment.SetEnvironmentVariable("OPTIMA_DANE", Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each otwarte In Application.OpenForms.OfType(Of Form).ToList
            otwarte.Close()
        Next
        Registry.CurrentUser.DeleteSubKeyTree(KLUCZ, False)
        Directory.Delete(Folder, True)
    End Sub

    Private Sub Uruchom()
        Okno = New JK_ImportVAT_CSV2.Form1
        Okno.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>Runs the action on the next modal dialog, while the program waits for it.</summary>
    Private Sub Przy_Dialogu(ByVal akcja As Action(Of Form))
        Dim zegar As New Timer With {.Interval = 100}
        AddHandler zegar.Tick, Sub()
                                   Dim dialog = Application.OpenForms.OfType(Of Form).LastOrDefault(Function(f) f.Modal)
                                   If dialog Is Nothing Then Return
                                   zegar.Stop()
                                   akcja(dialog)
                               End Sub
        zegar.Start()
    End Sub

    Private Shared Sub Kliknij(ByVal dialog As Form, ByVal przycisk As String)
        dialog.Controls.OfType(Of Button).First(Function(b) b.Text = przycisk).PerformClick()
    End Sub

    ''' <summary>Writes the CSV and opens it with "Otwórz plik XLS"; Nothing cancels the file dialog.</summary>
    Private Sub Wczytaj(ByVal wiersze As String())
        Dim plik = Path.Combine(Folder, "faktury.csv")
        If wiersze IsNot Nothing Then File.WriteAllLines(plik, wiersze)
        Przy_Dialogu(Sub(dialog)
                         If wiersze Is Nothing Then Kliknij(dialog, "Cancel") : Return
                         dialog.Controls.OfType(Of ComboBox).First(Function(c) c.Text = "*.csv").Text = plik
                         Kliknij(dialog, "Open")
                     End Sub)
        Okno.Button_Wczytaj.PerformClick()
    End Sub

    ''' <summary>Clicks "Rozpocznij import" and returns the title of a message it showed, if any.</summary>
    Private Function Importuj() As String
        Dim komunikat As String = Nothing
        Przy_Dialogu(Sub(dialog)
                         komunikat = dialog.Text
                         dialog.Close()
                     End Sub)
        Okno.Button_Zapisz.PerformClick()
        Return komunikat
    End Function

    Private Shared Function Wiersz(ByVal kod As String, ByVal dokument As String, ByVal typ As String, ByVal nazwa As String,
                                   ByVal brutto As String, ByVal vat As String, ByVal kategoria As String) As String
        Return String.Join(",", kod, dokument, typ, "", "2026-01-15", "2026-01-14", nazwa, "521-301-72-28", "00-950",
                           "Warszawa", "Prosta 1", "", "", brutto, "", vat, "", kategoria)
    End Function

    Private Function Firma() As XElement
        Return XDocument.Load(Path.Combine(Folder, "DEMO.xml")).Root
    End Function

    Private Shared Function Status() As String
        Return Application.OpenForms.OfType(Of JK_Form_Status).Single.Controls(0).Text
    End Function

    <Fact>
    Public Sub Start_pokazuje_okno_z_firma_i_paskami()
        Uruchom()
        Assert.Equal("Import VAT z CSV [DEMO ver.1.0.0.0]", Okno.Text)
        Assert.Equal({"DEMO;CDN_DEMO"}, Okno.ComboBox_Bazy_Wielofirmowosc.Items.Cast(Of String))
        Assert.True(Okno.SS_Dolny.Visible)
    End Sub

    <Fact>
    Public Sub Wczytanie_csv_w_demo_daje_piec_wierszy_posortowanych_a_bledy_nic()
        Uruchom()
        Wczytaj({Wiersz("K5", "FV/5", "FV", "A", "1", "0", ""), Wiersz("K3", "FV/3", "FV", "A", "1", "0", ""),
                 Wiersz("K1", "FV/1", "FV", "A", "1", "0", ""), Wiersz("K4", "FV/4", "FV", "A", "1", "0", ""),
                 Wiersz("K2", "FV/2", "FV", "A", "1", "0", ""), Wiersz("K0", "FV/0", "FV", "A", "1", "0", ""),
                 Wiersz("K6", "FV/6", "FV", "A", "1", "0", "")})
        Assert.Equal({"FV/1", "FV/2", "FV/3", "FV/4", "FV/5"}, Okno._DataTable.Rows.Cast(Of DataRow).Select(Function(w) w(1).ToString))
        Assert.True(Okno.Button_Zapisz.Enabled)
        Assert.False(File.Exists(Path.Combine(Folder, "schema.ini")))

        Wczytaj(Nothing)
        Assert.Equal(0, Okno._DataTable.Rows.Count)
        Assert.False(File.Exists(Path.Combine(Folder, "schema.ini")))

        Dim komunikat As String = Nothing
        File.WriteAllText(Path.Combine(Folder, "faktury.csv"), "K1,""FV/1")
        Przy_Dialogu(Sub(dialog)
                         dialog.Controls.OfType(Of ComboBox).First(Function(c) c.Text = "*.csv").Text = Path.Combine(Folder, "faktury.csv")
                         Przy_Dialogu(Sub(blad)
                                          komunikat = blad.Text
                                          blad.Close()
                                      End Sub)
                         Kliknij(dialog, "Open")
                     End Sub)
        Okno.Button_Wczytaj.PerformClick()
        Assert.Equal("Błąd", komunikat)
        Assert.False(Okno.Button_Zapisz.Enabled)
    End Sub
End Class

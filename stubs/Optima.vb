' Stand-in for Optima's automation objects (CDNBase, CDNHeal, CDNRVAT, OP_KASBOLib). Optima is a host
' program for Windows that cannot be had here, so it is not rebuilt: a company is the file
' <company>.xml in the folder named by the environment variable OPTIMA_DANE (stubs/DEMO.xml is one),
' its tables hold text, and operator, password and module licences are not checked.
Imports System.Data
Imports System.Globalization

Namespace CDNBase
    Public Class Application
        Public Function Login(ByVal Uzytkownik As String, ByVal Haslo As String, ByVal Firma As String, ByVal Moduly As String) As Login
            Return New Login(IO.Path.Combine(Environment.GetEnvironmentVariable("OPTIMA_DANE") & "", Firma & ".xml"))
        End Function
    End Class

    Public Class Login
        Private Shared ReadOnly Tabele As String() = {
            "Kontrahenci:Knt_Kod,Knt_Nip,Knt_Nazwa1,Knt_Nazwa2,Knt_Nazwa3,Knt_Ulica,Knt_KodPocztowy,Knt_Miasto,Knt_Poczta",
            "FormyPlatnosci:FPl_Nazwa", "Kategorie:Kat_Opis",
            "RejestryVat:VaN_ID,VaN_Rejestr,VaN_Typ,VaN_Dokument,VaN_Korekta,VaN_KorektaDo,VaN_DataZap,VaN_DataOpe,VaN_DataWys,VaN_FPl,VaN_KntKod,VaN_KntNazwa,VaN_KntNip",
            "ElementyVat:VaE_VaNID,VaE_Kategoria,VaE_KatOpis,VaE_Netto,VaE_VAT"}
        Friend ReadOnly Plik As String
        Friend ReadOnly Dane As New DataSet("Optima")

        Friend Sub New(ByVal Plik As String)
            If Not IO.File.Exists(Plik) Then Throw New IO.FileNotFoundException("Nie ma firmy: " & Plik)
            Me.Plik = Plik
            For Each opis In Tabele
                Dim czesci = opis.Split(":"c)
                Dim tabela = Dane.Tables.Add(czesci(0))
                For Each kolumna In czesci(1).Split(","c)
                    tabela.Columns.Add(kolumna)
                Next
            Next
            Dane.Tables("Kontrahenci").Columns("Knt_Kod").Unique = True
            Dane.ReadXml(Plik, XmlReadMode.IgnoreSchema)
        End Sub

        Public Function CreateSession() As AdoSession
            Return New AdoSession With {.Login = Me}
        End Function
    End Class

    Public Class AdoSession
        Friend Login As Login
        Friend Nowe As New List(Of Action(Of DataSet))

        Public Function CreateObject(ByVal Nazwa As String) As Object
            Return New Kolekcja With {.Sesja = Me, .Tabela = Login.Dane.Tables(Nazwa.Replace("CDN.", ""))}
        End Function

        ''' <summary>Stores what this session added and writes the company file.</summary>
        Public Sub Save()
            For Each zapisz In Nowe
                zapisz(Login.Dane)
            Next
            Nowe.Clear()
            Login.Dane.WriteXml(Login.Plik)
        End Sub
    End Class

    ''' <summary>One table: Item finds a record by a filter (none throws), AddNew adds one to the session.</summary>
    Public Class Kolekcja
        Friend Sesja As AdoSession
        Friend Tabela As DataTable

        Public Function AddNew() As Object
            If Tabela.TableName = "Kontrahenci" Then
                Dim kontrahent As New CDNHeal.KontrahentClass
                Sesja.Nowe.Add(AddressOf kontrahent.Zapisz)
                Return kontrahent
            End If
            Dim vat As New CDNRVAT.VATClass With {.Dane = Sesja.Login.Dane}
            Sesja.Nowe.Add(AddressOf vat.Zapisz)
            Return vat
        End Function

        Public Function Item(ByVal Filtr As String) As Object
            Dim wiersze = Tabela.Select(Filtr)
            If wiersze.Length = 0 Then Throw New KeyNotFoundException("Nie znaleziono: " & Filtr)
            Select Case Tabela.TableName
                Case "Kontrahenci" : Return New CDNHeal.KontrahentClass(wiersze(0))
                Case "Kategorie" : Return New CDNHeal.Kategoria With {.Opis = wiersze(0)("Kat_Opis")}
                Case Else : Return New OP_KASBOLib.FormaPlatnosci With {.Nazwa = wiersze(0)("FPl_Nazwa")}
            End Select
        End Function
    End Class
End Namespace

Namespace CDNHeal
    Public Class Kontrahent
        Public Property Akronim As String
        Public Property Finalny As Integer
        Public Property Nazwa1 As String
        Public Property Nazwa2 As String
        Public Property Nazwa3 As String
        Public Property NipE As String
        Public Property Adres As New Adres

        Friend Sub Zapisz(ByVal Dane As DataSet)
            Dane.Tables("Kontrahenci").Rows.Add(Akronim, NipE, Nazwa1, Nazwa2, Nazwa3, Adres.Ulica, Adres.KodPocztowyZKreska, Adres.Miasto, Adres.Poczta)
        End Sub
    End Class

    Public Class KontrahentClass
        Inherits Kontrahent

        Public Sub New()
        End Sub

        Friend Sub New(ByVal Wiersz As DataRow)
            Dim p = Wiersz.ItemArray.Select(Function(w) w & "").ToArray
            Akronim = p(0) : NipE = p(1) : Nazwa1 = p(2) : Nazwa2 = p(3) : Nazwa3 = p(4)
            Adres.Ulica = p(5) : Adres.KodPocztowyZKreska = p(6) : Adres.Miasto = p(7) : Adres.Poczta = p(8)
        End Sub
    End Class

    Public Class Adres
        Public Property Ulica As String
        Public Property KodPocztowyZKreska As String
        Public Property Miasto As String
        Public Property Poczta As String
    End Class

    Public Class Kategoria
        Public Property Opis As String
    End Class
End Namespace

Namespace CDNRVAT
    Public Class VATClass
        Friend Dane As DataSet
        Private Podmiot_Dane As String() = {"", "", ""}
        Public Property Rejestr As String
        Public Property Typ As Integer
        Public Property Dokument As String
        Public Property Korekta As Integer
        Public Property KorektaDo As String
        Public Property DataZap As Date
        Public Property DataOpe As Date
        Public Property DataWys As Date
        Public Property FormaPlatnosci As OP_KASBOLib.FormaPlatnosci
        Public ReadOnly Property Elementy As New VATElementy

        ''' <summary>The contractor's code, name and NIP are kept as they are when it is assigned.</summary>
        Public WriteOnly Property Podmiot As CDNHeal.Kontrahent
            Set(ByVal Kontrahent As CDNHeal.Kontrahent)
                Podmiot_Dane = {Kontrahent.Akronim, Kontrahent.Nazwa1 & Kontrahent.Nazwa2 & Kontrahent.Nazwa3, Kontrahent.NipE}
            End Set
        End Property

        ''' <summary>The saved entries with this document number and contractor, joined; "" when none.</summary>
        Public Function SprawdzDuplikatVATEx(ByVal Tryb As Integer) As String
            Return String.Join(", ", From w In Dane.Tables("RejestryVat").Select()
                                     Where w("VaN_Dokument") & "" = Dokument AndAlso w("VaN_KntKod") & "" = Podmiot_Dane(0)
                                     Select w("VaN_Dokument") & " (ID " & w("VaN_ID") & ")")
        End Function

        Friend Sub Zapisz(ByVal Dane As DataSet)
            Dim id = Dane.Tables("RejestryVat").Rows.Count + 1
            Dane.Tables("RejestryVat").Rows.Add(id, Rejestr, Typ, Dokument, Korekta, KorektaDo, DataZap.ToString("yyyy-MM-dd"), DataOpe.ToString("yyyy-MM-dd"),
                                                DataWys.ToString("yyyy-MM-dd"), FormaPlatnosci?.Nazwa, Podmiot_Dane(0), Podmiot_Dane(1), Podmiot_Dane(2))
            For Each element In Elementy.Lista
                Dane.Tables("ElementyVat").Rows.Add(id, element.Kategoria?.Opis, element.KatOpis, element.Netto.ToString(CultureInfo.InvariantCulture),
                                                    element.VAT.ToString(CultureInfo.InvariantCulture))
            Next
        End Sub
    End Class

    Public Class VATElementy
        Friend Lista As New List(Of VATElement)

        Public Function AddNew() As VATElement
            AddNew = New VATElement
            Lista.Add(AddNew)
        End Function
    End Class

    Public Class VATElement
        Public Property Kategoria As CDNHeal.Kategoria
        Public Property KatOpis As String
        Public Property Netto As Decimal
        Public Property VAT As Decimal
    End Class
End Namespace

Namespace OP_KASBOLib
    Public Class FormaPlatnosci
        Public Property Nazwa As String
    End Class
End Namespace

' Stand-in for the COM API of the Optima ERP, written for this project: it works on the company database (PostgreSQL, schema cdn).
' Trade and warehouse documents (cdn.TraNag), their elements (cdn.TraElem) and attributes (cdn.DokAtrybuty); AdoSession.Save writes them.
Option Strict Off

Namespace CDNHlmn
    ''' <summary>The collection of documents: AddNew registers a new document in the session, for its Save.</summary>
    Public Class DokumentyHaMag
        Inherits CDNBase.ICollection
        Friend Sub New(Sesja As CDNBase.AdoSession)
            MyBase.New(Sesja, "cdn.TraNag", "TrN_TrNID", Function(w) New IDokumentHaMag With {.NumerPelny = w("TrN_NumerPelny"), .NumerObcy = w("TrN_NumerObcy") & "", .Zapisany = True}, Function() New IDokumentHaMag)
        End Sub

        Public Overrides Function AddNew() As Object
            Dim d = MyBase.AddNew()
            Sesja.Dokumenty.Add(d)
            Return d
        End Function
    End Class

    Public Class IDokumentHaMag
        Private _Podmiot As CDNHeal.IKontrahent
        Private _Odbiorca As CDNHeal.IKontrahent
        Friend Zapisany As Boolean

        Public Property Rodzaj As Integer
        Public Property TypDokumentu As Integer
        Public Property NumerObcy As String = ""
        Public ReadOnly Property Numerator As New OP_KASBOLib.Numerator
        Public Property DataSprzedazy As Date = Today
        Public Property DataWys As Date = Today
        Public Property PodNazwa1 As String = ""
        Public Property PodNipKraj As String = ""
        Public Property OdbNazwa1 As String = ""
        Public Property OdbNipKraj As String = ""
        Public Property Export As Integer
        Public Property Waluta As CDNHeal.Waluta = New CDNHeal.Waluta With {.Symbol = "PLN"}
        Public Property Uwagi As String = ""
        Public Property Bufor As Integer
        ''' <summary>1 netto, 2 brutto.</summary>
        Public Property TypNB As Integer = 1
        ''' <summary>Symbol/Nr/Year, set by Save.</summary>
        Public Property NumerPelny As String = ""
        Public ReadOnly Property Elementy As New CDNBase.ICollection(Nothing, Nothing, Nothing, Nothing, Function() New IElementHaMag)
        Public ReadOnly Property Atrybuty As New CDNBase.ICollection(Nothing, Nothing, Nothing, Nothing, Function() New IDokAtrybut)

        ''' <summary>The buyer: setting it fills PodNazwa1, PodNipKraj and Export.</summary>
        Public Property Podmiot As CDNHeal.IKontrahent
            Get
                Return _Podmiot
            End Get
            Set(k As CDNHeal.IKontrahent)
                _Podmiot = k
                If k Is Nothing Then Return
                PodNazwa1 = k.Nazwa1 & "" : PodNipKraj = k.NipKraj & "" : Export = k.Export
            End Set
        End Property

        ''' <summary>The recipient: setting it fills OdbNazwa1 and OdbNipKraj.</summary>
        Public Property Odbiorca As CDNHeal.IKontrahent
            Get
                Return _Odbiorca
            End Get
            Set(k As CDNHeal.IKontrahent)
                _Odbiorca = k
                If k Is Nothing Then Return
                OdbNazwa1 = k.Nazwa1 & "" : OdbNipKraj = k.NipKraj & ""
            End Set
        End Property
    End Class

    Public Class IElementHaMag
        Public Property Towar As CDNTwrb1.Towar
        Public Property Ilosc As Double
        ''' <summary>The price in the document's currency.</summary>
        Public Property Cena0WD As Double
        Public Property Opis As String = ""
        Public ReadOnly Property Atrybuty As New CDNBase.ICollection(Nothing, Nothing, Nothing, Nothing, Function() New IDokAtrybut)
    End Class

    Public Class IDokAtrybut
        Public Property DefAtrybut As CDNTwrb1.DefAtrybut
        Public Property Wartosc As String = ""
    End Class
End Namespace

Namespace OP_KASBOLib
    ''' <summary>Numbers the document from its definition when the session is saved.</summary>
    Public Class Numerator
        Public Property DefinicjaDokumentu As CDNHeal.DefinicjaDokumentu
    End Class
End Namespace

' Part of the working replacement of the library JK_Bibliotekax_4, written for this project.
''' <summary>
''' The documents read from a sheet: headers with their positions and attributes, before they
''' are created in Optima.
''' </summary>
Public Module JK_Struktury

    ''' <summary>Whether prices are net or gross; the values are Optima's (1 net, 2 gross).</summary>
    Public Enum Dokument_Typ_NB_Enum
        Netto = 1
        Brutto = 2
    End Enum

    Public Class Kontrahent_HA
        Public Property Kod As String = ""
    End Class

    Public Class Atrybuty_Class
        Public Class Atrybut
            Public Property Kod As String
            Public Property Wartosc As String
        End Class

        Public ReadOnly Property Atrybuty As New List(Of Atrybut)

        Public Sub DodajAtrybut(Atrybut As Atrybut)
            Atrybuty.Add(Atrybut)
        End Sub
    End Class

    Public Class Dokument_HA_Class
        Public Class Pozycja_HA
            Public Property KodTowaru As String
            Public Property CenaWWD As Double
            Public Property Ilosc As Double
            Public Property Opis As String
            Public Property Atrybuty As New Atrybuty_Class
        End Class

        Public Property Numer_Pelny As String
        Public Property Data_Dokumentu As Date
        Public Property Data_Operacji As Date
        Public Property Platnik As New Kontrahent_HA
        Public Property Odbiorca As New Kontrahent_HA
        Public Property Waluta As String
        Public Property Typ_NB As Dokument_Typ_NB_Enum
        Public Property Opis As String
        Public Property Atrybuty As New Atrybuty_Class
        Public Property Pozycje As New List(Of Pozycja_HA)

        Public Sub DodajPozycje(Pozycja As Pozycja_HA)
            Pozycje.Add(Pozycja)
        End Sub
    End Class

    Public Class Dokumenty_HA_Class
        Public Property Dokumenty_HA As New List(Of Dokument_HA_Class)

        Public Sub AddNew(Dokument As Dokument_HA_Class)
            Dokumenty_HA.Add(Dokument)
        End Sub

        Public ReadOnly Property Lenght As Integer
            Get
                Return Dokumenty_HA.Count
            End Get
        End Property
    End Class

End Module

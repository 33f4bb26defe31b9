' Stand-in for the COM API of the Optima ERP, written for this project: it works on the company database (PostgreSQL, schema cdn).
' The items of the dictionaries: contractors, items (goods and services), document definitions, currencies, attribute definitions.
Option Strict Off

Namespace CDNHeal
    ''' <summary>A row of cdn.Kontrahenci.</summary>
    Public Class IKontrahent
        Public Property ID As Integer
        Public Property Akronim As String
        Public Property Nazwa1 As String
        Public Property NipKraj As String = ""
        Public Property Export As Integer
    End Class

    ''' <summary>A row of cdn.DokDefinicje.</summary>
    Public Class DefinicjaDokumentu
        Public Property ID As Integer
        Public Property Symbol As String
    End Class

    ''' <summary>A row of cdn.WalNazwy.</summary>
    Public Class Waluta
        Public Property Symbol As String
    End Class
End Namespace

Namespace CDNTwrb1
    ''' <summary>The collection of cdn.Towary.</summary>
    Public Class Towary
        Inherits CDNBase.ICollection
        Friend Sub New(Sesja As CDNBase.AdoSession)
            MyBase.New(Sesja, "cdn.Towary", "Twr_TwrId", Function(w) New Towar With {.ID = w("Twr_TwrId")})
        End Sub
    End Class

    ''' <summary>A row of cdn.Towary.</summary>
    Public Class Towar
        Public Property ID As Integer
    End Class

    ''' <summary>A row of cdn.DefAtrybuty.</summary>
    Public Class DefAtrybut
        Public Property ID As Integer
    End Class
End Namespace

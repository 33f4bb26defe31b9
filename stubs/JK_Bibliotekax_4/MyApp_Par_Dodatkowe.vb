' Part of the working replacement of the library JK_Bibliotekax_4, written for this project.
''' <summary>
''' The register of the program's parameters: each is shown in the parameter editor under its
''' group, and its default is saved where no value is saved yet. The library registers its own.
''' </summary>
Public Class MyApp_Par_Dodatkowe

    Public Class Parametr
        Public Nazwa As String
        Public Domyslna As String
        Public Grupa As String
        ''' <summary>The values offered in a choice list, or Nothing for free text.</summary>
        Public Wybor As String()
    End Class

    Public Shared ReadOnly Lista As New List(Of Parametr)

    Shared Sub New()
        AddNew("Serwer bazy danych", "Host=127.0.0.1;Port=54329;Username=postgres", "Połączenie do Optimy")
        AddNew("Firma Optimy (baza firmowa)", "cdn_firma", "Połączenie do Optimy")
        AddNew("Operator Optimy", "ADMIN", "Połączenie do Optimy")
        AddNew("Hasło operatora Optimy", "", "Połączenie do Optimy")
        AddNew("Ścieżka do plików LOG", IO.Path.Combine(IO.Path.GetTempPath(), "JK_LOG"), "Program")
    End Sub

    Public Shared Sub AddNew(Nazwa As String, Domyslna As String, Grupa As String, Optional Wybor As String() = Nothing)
        Lista.RemoveAll(Function(p) p.Nazwa = Nazwa)
        Lista.Add(New Parametr With {.Nazwa = Nazwa, .Domyslna = Domyslna, .Grupa = Grupa, .Wybor = Wybor})
        If Not Czy_Jest(Nazwa) Then Rejestr_Zapisz(Nazwa, Domyslna)
    End Sub

End Class

Imports System.Resources

''' <summary>
''' Tekstovi od resursite na proektot (Resursi/*.resx): meni, prasanja, poraki i tekstovi na ekranite.
''' </summary>
Public Class ResN
    Private rm As ResourceManager

    Public Sub New(ByVal Resurs As ResourceManager)
        rm = Resurs
    End Sub

    ''' <summary>Tekstot za kodot; kodot samiot koga go nema vo resursite.</summary>
    Public Function GetString(ByVal Kod As String) As String
        ' A null or empty code gives "" without consulting the resource manager.
        If String.IsNullOrEmpty(Kod) Then Return ""
        Dim s As String = rm.GetString(Kod)
        ' A missing key returns the code itself, so a button given "c-potvrdi" with no such entry
        ' shows "c-potvrdi" rather than an empty caption.
        If s Is Nothing Then Return Kod
        Return s
    End Function

    ''' <summary>
    ''' Returns exactly what GetString returns for the same code.
    ''' </summary>
    Public Function GetStrRob(ByVal Kod As String) As String
        Return GetString(Kod)
    End Function
End Class

Public Class ResNasi
    Private Shared Function Resurs(ByVal Ime As String) As ResourceManager
        ' The base name is the project namespace plus the resource file name, looked up in this
        ' assembly; IgnoreCase lets keys match whatever their letter case.
        Dim rm As New ResourceManager("wArhiva5." & Ime, GetType(ResNasi).Assembly)
        rm.IgnoreCase = True
        Return rm
    End Function

    ''' <summary>
    ''' The menu texts are handed out as a bare ResourceManager, without ResN's fallback to the
    ''' code, while the other three are wrapped in ResN; all four are created once, when ResNasi is
    ''' first used.
    ''' </summary>
    Private Shared rMeni As ResourceManager = Resurs("ResMeni")
    Private Shared rPras As New ResN(Resurs("ResPras"))
    Private Shared rPor As New ResN(Resurs("ResPor"))
    Private Shared rTek As New ResN(Resurs("ResTek"))

    Public Shared Function ResMeniDaj() As ResourceManager
        Return rMeni
    End Function
    Public Shared Function ResPrasDaj() As ResN
        Return rPras
    End Function
    Public Shared Function ResPorDaj() As ResN
        Return rPor
    End Function
    Public Shared Function ResTekDaj() As ResN
        Return rTek
    End Function
End Class

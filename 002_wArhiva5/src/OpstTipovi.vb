''' <summary>
''' Zaednicki tipovi na formite i podatocnite objekti.
''' </summary>
Public Enum DaNe
    Da
    Ne
End Enum

Public Enum PodigniOpcii
    ' zapisot mora da postoi
    Postoecki
    ' postoi ili stanuva nov
    PostoiNepostoi
End Enum

Public Enum SostDataObj
    Nedefiniran
    Nov
    Postoecki
End Enum

Public Enum TipObrazec
    Odobrenie
    Faktura
    IspratnicaBezVrednost
    IspratnicaSoVrednost
    Priemnica
    Trebuvanje
    PLT
End Enum

''' <summary>
''' Greska od proverka ili od bazata; struktura, zatoa sto povikuvacite ja davaat bez New.
''' </summary>
Public Structure Greski
    Public Poraka As String
End Structure

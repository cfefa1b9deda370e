''' <summary>
''' Language of a program's interface. Each language has several names, because the parts use
''' Italian, English and culture-style names; XmlSerializer writes the first and reads any of them.
''' </summary>
Public Enum Languages
    Italiano = 0
    Italian = 0
    it = 0
    it_IT = 0
    Inglese = 1
    English = 1
    EN = 1
    en_US = 1
End Enum

''' <summary>
''' Plain sclsBase-derived record made of public fields rather than properties, so property-based
''' mechanisms such as data binding do not see them; it carries no Key attribute, and only
''' bFeldPont, bBRITEVIAKapcs and bKerutBevalt are Booleans, the rest Strings.
''' </summary>
Public Class sclsPostahely
    Inherits sclsBase
    Public sPhId As String
    Public sEllenorzoszam As String
    Public sNev As String
    Public sRovNev As String
    Public sNyitvatartas As String
    Public sTipus As String
    Public bFeldPont As Boolean
    Public sIrsz As String
    Public sCim As String
    Public sStatus As String
    Public sElszTipus As String
    Public sFaxSzam As String
    Public sTavirdaSzam As String
    Public sTel As String
    Public bBRITEVIAKapcs As Boolean
    Public sDijTipus As String
    Public bKerutBevalt As Boolean
    Public sSzeaz As String
    Public sTIGAzon As String
    Public sKDRovNev As String
    Public sPDAKez As String
    Public sEgyedulKezelo As String
    Public sCsopKeszlet As String
End Class

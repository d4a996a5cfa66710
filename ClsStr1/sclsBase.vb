' Empty abstract base that lets colBase store every reference-data record type.
Option Explicit On

Imports System.ComponentModel.DataAnnotations

Public MustInherit Class sclsBase
End Class
